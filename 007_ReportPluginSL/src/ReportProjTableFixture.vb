' Builds one budget-table report by filling a Cell spreadsheet control from a template, using rows
' for sort group 2. WriteWorkSheet drives the work. It holds the module connection lock, reads the
' saved report option (asking for it through SetReportFormat when none exists), loads the sort
' list and the detail rows, and rewrites the currency labels in the header. It then inserts enough
' sheet rows for the data and writes each detail row column by column according to the template's
' field markers. getDeCodeNum turns a row's linked ration codes into a comma-separated list and is
' shared with the static FillCellData single-row writer. getsummaterial separately builds an
' aggregated material table in a temporary SQL table.
Imports System
Imports System.Data
Imports VbLibrary.DataLayer
Imports ZalbeRex
Imports ZalbeRex.PrjModule
Imports option_report
''' <summary>
''' The constructor hands the module to the base class, and the rest of the class uses it as _module
''' for connection access, locking and project properties.
''' </summary>
Public Class ReportProjTableFixture : Inherits DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    ''' <summary>
    ''' Name under which this report is listed; ReportSortName gives the group it is listed under.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.4、机电设备及安装工程概算表"
        End Get
    End Property


    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property


    ''' <summary>
    ''' Template file whose layout, header rows and column field markers WriteWorkSheet reads back
    ''' through ReportGetTableProperty.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_机电设备及安装工程概算表.cll"

        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the inner fill finishes without an exception; any failure shows a
    ''' message box and leaves the default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim intTitleRowBegin As Integer
        Dim intTitleRowEnd As Integer
        Dim iRowIndex As Integer
        Dim SheetTotalRow As Integer
        Dim intTotalPrintRow As Integer
        ' Decimal places per template column, indexed by column number; a value above 0 makes
        ' numeric fields be written as rounded numbers.
        Dim intNumDigital() As Integer
        Dim isStart As Integer
        Dim intPageRowCount As Integer
        Dim intStartRow As Integer
        Dim StrScript As String
        Dim ColCount As Integer
        ' Field marker per template column, indexed by column number, such as "[1]" for a
        ' generated sequence number, "[DECODE]"/"[DECODEANDNUM]" for ration code lists, or
        ' "[colname]" for a data column.
        Dim StrFiled() As String
        Dim objOption As Object
        Dim frmOption As frm_FBGS
        Dim nodecode As Integer
        '选择报表选项 
        Dim sqlstr1 As String
        Dim strTableColName As String
        Dim dt As DataTable
        Dim intCurSheet As Short
        Dim tableTotal As Decimal
        Dim frm As frmReportPB = Nothing
        Try
            ' The lock is released in the outer Finally, so it is freed even when writing fails.
            ' The outer Catch shows the error, and the function then returns False.
            _module.LockConnection()

            ' With no saved option the settings dialog is shown first so the cast below has an
            ' object to work on, then the option is read again.
            objOption = LoadOption()
            If objOption Is Nothing Then
                SetReportFormat()
                objOption = LoadOption()
            End If

            frmOption = CType(objOption, frm_FBGS)

            ' A nonzero NotShowEndCode makes the stored procedure get 0 instead of 1 as its second
            ' argument.
            nodecode = CInt(frmOption.NotShowEndCode)
            frm = New frmReportPB
            frm.Show()

            '1、概算表
            sqlstr1 = "SELECT sortID, " & _
                    "sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=2"
            Dim dtsort As DataTable
            dtsort = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlstr1).Tables(0)
            strScript = "exec PR_Report_ProjTableFixture 2,1"
            If nodecode <> 0 Then
                strScript = "exec PR_Report_ProjTableFixture 2,0"
            End If
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strScript).Tables(0)
            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(intTitleRowBegin, intTitleRowEnd)
                    intCurSheet = CShort(beginSheetIndex)
                    '填充表头
                    ReportCommon.ReportGetTableProperty(cell, intCurSheet, isStart, intPageRowCount, ColCount, intStartRow, StrFiled, intNumDigital, False)
                    Dim strValue As String = ""
                    ' Every header cell in the three rows above the data start that contains "RMB"
                    ' is relabelled to the project's money unit: the single-unit label when
                    ' CalcluteUnit is 1 (within 0.00001), otherwise the ten-thousand label.
                    For i = 1 To .GetCols(CInt(intCurSheet)) - 1
                        For k = intStartRow - 2 To intStartRow
                            strValue = .GetCellString(i, k, CInt(intCurSheet))
                            If strValue.IndexOf("RMB") >= 0 Then
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strValue = strValue.Replace("RMB", "元")
                                Else
                                    strValue = strValue.Replace("RMB", "万元")
                                End If
                                .SetCellString(i, k, CInt(intCurSheet), strValue)
                            End If
                        Next
                    Next
                    SheetTotalRow = intStartRow
                    intTotalPrintRow = 1
                    ' intStartRow is cleared and read again with True before data is written; the
                    ' values from this second read set the area to clear and the row count for
                    ' inserts.
                    intStartRow = 0
                    ReportCommon.ReportGetTableProperty(cell, intCurSheet, isStart, intPageRowCount, ColCount, intStartRow, StrFiled, intNumDigital, True)
                    ReportCommon.ReportSetGysOrGs(_module, cell, intCurSheet, ColCount, intStartRow)
                    ' The progress form counts one step per sort row; the loop ends early when
                    ' PBAdd returns True.
                    frm.setPB(dtsort.Rows.Count, 0)
                    For Each row As DataRow In dtsort.Rows
                        If frm.PBAdd(1) Then
                            Exit For
                        End If
                        Dim strgroupID As Integer
                        strgroupID = row("Sortid")
                        ' Head and bottom areas are filled for the page range that starts at
                        ' intStartRow and spans intPageRowCount rows.
                        ReportCommon.ReportFillHeadBotton(_module, cell, intCurSheet, Nothing, 1, intStartRow, intStartRow + intPageRowCount, isStart)

                        ' The template page holds intPageRowCount rows, so extra rows are inserted
                        ' when the data is longer.
                        If dt.Rows.Count > intPageRowCount Then
                            Try
                                Dim ielse As Integer
                                Dim irow As Integer
                                Dim inum As Integer
                                irow = 0
                                ielse = 0
                                inum = 0

                                ' Example with page size 20: 45 rows gives quotient 2 and
                                ' remainder 5, so 40 rows are inserted; 40 rows gives remainder 0,
                                ' so 40 - 20 = 20 rows are inserted.
                                ielse = System.Math.DivRem(dt.Rows.Count, intPageRowCount, irow)
                                If irow = 0 Then
                                    inum = dt.Rows.Count - intPageRowCount
                                Else
                                    inum = intPageRowCount * ielse
                                End If

                                .InsertRow(intStartRow + 1, inum, intCurSheet)
                            Catch ee As Exception
                                MessageBox.Show(ee.StackTrace)
                            End Try
                        End If
                        ' Clears the template area from the data start row before values are
                        ' written into it.
                        .ClearArea(1, intStartRow, ColCount, isStart, intCurSheet, 1)
                        ' Limits the detail view to rows of the current sort group, so each sort
                        ' row writes only its own details.
                        dt.DefaultView.RowFilter = "sortID =" & strgroupID
                        For irowIndex = 0 To dt.DefaultView.Count - 1
                            Dim datarowdetail As DataRow = dt.DefaultView(irowIndex).Row
                            For icol = 1 To .GetCols(CInt(intCurSheet)) - 1
                                '序号自动生成
                                If StrFiled(1) & "" = "[1]" And icol = 1 Then
                                    .SetCellString(1, SheetTotalRow, CInt(intCurSheet), CStr(SheetTotalRow - intStartRow + 1))
                                ElseIf StrFiled(icol) = "[DECODEANDNUM]" Or StrFiled(icol) = "[DECODE]" Then
                                    strTableColName = getDeCodeNum(_module, datarowdetail, StrFiled(icol))
                                    .SetCellString(icol, SheetTotalRow, CInt(intCurSheet), strTableColName)
                                ElseIf Len(StrFiled(icol)) > 2 Then
                                    Dim StrColName As String
                                    ' Strips the surrounding brackets, so "[price]" becomes the
                                    ' column name "price".
                                    StrColName = StrFiled(icol).Substring(1, StrFiled(icol).Length - 2)
                                    If datarowdetail(StrColName) IsNot DBNull.Value Then
                                        ' Non-numeric values, and numeric columns whose digit
                                        ' count is 0, take the string branch below; numeric values
                                        ' of 0 or less are left blank.
                                        If IsNumeric(datarowdetail(StrColName)) And intNumDigital(icol) > 0 Then
                                            '准备数据
                                            If datarowdetail(StrColName) > 0 Then
                                                tableTotal = CDec(datarowdetail(StrColName))
                                                Dim strZ As String = New String("0", CInt(intNumDigital(icol)))
                                                ' For 2 digits the pattern is "#.00", so 12.345 is
                                                ' rounded to two decimals before being stored as a
                                                ' number.
                                                tableTotal = CDec(Format(tableTotal, "#." & strZ))
                                                .SetCellDouble(icol, SheetTotalRow, CInt(intCurSheet), tableTotal)
                                            End If
                                        Else
                                            strTableColName = CStr(datarowdetail(StrColName))
                                            strTableColName = CStr(datarowdetail(StrColName))

                                            ' In the code column, a value that falls between "a"
                                            ' and "z" by string comparison is written as an empty
                                            ' cell.
                                            If StrColName.ToLower.Equals("code") And strTableColName >= "a" And strTableColName <= "z" Then
                                                strTableColName = ""
                                            End If
                                            .SetCellString(icol, SheetTotalRow, CInt(intCurSheet), strTableColName)
                                        End If
                                    End If
                                End If
                            Next icol
                            ' SheetTotalRow advances once per detail row and is never reset, so
                            ' rows from successive sort groups follow one another.
                            SheetTotalRow = SheetTotalRow + 1
                        Next irowIndex
                    Next
                End With
                WriteWorkSheet = True
            Catch ee As Exception
                WriteWorkSheet = False
                frm.Close()
                MessageBox.Show(ee.Message)
            Finally

            End Try

            ' Reached after both success and the inner Catch; the outer Finally then releases the
            ' connection lock.
            frm.Close()
            frm = Nothing
        Catch ex As Exception
            If frm IsNot Nothing Then frm.Close()
            MessageBox.Show(ex.Message)
        Finally
            _module.UnLockConnection()
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when there are no priced tree rows for sort 2 or when any step throws;
    ''' otherwise one row per material code with summed amount, price difference and total.
    ''' </summary>
    Function getsummaterial() As DataTable
        Dim sqlstr2 As String
        Dim strsql As String, strtreeid As String
        Dim sqldb As String
        Dim dtcloud As DataTable
        Dim dtsbsh As DataTable

        Try

            strtreeid = "SELECT treeid FROM dbo.ProjTable WHERE sortid=2 AND priceid<>-1"
            dtcloud = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strtreeid).Tables(0)

            If dtcloud.Rows.Count <= 0 Then
                Return Nothing
            End If


            ' The temporary table collects qualifying material lines from all trees so they can be
            ' grouped in one query.
            sqldb = "CREATE TABLE #CreatTableMygodddTTT (gljcode varchar(20),unit varchar(20),price decimal(18,2)," & _
           "amount decimal(18,2),name varchar(50))"
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, sqldb)


            For i = 0 To dtcloud.Rows.Count - 1
                ' Runs the per-tree summary procedure once for each tree id, with the id appended
                ' directly to the command text.
                Dim dts As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & dtcloud.Rows(i)(0)).Tables(0)
                For j = 0 To dts.Rows.Count - 1
                    ' Only codes beginning with "C" are kept, excluding those beginning with
                    ' "CHNT", and rows whose unit is "%" or the currency unit are skipped.
                    If CStr(dts.Rows(j)(0)).Trim.StartsWith("C") And CStr(dts.Rows(j)(0)).Trim.StartsWith("CHNT") = False Then
                        '如果单位=% 或单位=元 则GOTO NEXT
                        If CStr(dts.Rows(j)(1)).Trim.Equals("%") Or CStr(dts.Rows(j)(1)).Trim.Equals("元") Then Continue For
                        strsql = "insert into #CreatTableMygodddTTT (gljcode,unit,price,amount,name)" & _
                                          "values('{0}','{1}',{2},{3},'{4}')"
                        ' Single quotes in the text fields are doubled for the SQL literal; the
                        ' price and amount columns are inserted as formatted, without quotes.
                        strsql = String.Format(strsql, CStr(dts.Rows(j)(0) & "").Replace("'", "''"), CStr(dts.Rows(j)(1) & "").Replace("'", "''"), dts.Rows(j)(2), dts.Rows(j)(3), CStr(dts.Rows(j)(4) & "").Replace("'", "''"))
                        SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, strsql)
                    End If
                Next

            Next

            ' Amounts are summed per code and joined to PriceMaterial rows where both prices are
            ' positive; the price is limitprice minus price, and total is that difference times
            ' the summed amount.
            sqlstr2 = "SELECT a.gljcode ,a.name,sum(a.amount) as amount,b.price,b.unit,b.price*sum(a.amount) as total from " & _
            "#CreatTableMygodddTTT a,(select gljcode,unit,limitprice- price as price  from dbo.PriceMaterial where price>0 and limitprice>0) b " & _
            " where a.gljcode =b.gljcode group by a.gljcode,a.name,b.price,b.unit"

            dtsbsh = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlstr2).Tables(0)
            Return dtsbsh


        Catch ex As Exception
            Return Nothing
            '添加移除临时表名
        Finally
            Try
                ' The temporary table is dropped on every path, and a failure to drop is ignored.
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #CreatTableMygodddTTT")
            Catch ex As Exception

            End Try
        End Try
    End Function

    ''' <summary>
    ''' Writes one data row into curRow for columns 1 to ColCount using the same marker rules as
    ''' WriteWorkSheet, but without sequence numbers or code blanking; any exception stops the row
    ''' silently.
    ''' </summary>
    Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)

        Try
            With cell
                For i = 1 To ColCount
                    ' Markers of two characters or fewer, such as "[1]" minus content or empty
                    ' cells, are skipped.
                    If strFiled(i).Length > 2 Then
                        Dim StrColName As String
                        '取来字段名ColName 
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            Dim strDictName As String
                            strDictName = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, strDictName)
                        Else
                            StrColName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            '取来ColName的值
                            If DtRow(StrColName) IsNot DBNull.Value Then
                                Dim StrValue As String
                                If IsNumeric(DtRow(StrColName)) And intNumDigital(i) > 0 Then
                                    '准备数据
                                    If DtRow(StrColName) > 0 Then
                                        Dim tableTotal As Decimal = CDec(DtRow(StrColName))
                                        Dim strZ As String = New String("0", CInt(intNumDigital(i)))
                                        tableTotal = CDec(Format(tableTotal, "#." & strZ))
                                        .SetCellDouble(i, curRow, curSheet, tableTotal)
                                    End If
                                Else
                                    StrValue = CStr(DtRow(StrColName))
                                    .SetCellString(i, curRow, curSheet, StrValue)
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
    ''' Looks up the ration codes linked to the row's priceId and joins them with commas;
    ''' "[DECODEANDNUM]" also appends each amount after "*".
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim StrValue As String
        Dim StrCode As String
        Try
            If strKey.ToUpper = "[DECODE]" Then
                Dim StrSql As String
                Dim dt As DataTable
                StrSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, StrSql).Tables(0)
                For Each row As DataRow In dt.Rows
                    '取出字符串
                    StrValue = Trim(CStr(row(0)))
                    '判断字符串是否以0 1 2开头 不是跳过
                    If StrValue.Length > 2 AndAlso (Left(StrValue, 1) <> "0" And Left(StrValue, 1) <> "1" And Left(StrValue, 1) <> "2" And Left(StrValue, 1) <> "3" _
                    And Left(StrValue, 1) <> "4" And Left(StrValue, 1) <> "5" And Left(StrValue, 1) <> "6" And Left(StrValue, 1) <> "7" _
                    And Left(StrValue, 1) <> "8" And Left(StrValue, 1) <> "9") Then
                        ' A code longer than 2 characters that starts with a non-digit loses its
                        ' first character, and one more if the next is also a non-digit: "AB0101"
                        ' becomes "0101", "X12" becomes "12".
                        StrValue = Right(StrValue, StrValue.Length - 1)
                        If Left(StrValue, 1) <> "0" And Left(StrValue, 1) <> "1" And Left(StrValue, 1) <> "2" And Left(StrValue, 1) <> "3" _
                     And Left(StrValue, 1) <> "4" And Left(StrValue, 1) <> "5" And Left(StrValue, 1) <> "6" And Left(StrValue, 1) <> "7" _
                     And Left(StrValue, 1) <> "8" And Left(StrValue, 1) <> "9" Then
                            StrValue = Right(StrValue, StrValue.Length - 1)
                        End If
                    End If

                    ' Each code is added with a leading comma, which is removed after the loop.
                    StrCode = StrCode & "," & StrValue
                Next

                ' When the query returns no rows, StrCode is still Nothing, so this check throws
                ' and the Catch returns an empty string.
                If StrCode.Length > 0 Then
                    StrCode = Right(StrCode, StrCode.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim StrSql As String
                Dim dt As DataTable
                StrSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
               " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, StrSql).Tables(0)
                For Each row As DataRow In dt.Rows
                    '取出字符串
                    StrValue = Trim(CStr(row(0)))
                    '判断字符串是否以0 1 2开头 不是跳过
                    If StrValue.Length > 2 AndAlso (Left(StrValue, 1) <> "0" And Left(StrValue, 1) <> "1" And Left(StrValue, 1) <> "2" And Left(StrValue, 1) <> "3" _
                    And Left(StrValue, 1) <> "4" And Left(StrValue, 1) <> "5" And Left(StrValue, 1) <> "6" And Left(StrValue, 1) <> "7" _
                    And Left(StrValue, 1) <> "8" And Left(StrValue, 1) <> "9") Then
                        StrValue = Right(StrValue, StrValue.Length - 1)
                        If Left(StrValue, 1) <> "0" And Left(StrValue, 1) <> "1" And Left(StrValue, 1) <> "2" And Left(StrValue, 1) <> "3" _
                     And Left(StrValue, 1) <> "4" And Left(StrValue, 1) <> "5" And Left(StrValue, 1) <> "6" And Left(StrValue, 1) <> "7" _
                     And Left(StrValue, 1) <> "8" And Left(StrValue, 1) <> "9" Then
                            StrValue = Right(StrValue, StrValue.Length - 1)
                        End If
                    End If

                    ' Val turns the amount text into a number, so codes "A0101" with amount 2 and
                    ' "0202" with amount 1.5 give "0101*2,0202*1.5".
                    StrCode = StrCode & "," & StrValue & "*" & Val(Trim(row(1) & ""))
                Next

                If StrCode.Length > 0 Then
                    StrCode = Right(StrCode, StrCode.Length - 1)
                End If
            End If
            ' A key that matches neither marker leaves StrCode unset and returns Nothing.
            getDeCodeNum = StrCode
        Catch ex As Exception
            getDeCodeNum = ""
        End Try

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the options dialog preloaded from the saved option and saves the result; returns True
    ''' only when an option was saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim objOption As Object
        objOption = LoadOption()

        Dim frmOption As New frmFbGS
        If objOption Is Nothing Then
            ' With no saved option the dialog starts with NotPrintSonCode cleared.
            frmOption.NotPrintSonCode = False

        Else
            Dim theoption As frm_FBGS
            theoption = CType(objOption, frm_FBGS)
            frmOption.loadSet(theoption.NotShowEndCode)

        End If
        frmOption.ShowDialog()

        '保存数据
        Dim newoption As New frm_FBGS
        ' The dialog's NotPrintSonCode is stored as the option's NotShowEndCode, which
        ' WriteWorkSheet reads to choose the procedure argument.
        newoption.NotShowEndCode = frmOption.NotPrintSonCode
        Dim objNewOption As Object
        objNewOption = newoption

        frmOption.Dispose()
        frmOption = Nothing

        If objOption Is Nothing Then
            SaveOption(objNewOption)
            Return True
        ElseIf (Not objOption.Equals(objNewOption)) Then
            SaveOption(objNewOption)
            Return True
        Else
            Return False
        End If
    End Function
End Class
