' Fills a cell-control worksheet with a project estimate table and provides helpers for material
' totals and ration-code text. WriteWorkSheet reads one user option, which LoadOption and
' SaveOption store and SetReportFormat's dialog edits. It then queries the sort rows and detail
' rows on the module's connection, inserts rows to enlarge the template's data area, and writes
' each detail row column by column from bracketed field tokens read from the template. Tokens
' [DECODE] and [DECODEANDNUM] are turned into text by getDeCodeNum, which FillCellData1 also uses
' for single-row filling. getsummaterial works on its own, creating and dropping a session temp
' table on the same connection.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports System.Data.SqlClient

''' <summary>
''' Overrides of ReportBase that identify this report, its group and its template file, and fill the
''' worksheet from the project database.
''' </summary>
Public Class ReportProjTable
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    ''' <summary>
    ''' Passes the module straight to ReportBase, which supplies the _module used here for every
    ''' connection and project setting.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.3、建筑工程概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_建筑工程概算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the fill block finishes; a failure inside it or before it shows a
    ''' message box and yields False. The connection lock taken first is released in the Finally in
    ''' every path, so all queries below run while it is held. beginSheetIndex serves as both the
    ''' template sheet and the target sheet, and endSheetIndex is not read.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            _module.LockConnection()
            ' When no option is stored yet, SetReportFormat shows its dialog and saves the choice
            ' because no earlier option existed, so the second LoadOption has a value to cast.
            Dim optionObj As Object = LoadOption()
            If optionObj Is Nothing Then
                SetReportFormat()
                optionObj = LoadOption()
            End If
            Dim myOption As option_report.frm_FBGS = optionObj
            Dim notPrintZeroItem As Integer = 0
            ' -1 is VB's True, so the If below treats notPrintZeroItem as a flag: with
            ' NotShowEndCode set, the procedure is called with 0 as its second argument instead of
            ' 1.
            If myOption.NotShowEndCode = True Then notPrintZeroItem = -1

            Dim ReportInfo As New frmReportPB

            Dim DtSortAndProjName As DataTable
            Dim dtProjTableFixture As DataTable
            Dim sqlstr As String
            Dim bResult As Boolean
            ' Only rows with sortid 1 are read; each one drives one pass of the fill loop below.
            sqlstr = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal " & _
                             " FROM ProjTableSort where sortid=1"
            DtSortAndProjName = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlstr).Tables(0)
            sqlstr = "exec PR_Report_ProjTableFixture 1,1"
            If notPrintZeroItem Then
                sqlstr = "exec PR_Report_ProjTableFixture 1,0"
            End If
            dtProjTableFixture = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlstr).Tables(0)
            ' The progress form is shown before filling and is closed on both the success and
            ' error paths.
            ReportInfo.Show()

            Try
                With cell
                    .ReDraw()
                    .Refresh()

                    Dim bottomtitleline As Integer
                    Dim tableheadline As Integer
                    .PrintGetBottomTitle(bottomtitleline, tableheadline)
                    Dim curSheet As Short
                    Dim HeadSheet As Short
                    curSheet = beginSheetIndex

                    HeadSheet = beginSheetIndex
                    Dim MaxCol As Integer       '表格列数
                    Dim curRow As Integer       '表格行数 不包括 标题 和 表头 只包含表格数据行数
                    Dim HandRow As Integer
                    Dim endRow As Integer
                    Dim i As Integer
                    Dim j As Integer
                    Dim strFiled() As String
                    Dim FildRowid() As Integer
                    Dim fillFiledName As String
                    Dim fillFiledValue As String
                    Dim fillFiledValueDecimal As Decimal
                    Dim FildRowidStr As String

                    '  获取 标题设定行 数 行数 ，列数，数据填写的起始行 及 开始列
                    ReportCommon.ReportGetTableProperty(cell, HeadSheet, endRow, HandRow, MaxCol, curRow, strFiled, FildRowid, False)
                    Dim tmpStr As String = ""
                    ' Rewrites header cells in the three rows ending at the first data row. The
                    ' placeholder RMB becomes one unit label when the project's calculation unit
                    ' is 1, compared within 0.00001 rather than exactly, and the other label for
                    ' any other unit. The column loop stops one short of GetCols.
                    For i = 1 To .GetCols(HeadSheet) - 1 '将修改单方成本 按修改要求加入 单位万元
                        For j = curRow - 2 To curRow
                            tmpStr = .GetCellString(i, j, HeadSheet)
                            If tmpStr.IndexOf("RMB") >= 0 Then
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    tmpStr = tmpStr.Replace("RMB", "元")
                                Else
                                    tmpStr = tmpStr.Replace("RMB", "万元")
                                End If
                                .SetCellString(i, j, HeadSheet, tmpStr)
                            End If

                        Next
                    Next

                    ' LastRowNum keeps the first data row found by the header pass and becomes the
                    ' write cursor; it advances by one per detail row and is never reset between
                    ' sort rows.
                    Dim LastRowNum As Integer
                    LastRowNum = curRow
                    Dim HeadRowNum As Integer
                    HeadRowNum = 1
                    curRow = 0      '将表格数据行 重写为 0 开始

                    '   获取 标题设定行 数 行数 ，列 列数 ，数据填写的起始行 及 开始列
                    ReportCommon.ReportGetTableProperty(cell, curSheet, endRow, HandRow, MaxCol, curRow, strFiled, FildRowid, True)
                    ReportCommon.ReportSetGysOrGs(_module, cell, curSheet, MaxCol, curRow)
                    ReportInfo.setPB(DtSortAndProjName.Rows.Count, 0)
                    For Each myrow As DataRow In DtSortAndProjName.Rows
                        ' PBAdd is called once per sort row; when it returns True the loop stops,
                        ' the rows already written stay, and the result is still reported as
                        ' success.
                        If ReportInfo.PBAdd(1) Then Exit For
                        Dim SortCode As Integer
                        SortCode = myrow("Sortid")

                        ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, Nothing, HeadRowNum, curRow, curRow + HandRow, endRow)

                        ' Rows are inserted only when there are more detail rows than the
                        ' template's HandRow data rows. DivRem gives full pages and a remainder:
                        ' an exact fit inserts Count - HandRow rows, otherwise HandRow * pages.
                        ' With HandRow 20, 45 rows give 2 pages remainder 5 and insert 40 (60 in
                        ' all); 40 rows give remainder 0 and insert 20 (40 in all). The count
                        ' covers all detail rows, not just the current sort.
                        If dtProjTableFixture.Rows.Count > HandRow Then

                            Try

                                Dim recCount As Integer = 0
                                Dim PageCount As Integer = 0
                                Dim PageNum As Integer = 0
                                PageCount = Math.DivRem(dtProjTableFixture.Rows.Count, HandRow, recCount)

                                If recCount = 0 Then
                                    PageNum = dtProjTableFixture.Rows.Count - HandRow
                                Else
                                    PageNum = HandRow * PageCount
                                End If
                                cell.InsertRow(curRow + 1, PageNum, curSheet)

                            Catch myExp As Exception
                                ' A failure here, such as DivRem dividing by a HandRow of 0, only
                                ' shows the stack trace; filling continues without the extra rows.
                                System.Windows.Forms.MessageBox.Show(myExp.StackTrace)
                            End Try

                        End If

                        ' Clears the data area from curRow to endRow so that leftover template
                        ' content does not mix with the values written next.
                        cell.ClearArea(1, curRow, MaxCol, endRow, curSheet, 1) 'Reset For Data Fill
                        ' Keeps only detail rows whose sortID matches the current sort row;
                        ' DefaultView is shared, so each pass replaces the previous filter.
                        dtProjTableFixture.DefaultView.RowFilter = "sortID =" & SortCode
                        Dim RowCount As Integer
                        For RowCount = 0 To dtProjTableFixture.DefaultView.Count - 1
                            Dim myprojRow As DataRow
                            myprojRow = dtProjTableFixture.DefaultView.Item(RowCount).Row
                            For i = 1 To .GetCols(curSheet) - 1
                                ' A first-column token of [1] means a running number, LastRowNum -
                                ' curRow + 1, which is 1 on the first data row when LastRowNum
                                ' starts equal to curRow. The & "" lets a Nothing token compare as
                                ' an empty string.
                                If (strFiled(1) & "") = "[1]" And i = 1 Then
                                    .SetCellString(1, LastRowNum, curSheet, (LastRowNum - curRow + 1))
                                ElseIf (strFiled(i) = "[DECODEANDNUM]") Or (strFiled(i) = "[DECODE]") Then
                                    fillFiledValue = getDeCodeNum(_module, myprojRow, strFiled(i))
                                    .SetCellString(i, LastRowNum, curSheet, fillFiledValue)
                                ElseIf Len(strFiled(i)) > 2 Then

                                    ' Stripping the first and last characters of a bracketed token
                                    ' gives the DataRow column name, so [Total] reads column
                                    ' Total; a missing column throws, and the fill ends with a
                                    ' message.
                                    fillFiledName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                                    If Not myprojRow.Item(fillFiledName) Is System.DBNull.Value Then
                                        ' A positive FildRowid marks a numeric column with that
                                        ' many decimals. Numbers are written only when above zero,
                                        ' so zero and negative amounts leave the cleared cell
                                        ' blank. Numeric values in a column with FildRowid 0 fall
                                        ' to the string branch.
                                        If IsNumeric(myprojRow.Item(fillFiledName)) And FildRowid(i) > 0 Then

                                            If myprojRow.Item(fillFiledName) > 0 Then
                                                fillFiledValueDecimal = myprojRow.Item(fillFiledName)
                                                FildRowidStr = StrDup(FildRowid(i), "0")
                                                ' Format returns text that is converted back to
                                                ' Decimal, which rounds to the decimal count:
                                                ' 1234.567 with FildRowid 2 uses #.00 and gives
                                                ' 1234.57.
                                                fillFiledValueDecimal = Format(fillFiledValueDecimal, "#." & FildRowidStr)
                                                .SetCellDouble(i, LastRowNum, curSheet, fillFiledValueDecimal)
                                            End If
                                        Else
                                            fillFiledValue = myprojRow.Item(fillFiledName)
                                            ' In the code column, a value is blanked when VB
                                            ' string comparison places it at or after "a" and at
                                            ' or before "z"; any other value is written as text.
                                            If fillFiledName.ToLower.Equals("code") And fillFiledValue >= "a" And fillFiledValue <= "z" Then
                                                fillFiledValue = ""
                                            End If
                                            .SetCellString(i, LastRowNum, curSheet, fillFiledValue)
                                        End If
                                    End If
                                End If
                            Next i

                            LastRowNum = LastRowNum + 1

                        Next RowCount

                    Next myrow
                End With
                bResult = True
            Catch myex As Exception
                bResult = False
                ReportInfo.Close()
                System.Windows.Forms.MessageBox.Show(myex.Message)
            End Try
            ReportInfo.Close()
            ReportInfo = Nothing
            Return bResult
        Catch ex As Exception
            ' Errors outside the fill block, such as a failed query or option cast, show a
            ' message, and the function returns the default False.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        Finally
            ' Always paired with the LockConnection at the start, including when something fails
            ' early.
            _module.UnLockConnection()
        End Try
    End Function
    '获取主要材料汇总
    Public Function getsummaterial() As DataTable
        ' Collects per-material amounts across all ProjTable rows of sort 1 that have a price,
        ' then prices them by the gap between limit price and price in PriceMaterial. Returns
        ' Nothing when no such rows exist or on any error.
        Try
            Dim queryPriceStr As String = "SELECT treeid FROM dbo.ProjTable WHERE sortid=1 AND priceid<>-1"
            Dim dtPriceTmp As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, queryPriceStr).Tables(0)
            ' Returning here still runs the Finally; its drop fails because the temp table was
            ' never created, and that error is swallowed.
            If (dtPriceTmp.Rows.Count <= 0) Then
                Return Nothing
            End If
            ' A # temp table lives only in the SQL Server session that created it, so the inserts
            ' and the final select must run on this same _module.Connection to see it.
            Dim createTableStr As String = "CREATE TABLE #CreatTableMygodddTTT (gljcode varchar(20),unit varchar(20),price decimal(18,2),amount decimal(18,2),name varchar(50))"
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, createTableStr)
            For i As Integer = 0 To dtPriceTmp.Rows.Count - 1
                Dim queryStr As String = "exec PR_Report_TableSumGLj @treeid"
                Dim gljdt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, queryStr, New SqlParameter("@treeid", dtPriceTmp.Rows(i)(0))).Tables(0)
                For j As Integer = 0 To gljdt.Rows.Count - 1
                    Dim tmpstr As String = gljdt.Rows(j)(0)
                    ' Only codes starting with C, except those starting with CHNT, are kept, and
                    ' rows whose unit is % or the currency-unit text are skipped.
                    If tmpstr.Trim().StartsWith("C") And (Not tmpstr.Trim.StartsWith("CHNT")) Then
                        If CStr(gljdt.Rows(j)(1)).Trim.Equals("%") Or CStr(gljdt.Rows(j)(1)).Trim.Equals("元") Then
                            Continue For
                        End If
                        Dim instr As String = "insert into #CreatTableMygodddTTT (gljcode,unit,price,amount,name)values(@gljcode,@unit,@price,@amount,@name)"
                        SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, instr, _
                            New SqlParameter("@gljcode", gljdt.Rows(j)(0)), _
                            New SqlParameter("@unit", gljdt.Rows(j)(1)), _
                            New SqlParameter("@price", gljdt.Rows(j)(2)), _
                            New SqlParameter("@amount", gljdt.Rows(j)(3)), _
                            New SqlParameter("@name", gljdt.Rows(j)(4)))
                    End If
                Next
            Next
            ' Sums amounts per code and name and joins PriceMaterial rows whose price and
            ' limitprice are both above zero. The result's price is limitprice minus price, and
            ' total is that gap times the summed amount. Example: limitprice 10, price 8 and
            ' amounts 3 and 2 give amount 5, price 2, total 10. Materials without a qualifying
            ' PriceMaterial row drop out of the join.
            Dim selectmaStr As String = "SELECT a.gljcode ,a.name,sum(a.amount) as amount,b.price,b.unit,b.price*sum(a.amount) as total from #CreatTableMygodddTTT a,(select gljcode,unit,limitprice- price as price  from dbo.PriceMaterial where price>0 and limitprice>0) b  where a.gljcode =b.gljcode group by a.gljcode,a.name,b.price,b.unit"
            Dim datamate As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, selectmaStr).Tables(0)
            Return datamate
        Catch ex As Exception
            Return Nothing
        Finally
            Try
                ' Drops the temp table on every path so a later call can create it again in the
                ' same session; a failed drop is ignored.
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #CreatTableMygodddTTT")
            Catch ex As Exception

            End Try
        End Try
    End Function
    '填充单元格数据
    Public Shared Function FillCellData1(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        ' Writes one DataRow into row curRow for columns 1 to ColCount, using WriteWorkSheet's
        ' token rules but without the running-number column or the code blanking. It has no
        ' declared return type, so it returns Nothing. Any exception, such as a Nothing token or a
        ' missing column, silently stops the remaining columns.
        Dim fillFiledName As String
        Dim fillFiledValue As String
        Dim fillFiledValueDecimal As Decimal
        Dim fillFiledRowiStr As String

        Try
            With cell
                Dim i As Integer
                For i = 1 To ColCount
                    ' Tokens of two characters or fewer, such as [], hold no field name and are
                    ' skipped.
                    If strFiled(i).Length <= 2 Then Continue For
                    If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                        fillFiledValue = getDeCodeNum(item, DtRow, strFiled(i))
                        .SetCellString(i, curRow, curSheet, fillFiledValue)
                    Else
                        fillFiledName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If Not DtRow(fillFiledName) Is DBNull.Value Then
                            If IsNumeric(DtRow.Item(fillFiledName)) And intNumDigital(i) > 0 Then
                                ' Same positive-only rule as in WriteWorkSheet: non-positive
                                ' numbers leave the cell untouched.
                                If DtRow.Item(fillFiledName) > 0 Then
                                    fillFiledValueDecimal = DtRow.Item(fillFiledName)
                                    fillFiledRowiStr = StrDup(intNumDigital(i), "0")
                                    fillFiledValueDecimal = Format(fillFiledValueDecimal, "#." & fillFiledRowiStr)
                                    .SetCellDouble(i, curRow, curSheet, fillFiledValueDecimal)
                                End If
                            Else
                                fillFiledValue = DtRow.Item(fillFiledName)
                                .SetCellString(i, curRow, curSheet, fillFiledValue)
                            End If
                        End If
                    End If
                Next i
            End With
        Catch ex As Exception

        End Try
    End Function
    '获取code表达式的值
    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String

        ' Builds a comma-separated list of the ration codes linked to the row's priceId;
        ' [DECODEANDNUM] also adds each link's amount after a *. The key match ignores case, and
        ' any other key returns Nothing. With no linked rations, returnStr is still Nothing, its
        ' Length throws, and the catch returns an empty string.
        Try
            Dim returnStr As String
            Dim fillvalue As String
            If strKey.ToUpper = "[DECODE]" Then
                Dim selfstr As String = "select A.rationcode , B.amount " & _
                                " from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=@priceid"
                Dim dtdeCode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, selfstr, New SqlParameter("@priceid", dtRow("priceId"))).Tables(0)
                For Each mydcRow As DataRow In dtdeCode.Rows
                    fillvalue = Trim(CStr(mydcRow(0)))
                    ' Codes longer than two characters lose up to two leading non-digit
                    ' characters: AB123 and A123 both become 123, and X1-2 becomes 1-2. Codes of
                    ' two characters or fewer are kept whole.
                    If fillvalue.Length > 2 AndAlso (Left(fillvalue, 1) <> "0" And Left(fillvalue, 1) <> "1" And Left(fillvalue, 1) <> "2" _
                            And Left(fillvalue, 1) <> "3" And Left(fillvalue, 1) <> "4" And Left(fillvalue, 1) <> "5" And Left(fillvalue, 1) <> "6" _
                            And Left(fillvalue, 1) <> "7" And Left(fillvalue, 1) <> "8" And Left(fillvalue, 1) <> "9") Then
                        fillvalue = Right(fillvalue, fillvalue.Length - 1)
                        If Left(fillvalue, 1) <> "0" And Left(fillvalue, 1) <> "1" And Left(fillvalue, 1) <> "2" _
                                And Left(fillvalue, 1) <> "3" And Left(fillvalue, 1) <> "4" And Left(fillvalue, 1) <> "5" And Left(fillvalue, 1) <> "6" _
                                And Left(fillvalue, 1) <> "7" And Left(fillvalue, 1) <> "8" And Left(fillvalue, 1) <> "9" Then
                            fillvalue = Right(fillvalue, fillvalue.Length - 1)
                        End If
                    End If
                    ' returnStr starts as Nothing, and Nothing & "," yields ",", so the list
                    ' always has one leading comma, which the step after the loop removes.
                    returnStr = returnStr & "," & fillvalue
                Next
                If returnStr.Length > 0 Then
                    returnStr = Microsoft.VisualBasic.Right(returnStr, returnStr.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim selfstr As String = "select A.rationcode , B.amount " & _
                                " from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=@priceid"
                Dim dtdeCode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, selfstr, New SqlParameter("@priceid", dtRow("priceId"))).Tables(0)
                For Each mydcRow As DataRow In dtdeCode.Rows
                    fillvalue = Trim(CStr(mydcRow(0)))
                    If fillvalue.Length > 2 AndAlso (Left(fillvalue, 1) <> "0" And Left(fillvalue, 1) <> "1" And Left(fillvalue, 1) <> "2" _
                            And Left(fillvalue, 1) <> "3" And Left(fillvalue, 1) <> "4" And Left(fillvalue, 1) <> "5" And Left(fillvalue, 1) <> "6" _
                            And Left(fillvalue, 1) <> "7" And Left(fillvalue, 1) <> "8" And Left(fillvalue, 1) <> "9") Then
                        fillvalue = Right(fillvalue, fillvalue.Length - 1)
                        If Left(fillvalue, 1) <> "0" And Left(fillvalue, 1) <> "1" And Left(fillvalue, 1) <> "2" _
                                And Left(fillvalue, 1) <> "3" And Left(fillvalue, 1) <> "4" And Left(fillvalue, 1) <> "5" And Left(fillvalue, 1) <> "6" _
                                And Left(fillvalue, 1) <> "7" And Left(fillvalue, 1) <> "8" And Left(fillvalue, 1) <> "9" Then
                            fillvalue = Right(fillvalue, fillvalue.Length - 1)
                        End If
                    End If

                    ' Val reads the leading number of the amount text, so code 123 with amount 2.5
                    ' gives 123*2.5, and an empty amount gives *0.
                    returnStr = returnStr & "," & fillvalue & "*" & Val(Microsoft.VisualBasic.Trim(mydcRow(1) & ""))
                Next
                If returnStr.Length > 0 Then
                    returnStr = Microsoft.VisualBasic.Right(returnStr, returnStr.Length - 1)
                End If
            End If
            getDeCodeNum = returnStr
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
    ''' Shows the option dialog modally, seeded from the stored option or with NotPrintSonCode off
    ''' when none exists. A new option is built from NotPrintSonCode whichever way the dialog
    ''' closed. The option is saved and True returned when none was stored or Equals reports a
    ''' difference; otherwise the function ends with the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim myOption As Object
        myOption = LoadOption()


        Dim myFRM As New frmFbGS
        With myFRM
            If myOption Is Nothing Then
                .NotPrintSonCode = False
            Else
                Dim myPMOption As option_report.frm_FBGS = myOption
                .loadSet(myPMOption.NotShowEndCode)
            End If
            .ShowDialog()
        End With

        Dim newOption As New option_report.frm_FBGS
        newOption.NotShowEndCode = myFRM.NotPrintSonCode
        ' The dialog is disposed only after its setting has been copied into newOption.
        myFRM.Dispose()

        If myOption Is Nothing OrElse Not myOption.Equals(newOption) Then
            SaveOption(newOption)
            Return True
        End If
    End Function
End Class
