' Fills a spreadsheet-control report from project rows. WriteWorkSheet locks the module connection
' and loads the ProjTable rows for one tree branch. It then reads the sheet's column layout
' through ReportCommon, inserts extra rows when the data outgrows the template, and writes each
' row's fields cell by cell. Each entry in strFiled names a DataRow column wrapped in one leading
' and one trailing character, and intNumDigital gives the decimal places for numeric columns.
' FillCellData applies the same per-cell rules to a single row, plus two special specs that
' getDeCodeNum turns into comma-joined ration codes, optionally with amounts.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.PrjModule
Imports VbLibrary.DataLayer

Public Class ReportPeople2
    Inherits ReportBase

    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.09、建设场地概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_建设场地概算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True only after every data row has been written. An exception while filling shows a
    ''' message box and returns False. An exception before that, such as in the query, also shows a
    ''' message and leaves the default False. The connection is unlocked in every case.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim dt As DataTable
        Dim sqlstr As String
        Dim j As Integer = 0
        Dim intRowIndex As Integer, intColIndex As Integer
        Dim strValue As String
        Dim dtRow As DataRow
        Dim intCurRow As Integer, intCurSheet As Short
        Dim dbl As Decimal
        Dim DbColIndex As Integer
        Dim strZero As String
        Dim str As String
        Dim rowDouble, rowNum, voltRow As Integer
        Dim intNumDigital() As Integer
        Dim strFiled() As String
        Dim publicStartRow As Integer, publicStartColumn As Integer, publicEndRow As Integer, publicEndColumn As Integer
        Dim p As frmReportPB
        Dim blnResult As Boolean

        Try
            _module.LockConnection()
            p = New frmReportPB

            ' Takes rows with sortid 7 whose tree code starts with 00010002, ordered by treecode
            ' so they print in tree order.
            sqlstr = "select * from ProjTable where sortid=7 and left(treecode,8)='00010002' order by treecode"
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlstr).Tables(0)
            p.Show()

            Try
                With cell

                    .ReDraw()
                    .Refresh()

                    .PrintGetBottomTitle(intRowIndex, intColIndex)

                    intCurSheet = beginSheetIndex

                    ' The first layout read fills strFiled and intNumDigital with one spec and one
                    ' digit count per column. The first data row is taken from publicEndColumn as
                    ' this call returns it.
                    ReportCommon.ReportGetTableProperty(cell, intCurSheet, publicStartRow, publicStartColumn, publicEndRow, publicEndColumn, strFiled, intNumDigital, False)

                    intCurRow = publicEndColumn

                    rowDouble = 1

                    ' After the second read, publicEndColumn is the base row for the inserted rows
                    ' and the sequence numbers, while intCurRow keeps the value from the first
                    ' read.
                    publicEndColumn = 0
                    ReportCommon.ReportGetTableProperty(cell, intCurSheet, publicStartRow, publicStartColumn, publicEndRow, publicEndColumn, strFiled, intNumDigital, True)  '读取合并的行
                    ReportCommon.ReportSetGysOrGs(_module, cell, intCurSheet, publicEndRow, publicEndColumn, False)

                    p.setPB(dt.Rows.Count, 0)
                    If dt.Rows.Count > publicStartColumn Then
                        Dim mod_rowDouble As Integer = 0
                        Dim div_rowDouble As Integer = 0
                        Dim InsertRowCount As Integer = 0
                        ' DivRem splits the row count by the template's row capacity in
                        ' publicStartColumn. With capacity 10, 20 rows give remainder 0, so 20-10
                        ' = 10 rows are inserted. 25 rows give quotient 2 and remainder 5, so 10*2
                        ' = 20 rows are inserted, making room for all 25.
                        div_rowDouble = System.Math.DivRem(dt.Rows.Count, publicStartColumn, mod_rowDouble)
                        If mod_rowDouble = 0 Then '计算出插入的行数
                            InsertRowCount = dt.Rows.Count - publicStartColumn
                        Else
                            InsertRowCount = publicStartColumn * div_rowDouble
                        End If

                        .InsertRow(publicEndColumn + 1, InsertRowCount, intCurSheet) '插入行
                    End If

                    For Each dtRow In dt.Rows
                        '填充每一行
                        For DbColIndex = 1 To .GetCols(intCurSheet) - 1
                            ' Columns run from 1 to GetCols-1. When the first spec is "[1]",
                            ' column 1 gets a running number, intCurRow - publicEndColumn + 1,
                            ' instead of a field lookup, because "[1]" would otherwise be read as
                            ' a field named 1.
                            If String.Concat(strFiled(1), "") = "[1]" And DbColIndex = 1 Then '序号列
                                .SetCellString(1, intCurRow, intCurSheet, CStr(intCurRow - publicEndColumn + 1))
                            ElseIf String.Concat(strFiled(DbColIndex), "").Length > 2 Then

                                ' Dropping the first and last characters of the spec gives the
                                ' DataRow column name, e.g. "[Amount]" gives "Amount". Specs of
                                ' two characters or fewer are skipped, and a DBNull value leaves
                                ' the cell blank.
                                str = strFiled(DbColIndex).Substring(1, strFiled(DbColIndex).Length - 2)
                                If dtRow.Item(str) IsNot System.DBNull.Value Then
                                    ' Numeric values in a column with a digit count are written as
                                    ' numbers only when greater than zero, so zero and negative
                                    ' amounts leave the cell empty. Anything else, including
                                    ' numbers in a column with zero digits, is written as text.
                                    If IsNumeric(dtRow.Item(str)) And intNumDigital(DbColIndex) > 0 Then
                                        If dtRow.Item(str) > 0 Then
                                            dbl = CDec(dtRow.Item(str))
                                            strZero = New String("0", intNumDigital(DbColIndex))
                                            ' Rounds through a format string: with 2 digits the
                                            ' pattern is "#.00", so 3.14159 becomes "3.14" and
                                            ' then 3.14.
                                            dbl = CDec(Format(dbl, "#." & strZero))
                                            .SetCellDouble(DbColIndex, intCurRow, intCurSheet, dbl)

                                        End If
                                    Else
                                        strValue = CStr(dtRow.Item(str))
                                        .SetCellString(DbColIndex, intCurRow, intCurSheet, strValue)
                                    End If
                                End If
                            End If
                        Next
                        ' Each data row moves one sheet row down from the row set by the first
                        ' layout read.
                        intCurRow = intCurRow + 1
                        j = j + 1
                    Next

                    blnResult = True

                End With

            Catch ex As Exception
                ' Any failure while filling closes the progress form, is shown and returns False.
                blnResult = False
                p.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally

            End Try
            p.Close()
            p = Nothing
            WriteWorkSheet = blnResult
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on both success and failure, so the lock taken at the start is always released.
            _module.UnLockConnection()

        End Try
    End Function
  
    ''' <summary>
    ''' Writes one DataRow into row curRow for columns 1 to ColCount using the same spec rules as
    ''' WriteWorkSheet. The exact specs "[DECODEANDNUM]" and "[DECODE]" are filled with text from
    ''' getDeCodeNum instead of a column lookup. Any exception ends the loop silently, leaving the
    ''' later columns of that row unwritten. The function returns no value.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Dim strKey As String
        Dim str As String
        Dim i As Integer
        Dim strZero, strValue As String
        Dim dbl As Decimal
        Try


            With cell
                For i = 1 To ColCount

                    If strFiled(i).Length > 2 Then

                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            strValue = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, strValue)
                        Else

                            strKey = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If DtRow.Item(strKey) IsNot System.DBNull.Value Then
                                ' As in WriteWorkSheet, only positive numbers are rounded to
                                ' intNumDigital(i) places and written as numbers, while
                                ' non-numeric values or columns without digits become text.
                                If IsNumeric(DtRow.Item(strKey)) And intNumDigital(i) > 0 Then
                                    If DtRow.Item(strKey) > 0 Then
                                        dbl = CDec(DtRow.Item(strKey))
                                        strZero = New String("0", intNumDigital(i))
                                        dbl = CDec(Format(dbl, "#." & strZero))
                                        .SetCellDouble(i, curRow, curSheet, dbl)

                                    End If
                                Else
                                    strValue = CStr(DtRow.Item(strKey))
                                    .SetCellString(i, curRow, curSheet, strValue)
                                End If
                            End If
                        End If


                    End If
                Next
            End With

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Builds a comma-separated list of the ration codes linked to the row's priceId through
    ''' ProjPriceAndRation. "[DECODE]" gives codes only and "[DECODEANDNUM]" gives code*amount
    ''' pairs, with the key matched case-insensitively here. Any exception returns an empty string,
    ''' and a key matching neither returns Nothing.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim strCode, strValue As String
        Dim sqlstr As String
        Dim dt As DataTable
        Dim rowMajor, rowOtherMaterial, rowMaterial As DataRow
        Try
            If strKey.ToUpper = "[DECODE]" Then
                ' The row must contain a priceId column, whose value becomes part of the query's
                ' where clause.
                sqlstr = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr).Tables(0)

                For Each rowMajor In dt.Rows
                    strCode = CStr(Trim(CStr(rowMajor(0))))
                    ' Codes longer than two characters lose up to two leading non-digit
                    ' characters: "AB123" becomes "123" and "A12" becomes "12". The second
                    ' character is tested only after the first was removed, and shorter codes are
                    ' kept whole.
                    If strCode.Length > 2 Then
                        If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                            strCode = Right(strCode, strCode.Length - 1)
                            If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                                strCode = Right(strCode, strCode.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code is appended after a comma, and the leading comma is cut off after
                    ' the loop. With no matching rows the result is still Nothing, its Length
                    ' throws, and the catch returns an empty string.
                    getDeCodeNum = getDeCodeNum & "," & strCode

                Next
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                sqlstr = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr).Tables(0)

                For Each rowMajor In dt.Rows
                    strCode = CStr(Trim(CStr(rowMajor(0))))
                    If strCode.Length > 2 Then
                        If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                            strCode = Right(strCode, strCode.Length - 1)
                            If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                                strCode = Right(strCode, strCode.Length - 1)
                            End If
                        End If
                    End If
                    ' Val of the trimmed amount gives the number after the asterisk, so code "123"
                    ' with amount "2.5" adds "123*2.5". An empty or non-numeric amount gives 0.
                    getDeCodeNum = getDeCodeNum & "," & strCode & "*" & Val(Trim(CStr(rowMajor(1) & "")))

                Next
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            End If
        Catch ex As Exception
            getDeCodeNum = ""
        End Try
    End Function

    ''' <summary>
    ''' Reports that no format step is needed; SetReportFormat below has an empty body and so
    ''' returns False.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

    End Function
End Class
