' Builds a yearly investment report in a Cell grid control from SQL queries over the project's
' money flow tables. SetReportFormat asks for three outline depths through a dialog, starting from
' any saved option, and saves them when they are new or changed. WriteWorkSheet loads those
' depths, calling SetReportFormat first when none are saved, and uses them to filter the rows of a
' union query whose year columns come from the configured year count. It then widens the sheet to
' one column per year, inserts body rows when the result has more rows than the template, and
' writes each field into the column the template names. The module connection stays locked for the
' whole write and is unlocked in Finally.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex
Imports VbLibrary.DataLayer
Imports ZalbeRex.DataAccess.PrjReport
Imports AxCELL50Lib
Imports Microsoft
Imports option_report

Public Class ReportMoneyFlowMain
    Inherits ReportBase
    ''' <summary>
    ''' Only read after WriteWorkSheet sets it from PrjMoneyFinalPar.ComputeByMoneyYear, so the True
    ''' default does not reach ReportSetMoneyYearOrFlow.
    ''' </summary>
    Private IsComputeMoneyYear As Boolean = True
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    '报表生成后需要调整报表的格式
    Public Overrides Function SetReportFormat() As Boolean
        Dim Option1 As Object
        Option1 = LoadOption()
        With New frmMoneyYear
            ' With no saved option, all three levels start at 2. Otherwise both the spin controls
            ' and the level properties are seeded from the saved o1 to o3.
            If Option1 Is Nothing Then
                .PeopleLevel = 2
                .foundationLevel = 2
                .DependLevel = 2
            Else
                Dim LoadedOption As frm_MoneyYear = CType(Option1, frm_MoneyYear)
                ' o1 is the foundation depth, o2 people and o3 depend.
                .nupFoundation.Value = LoadedOption.o1
                .nupPeople.Value = LoadedOption.o2
                .nupdepend.Value = LoadedOption.o3
                .foundationLevel = LoadedOption.o1
                .PeopleLevel = LoadedOption.o2
                .DependLevel = LoadedOption.o3
            End If
            ' ShowDialog blocks until the dialog closes. Whatever the level properties hold
            ' afterwards, changed or not, is copied into a fresh option.
            .ShowDialog()

            Dim Option2 As New frm_MoneyYear
            Option2.o1 = .foundationLevel
            Option2.o2 = .PeopleLevel
            Option2.o3 = .DependLevel
            .Dispose()

            ' Saves and returns True on the first run, or when Equals reports Option2 as different
            ' from the loaded option. Otherwise nothing is saved and the result is False.
            If (Option1 Is Nothing) OrElse (Option1.Equals(Option2) = False) Then
                SaveOption(Option2)
                Return True
            End If
        End With
        Return False
    End Function

