' Fills a cell-control worksheet with the rows of one estimate table, sort 4 of ProjTableSort,
' taken from the PR_Report_ProjTableFixture stored procedure. WriteWorkSheet drives the work. It
' reads the saved display option, prompting through SetReportFormat first if none exists, and runs
' both queries on the module's locked connection. It then grows the sheet to fit and writes each
' row column by column, following the bracketed field tokens in the template. FillCellData and
' getDeCodeNum are shared helpers that apply the same per-column rules to a single row, and
' getDeCodeNum also builds a list of ration codes for a price item.
Imports option_report
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex
Imports VbLibrary.DataLayer
Imports AxCELL50Lib
Imports System.Data.SqlClient
Public Class ReportProjtemp
    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.03、施工辅助工程概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_施工辅助工程概算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Writes everything to the sheet at beginSheetIndex. It returns True only when the fill
    ''' finishes. Any exception shows a message box and yields False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try

            ' Paired with UnLockConnection in the outer Finally, so the lock is released on every
            ' path, including exceptions.
            _module.LockConnection()

            Dim O As Object
            O = LoadOption()
            ' With no saved option, SetReportFormat shows the settings dialog and saves the
            ' choice, so the option is loaded again afterwards.
            If O Is Nothing Then
                SetReportFormat()
                O = LoadOption()
            End If
            ' O must be a frm_FBGS; anything else throws InvalidCastException, which the outer
            ' Catch reports.
            Dim ROMO As frm_FBGS = O
            Dim NS As Integer
            NS = ROMO.NotShowEndCode
            Dim frmPB As New frmReportPB

            Dim curSheet As Integer
            Dim strSql As String
            Dim bResult As Boolean

            Dim dtSortType As DataTable
            Dim sumdt As DataTable
            ' Only rows with sortid 4 drive the loop below, and the same 4 is the first argument
            ' of the stored procedure.
            strSql = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal " & _
                    " FROM ProjTableSort where sortid=4 "

            dtSortType = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            strSql = "exec PR_Report_ProjTableFixture 4,1"
            ' A nonzero NotShowEndCode switches the procedure's second argument from 1 to 0.
            If NS Then
                strSql = "exec PR_Report_ProjTableFixture 4,0"
            End If
            sumdt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
            frmPB.Show()

            Try
                With cell
                    .ReDraw()
                    .Refresh()

                    Dim bottomTitleBeginRow, bottomTitleEndRow As Integer
                    .PrintGetBottomTitle(bottomTitleBeginRow, bottomTitleEndRow)  ' 获取底部标题行的起始行号

                    Dim MSheet As Short
                    MSheet = beginSheetIndex  ' 获得每一页开始的位置行，结束行，组成和底部行

                    ' 循环处理

                    Dim CCount, BRow, ERow As Integer
                    Dim SHC As Integer()
                    Dim SFields As String()

                    Dim curRow As Integer

                    Dim TotalCount As Integer
                    Dim i, j As Integer

                    ' The first call, with False, only supplies the template's first data row,
                    ' kept in beginRowNo as the row where writing starts. curRow is reset to 0
                    ' before the second call, which passes True. SFields(j) holds column j's
                    ' bracketed field token and SHC(j) its decimal places.
                    ReportCommon.ReportGetTableProperty(cell, MSheet, BRow, ERow, CCount, curRow, SFields, SHC, False)
                    Dim beginRowNo As Integer
                    Dim nextSortId As Integer
                    Dim curSortId As Integer

                    beginRowNo = curRow
                    nextSortId = 1
                    curRow = 0
                    ReportCommon.ReportGetTableProperty(cell, MSheet, BRow, ERow, CCount, curRow, SFields, SHC, True)
                    ReportCommon.ReportSetGysOrGs(_module, cell, MSheet, CCount, curRow, False)
                    ' The progress maximum is the number of sort rows. PBAdd returning True ends
                    ' the loop early, and bResult still becomes True for whatever was written.
                    frmPB.setPB(dtSortType.Rows.Count, 0)
                    For Each SortRow As DataRow In dtSortType.Rows
                        If frmPB.PBAdd(1) Then
                            Exit For
                        End If
                        curSortId = SortRow("Sortid")
                        ReportCommon.ReportFillHeadBotton(_module, cell, MSheet, Nothing, 1, curRow, curRow + ERow, BRow)
                        ' Rows are inserted only when the data outnumbers the ERow rows the
                        ' template page holds.
                        If sumdt.Rows.Count > ERow Then
                            Try
                                Dim ipage As Integer = 0
                                Dim DIVa As Integer = 0
                                Dim InsertNum As Integer = 0

                                ' DivRem puts the quotient in DIVa and the remainder in ipage. For
                                ' 25 rows with ERow 10, the quotient is 2 and the remainder 5, so
                                ' 20 rows are inserted. For 30 rows, the remainder is 0, so 30 −
                                ' 10 = 20 rows are inserted.
                                DIVa = System.Math.DivRem(sumdt.Rows.Count, ERow, ipage)
                                If ipage = 0 Then
                                    InsertNum = sumdt.Rows.Count - ERow
                                Else
                                    InsertNum = ERow * DIVa
                                End If
                                .InsertRow(curRow + 1, InsertNum, MSheet)
                            Catch ex As Exception
                                ' A failed insert only shows the stack trace; filling continues on
                                ' the sheet as it stands.
                                MessageBox.Show(ex.StackTrace)
                            End Try
                        End If
                        ' Clears the area from curRow across CCount columns before data is
                        ' written.
                        .ClearArea(1, curRow, CCount, BRow, MSheet, 1)

                        ' The filter stays on sumdt's DefaultView. Each sort pass therefore sees
                        ' only its own rows, and the filter remains in place after the loop.
                        sumdt.DefaultView.RowFilter = "sortID =" & curSortId
                        For i = 0 To sumdt.DefaultView.Count - 1
                            Dim sumRow As DataRow = sumdt.DefaultView.Item(i).Row
                            For j = 1 To .GetCols(MSheet) - 1
                                ' A "[1]" token in column 1 means a running sequence number rather
                                ' than a field. With curRow at 3 and the first data row at 5, the
                                ' rows get 3, 4, 5 and so on.
                                If CStr(SFields(1) & "") = "[1]" And j = 1 Then
                                    .SetCellString(1, beginRowNo, MSheet, CStr(beginRowNo - curRow + 1))
                                ElseIf (SFields(j) & "").Length > 2 Then
                                    ' Strips the brackets, so "[SortTotal]" reads column
                                    ' SortTotal. A token naming no column throws, and the inner
                                    ' Catch ends the fill with False.
                                    Dim strFieldName As String = SFields(j).Substring(1, SFields(j).Length - 2)
                                    If sumRow(strFieldName) Is DBNull.Value = False Then

                                        ' Numeric fields with decimal places are written only when
                                        ' greater than zero, so zero and negative values leave the
                                        ' cell blank. The Format mask rounds the value: 3.14159
                                        ' with SHC 2 uses "#.00" and gives "3.14", which is
                                        ' converted back to Decimal.
                                        If IsNumeric(sumRow(strFieldName)) And SHC(j) > 0 Then
                                            If sumRow(strFieldName) > 0 Then
                                                Dim FieldValue As Decimal = sumRow(strFieldName)
                                                Dim DigStr As String = New String("0", SHC(j))

                                                FieldValue = Format(FieldValue, "#." & DigStr)
                                                .SetCellDouble(j, beginRowNo, MSheet, FieldValue)
                                            End If
                                        Else
                                            Dim sValue As String
                                            sValue = CStr(sumRow(strFieldName))
                                            ' A "code" value that compares between "a" and "z" is
                                            ' written as blank.
                                            If strFieldName.ToLower.Equals("code") And sValue >= "a" And sValue <= "z" Then
                                                sValue = ""
                                            End If
                                            .SetCellString(j, beginRowNo, MSheet, sValue)
                                        End If
                                    End If
                                End If
                            Next
                            ' Each data row takes the next sheet row, independent of the column
                            ' loop.
                            beginRowNo = beginRowNo + 1
                        Next

                    Next

                End With
                bResult = True
            Catch ex As Exception
                bResult = False
                ' The progress form is closed here and again after the Try, so it also goes away
                ' on the error path.
                frmPB.Close()
                MessageBox.Show(ex.Message)
            Finally

            End Try
            frmPB.Close()
            frmPB = Nothing
            WriteWorkSheet = bResult
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally

            _module.UnLockConnection()

        End Try
    End Function
    ''' <summary>
    ''' Writes one DataRow into row curRow, columns 1 through ColCount inclusive, with the same
    ''' numeric and code rules as WriteWorkSheet. Any exception is swallowed, so the remaining
    ''' columns of that row stay unwritten. No return value is assigned, so it returns Nothing.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As PrjModule, ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled As String(), ByVal intNumDigital() As Integer)
        Try
            Dim strFieldName As String
            With cell
                For i As Integer = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        ' The two decode tokens are checked before the bracket strip, because they
                        ' name no column of DtRow.
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            Dim str As String
                            str = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, str)
                        Else
                            strFieldName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If DtRow(strFieldName) Is DBNull.Value = False Then
                                If IsNumeric(DtRow(strFieldName)) And intNumDigital(i) > 0 Then
                                    If DtRow(strFieldName) > 0 Then
                                        Dim FieldValue As Decimal = DtRow(strFieldName)
                                        Dim DigStr As String = New String("0", intNumDigital(i))

                                        FieldValue = Format(FieldValue, "#." & DigStr)
                                        .SetCellDouble(i, curRow, curSheet, FieldValue)
                                    End If
                                Else
                                    Dim sValue As String
                                    sValue = CStr(DtRow(strFieldName))
                                    If strFieldName.ToLower.Equals("code") And sValue >= "a" And sValue <= "z" Then
                                        sValue = ""
                                    End If
                                    .SetCellString(i, curRow, curSheet, sValue)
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
    ''' Joins the ration codes linked to dtRow's priceId into a comma list. "[DECODEANDNUM]" adds
    ''' each amount after an asterisk. Any other key returns Nothing, and a failure returns an empty
    ''' string.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Try
            If strKey.ToUpper = "[DECODE]" Then
                Dim DecodeStr As String
                Dim strKey2 As String
                DecodeStr = "select A.rationcode , B.amount " & _
                           " from ProjRation A, ProjPriceAndRation B " & _
                           " where   a.rationid=B.rationid and  B.priceid=@priceId"

                Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, DecodeStr, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each dr As DataRow In dt.Rows
                    strKey2 = Trim(dr(0))
                    ' Codes longer than two characters lose up to two leading non-digit
                    ' characters: "YA101" becomes "101", "A12" becomes "12" and "ABC1" becomes
                    ' "C1". Shorter codes stay as they are.
                    If strKey2.Length > 2 Then
                        If Left(strKey2, 1) <> "0" And Left(strKey2, 1) <> "1" And Left(strKey2, 1) <> "2" And Left(strKey2, 1) <> "3" And Left(strKey2, 1) <> "4" _
                            And Left(strKey2, 1) <> "5" And Left(strKey2, 1) <> "6" And Left(strKey2, 1) <> "7" And Left(strKey2, 1) <> "8" And Left(strKey2, 1) <> "9" Then
                            strKey2 = Right(strKey2, strKey2.Length - 1)
                            If Left(strKey2, 1) <> "0" And Left(strKey2, 1) <> "1" And Left(strKey2, 1) <> "2" And Left(strKey2, 1) <> "3" And Left(strKey2, 1) <> "4" _
                                And Left(strKey2, 1) <> "5" And Left(strKey2, 1) <> "6" And Left(strKey2, 1) <> "7" And Left(strKey2, 1) <> "8" And Left(strKey2, 1) <> "9" Then
                                strKey2 = Right(strKey2, strKey2.Length - 1)
                            End If
                        End If
                    End If
                    ' The result starts as Nothing and gains a leading comma on each pass; the
                    ' comma before the first entry is removed after the loop.
                    getDeCodeNum += "," & strKey2

                Next
                ' With no ration rows, the result is still Nothing, so Length throws and the Catch
                ' returns "".
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim DecodeStr As String
                Dim strKey2 As String
                DecodeStr = "select A.rationcode , B.amount " & _
                           " from ProjRation A, ProjPriceAndRation B " & _
                           " where   a.rationid=B.rationid and  B.priceid=@priceId"

                Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, DecodeStr, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each dr As DataRow In dt.Rows
                    strKey2 = Trim(dr(0))
                    If strKey2.Length > 2 Then
                        If Left(strKey2, 1) <> "0" And Left(strKey2, 1) <> "1" And Left(strKey2, 1) <> "2" And Left(strKey2, 1) <> "3" And Left(strKey2, 1) <> "4" _
                            And Left(strKey2, 1) <> "5" And Left(strKey2, 1) <> "6" And Left(strKey2, 1) <> "7" And Left(strKey2, 1) <> "8" And Left(strKey2, 1) <> "9" Then
                            strKey2 = Right(strKey2, strKey2.Length - 1)
                            If Left(strKey2, 1) <> "0" And Left(strKey2, 1) <> "1" And Left(strKey2, 1) <> "2" And Left(strKey2, 1) <> "3" And Left(strKey2, 1) <> "4" _
                                And Left(strKey2, 1) <> "5" And Left(strKey2, 1) <> "6" And Left(strKey2, 1) <> "7" And Left(strKey2, 1) <> "8" And Left(strKey2, 1) <> "9" Then
                                strKey2 = Right(strKey2, strKey2.Length - 1)
                            End If
                        End If
                    End If
                    ' Val reads the amount's leading number, and a blank amount gives 0. For
                    ' example, "YA101" with 2.5 and "B2" with 1 end as "101*2.5,B2*1".
                    getDeCodeNum += "," & strKey2 & "*" & Val(Trim(dr(1) & ""))

                Next
                If getDeCodeNum.Length > 0 Then
                    getDeCodeNum = Right(getDeCodeNum, getDeCodeNum.Length - 1)
                End If
            End If
        Catch ex As Exception
            getDeCodeNum = ""
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Marks this report as having a format option, which SetReportFormat edits.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when it saves a new option; otherwise it reaches End Function and returns
    ''' False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim O As Object
        O = LoadOption()
        Dim frm As New frmFbGS
        ' With no saved option, the dialog starts with NotPrintSonCode off; otherwise it is loaded
        ' with the saved NotShowEndCode.
        If O Is Nothing Then
            frm.NotPrintSonCode = False
        Else
            Dim ROMO As frm_FBGS = O
            frm.loadSet(ROMO.NotShowEndCode)

        End If
        ' The dialog's value is read however the dialog closes, so closing it also produces an
        ' option.
        frm.ShowDialog()

        Dim cfo As New frm_FBGS
        cfo.NotShowEndCode = frm.NotPrintSonCode
        Dim N As Object
        N = cfo

        frm.Dispose()
        frm = Nothing
        ' The option is saved when none existed or when Equals reports the new one as different
        ' from the stored one.
        If O Is Nothing OrElse O.Equals(N) = False Then
            SaveOption(N)

            Return True
        End If
    End Function
End Class