#Region "ReportBase的虚属性"
    '报表名称
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.12、资金流量表\分年度投资汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property
    '模板文件名
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' WriteWorkSheet expects this template to have a single year column at column 4 and
            ' title rows that span the sheet above BottomTitleRow.
            Return "概算表_资金流量表.cll"
        End Get
    End Property

    '需要装载选项
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    '写工作表，由派生类实现
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim option1 As Object

            Dim m As Integer
            Dim n As Integer
            Dim d As Integer

            ' When no option has been saved yet, the dialog is shown first and the option it saves
            ' is loaded again, so m, n and d always come from a stored option.
            option1 = LoadOption()
            If option1 Is Nothing Then
                Me.SetReportFormat()
                option1 = LoadOption()
            End If
            With CType(option1, frm_MoneyYear)
                m = .o1
                n = .o2
                d = .o3
            End With

            '注意：一定要按投资的顺序排序
            Dim dt_YearSum As DataTable
            dt_YearSum = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "SELECT YearSum FROM ProjTableYearSetup").Tables(0)
            ' A missing row or a value that does not convert falls back to one year, so the column
            ' lists built below are never empty.
            Dim YearSum As Integer = 1
            Try
                YearSum = CInt(dt_YearSum.Rows(0)("YearSum"))
            Catch ex As Exception
                YearSum = 1
            End Try

            Dim sBuildedYears As String = ""
            Dim sPreBuildedYears As String = ""
            ' For YearSum 3 the loop gives "[YP1],[YP2],[YP3]" plus the same list with an "a."
            ' prefix. The trailing comma is then removed.
            For i As Integer = 1 To YearSum
                sBuildedYears += "[YP" & i.ToString() & "],"
                sPreBuildedYears += "a.[YP" & i.ToString() & "],"
            Next
            sBuildedYears = sBuildedYears.Remove(sBuildedYears.Length - 1, 1)
            sPreBuildedYears = sPreBuildedYears.Remove(sPreBuildedYears.Length - 1, 1)
            ' dd1 keeps the bare year column names for the header row, because sBuildedYears is
            ' about to be replaced by the full query text.
            Dim dd1() As String = sBuildedYears.Split(","c)

            Dim rationsort As Integer = CInt(SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "SELECT RATIONSORT FROM ITEMSETUP").Tables(0).Rows(0)("rationsort"))


            ' With RATIONSORT 100, treeid 4 is left out of the PrjMoneyFinal rows and one extra
            ' row with treeid 6 is added. That row sums treeids 4 and 12, and each [YPn] is
            ' rewritten as sum([YPn]). In the other branch, treeid 4 is listed as is and no sum
            ' row is added.
            If rationsort = 100 Then
                sBuildedYears = " select treeid,sortid,Treecode, moneysort, code,name,Totalmoney," & sBuildedYears & "  from dbo.ProjMoneyFlowdetail  where  IsMoneyyear = 1 And moneysort = 1 " & " and  sortid<8 and len(treecode)/4<={0} " & _
                    "  Union select treeid,sortid,Treecode, moneysort, code,name,Totalmoney," & sBuildedYears & "  from dbo.ProjMoneyFlowdetail  where  IsMoneyyear = 1 And moneysort = 1 " & " and  sortid=8 and len(treecode)/4<={1} " & _
                    " Union select treeid,sortid,Treecode, moneysort, code,name,Totalmoney," & sBuildedYears & "  from dbo.ProjMoneyFlowdetail  where  IsMoneyyear = 1 And moneysort = 1 " & " and  sortid=9 and len(treecode)/4<={2} " & _
                    " Union SELECT 0 as treeid,999 as sortid,'9999' as Treecode,100 as moneysort,'' as code ,'分年度投资'as name, totalmoney as total," & sBuildedYears & "  FROM dbo.Projtableyear where treeid=-900 " & _
                    " union SELECT smallorder as treeid ,1000 as sortid, '9999' as Treecode, 100 as moneysort ,'' as code, ltrim(name), total, " & _
                    sBuildedYears & " FROM PrjMoneyFinal where  treeid not in (6,9,10,4,11,13,14,12) " & _
                    " union SELECT 6 as treeid ,1000 as sortid, '9999' as Treecode, 100 as moneysort ,'' as code, '建设期利息', sum(total)," & _
                    sBuildedYears.Replace("[", "sum([").Replace("]", "])") & "    FROM PrjMoneyFinal where  treeid   in (4,12) order by sortid,Treecode,moneysort desc"
            Else
                ' Both variants order by sortid, then Treecode, then moneysort descending. Detail
                ' rows with sortid up to 9 come first, then the 999 year total, then the 1000
                ' final rows. The sheet is filled in this order.
                sBuildedYears = " select treeid,sortid,Treecode, moneysort, code,name,Totalmoney," & sBuildedYears & "  from dbo.ProjMoneyFlowdetail  where  IsMoneyyear = 1 And moneysort = 1 " & " and  sortid<8 and len(treecode)/4<={0} " & _
                    "  Union select treeid,sortid,Treecode, moneysort, code,name,Totalmoney," & sBuildedYears & "  from dbo.ProjMoneyFlowdetail  where  IsMoneyyear = 1 And moneysort = 1 " & " and  sortid=8 and len(treecode)/4<={1} " & _
                    " Union select treeid,sortid,Treecode, moneysort, code,name,Totalmoney," & sBuildedYears & "  from dbo.ProjMoneyFlowdetail  where  IsMoneyyear = 1 And moneysort = 1 " & " and  sortid=9 and len(treecode)/4<={2} " & _
                    " Union SELECT 0 as treeid,999 as sortid,'9999' as Treecode,100 as moneysort,'' as code ,'分年度投资'as name, totalmoney as total," & sBuildedYears & "  FROM dbo.Projtableyear where treeid=-900 " & _
                    " union SELECT smallorder as treeid ,1000 as sortid, '9999' as Treecode, 100 as moneysort ,'' as code, ltrim(name), total, " & _
                    sBuildedYears & " FROM PrjMoneyFinal where  treeid not in (6,9,10,11,13,14,12) order by sortid,Treecode,moneysort desc"
            End If


            ' {0}, {1} and {2} take the outline depths m (o1), n (o2) and d (o3) of the sortid<8,
            ' sortid=8 and sortid=9 rows. len(treecode)/4 is a row's depth at four characters per
            ' level, so treecode "00010002" is depth 2 and is shown when its depth is 2 or more.
            sBuildedYears = String.Format(sBuildedYears, m, n, d)
            Dim Datay As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sBuildedYears).Tables(0)

            Dim form As New frmReportPB
            form.Show()
            form.Close()
            Try
                '变量定义

                Dim x As Integer

                Dim MoneyIndex() As Integer

                With cell
                    Dim j As Integer
                    Dim k As Integer

                    .ReDraw()
                    .Refresh()
                    Dim tbBegin As Integer '取表头的高度
                    Dim ActualHeadRows As Integer '表头实际行数

                    Dim NameIndex() As String
                    Dim BottomTitleRow As Integer '底端标题的高度

                    Dim BeginRowIndex As Integer '记录动态表体区域开始行
                    Dim ColCount As Integer '列数

                    Dim BeginColIndex As Integer '记录动态体开始列
                    .PrintGetBottomTitle(j, k)
                    Dim sheetIndex As Short = CType(beginSheetIndex, Short)
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, BeginRowIndex, ColCount, BeginColIndex, BottomTitleRow, NameIndex, MoneyIndex, False)   '获取报表的基本属性
                    tbBegin = BottomTitleRow
                    ActualHeadRows = 1  '表头行数
                    ' For YearSum 3, two columns are inserted at column 5. Columns 4 to 6 then get
                    ' the numbers 1 to 3 one row above BottomTitleRow and YP1 to YP3 on it. The
                    ' three title rows above are merged again across the wider sheet.
                    If YearSum > 1 Then
                        .InsertCol(5, YearSum - 1, 0)
                        For x = 1 To YearSum
                            .SetCellString(x + 3, BottomTitleRow - 1, sheetIndex, x.ToString())
                            .SetCellString(x + 3, BottomTitleRow, sheetIndex, dd1(x - 1))

                        Next
                        .MergeCells(4, BottomTitleRow - 2, .GetCols(sheetIndex) - 1, BottomTitleRow - 2)
                        .MergeCells(1, BottomTitleRow - 3, .GetCols(sheetIndex) - 1, BottomTitleRow - 3)
                        .MergeCells(1, BottomTitleRow - 4, .GetCols(sheetIndex) - 1, BottomTitleRow - 4)

                    End If
                    BottomTitleRow = 0

                    ' BottomTitleRow is cleared before this second read of the table properties,
                    ' so ColCount, NameIndex and MoneyIndex reflect the sheet after the inserted
                    ' columns. tbBegin keeps the row from the first read as the first data row.
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, BeginRowIndex, ColCount, BeginColIndex, BottomTitleRow, NameIndex, MoneyIndex, True) '获取报表的基本属性


                    ReportCommon.ReportFillHeadBotton(_module, cell, sheetIndex, Nothing, 1, BottomTitleRow, BottomTitleRow + ColCount, BeginRowIndex)

                    ' Boolean.Parse needs the text "True" or "False". A missing row or any other
                    ' text throws to the inner Catch below.
                    IsComputeMoneyYear = Boolean.Parse(CStr(SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "Select ComputeByMoneyYear from dbo.PrjMoneyFinalPar").Tables(0).Rows(0)(0)))
                    ReportCommon.ReportSetMoneyYearOrFlow(cell, sheetIndex, BeginColIndex, BottomTitleRow, IsComputeMoneyYear)
                    ' ColCount is compared against the number of result rows. With ColCount 10, 25
                    ' rows give shang 2 and yushu 5, so 20 rows are inserted. With 20 rows, yushu
                    ' is 0 and 10 rows are inserted. A ColCount of 0 makes DivRem throw, and the
                    ' stack trace is shown.
                    If Datay.Rows.Count > ColCount Then
                        Dim yushu As Integer = 0
                        Dim shang As Integer = 0
                        Dim need As Integer = 0
                        Try


                            shang = Math.DivRem(Datay.Rows.Count, ColCount, yushu)
                            If yushu = 0 Then
                                need = Datay.Rows.Count - ColCount
                            Else
                                need = ColCount * shang
                            End If


                            .InsertRow(BottomTitleRow + 1, need, sheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    .ClearArea(1, BottomTitleRow, BeginColIndex, BeginRowIndex, sheetIndex, 1)
                    ' Each result row fills sheet row tbBegin. Column C reads the field named in
                    ' NameIndex(C) with its first and last characters stripped, so "[name]" reads
                    ' the field name.
                    For Each row As DataRow In Datay.Rows
                        For C As Integer = 1 To .GetCols(sheetIndex) - 1
                            ' A "[1]" marker in column 1 writes a serial number instead of a
                            ' field: the row's offset from BottomTitleRow plus one.
                            If NameIndex(1) & "" = "[1]" And C = 1 Then
                                .SetCellString(1, tbBegin, sheetIndex, CStr(tbBegin - BottomTitleRow + 1))
                                Continue For
                            End If
                            ' Entries of two characters or fewer name no field and leave the cell
                            ' untouched. DBNull values are skipped the same way.
                            If (NameIndex(C) & "").Length <= 2 Then Continue For
                            Dim ss As String = NameIndex(C).Substring(1, NameIndex(C).Length - 2)

                            If row(ss) Is DBNull.Value Then
                                Continue For
                            End If
                            ' Numeric values in a column with a positive MoneyIndex are rounded
                            ' through Format to that many decimals. With MoneyIndex 2 the pattern
                            ' is "#.00", so 12.3456 is written as 12.35. Zero values are not
                            ' written at all. Everything else is written as text.
                            If VB.IsNumeric(row(ss)) And MoneyIndex(C) > 0 Then
                                If row(ss) <> 0 Then
                                    Dim cc As New Decimal
                                    cc = CDec(row(ss))
                                    Dim dd As String = New String("0"c, MoneyIndex(C))
                                    cc = CDec(VB.Format(cc, "#." & dd))
                                    .SetCellDouble(C, tbBegin, sheetIndex, CDbl(cc))
                                End If

                            Else
                                Dim sValue As String = CStr(row(ss))
                                .SetCellString(C, tbBegin, sheetIndex, sValue)
                            End If
                        Next
                        tbBegin = tbBegin + 1
                        x = x + 1
                    Next
                End With
                Return True
            Catch ex As Exception
                MessageBox.Show("资金流量表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A failure while filling cells shows a message and returns False. A
                ' failure in the queries before that is shown by the outer Catch and also
                ' returns False.
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Runs on every exit, including the Return statements in both Catch blocks, so the
            ' lock taken at the start is always released.
            _module.UnLockConnection()
        End Try
    End Function
#End Region
End Class
