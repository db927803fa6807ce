Imports System.IO
Imports ZalbeRex.DataAccess.PrjReport.ReportClass

' The report page finds the plug-ins' reports by reflection in ReportsSd\ and
' ReportsSl\ beside the program, each report pointing at its .cll template there.
<Collection("WinForms")>
Public Class ReportPluginTests

    ' A reports folder as the program has it: the plug-in with the templates it ships.
    Private Shared Function ReportsFolder(ByVal plugin As String, ByVal part As String, ByVal folder As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "wcreports" & Guid.NewGuid().ToString("N"), folder)
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, plugin & ".dll"), Path.Combine(dir, plugin & ".dll"))
        Dim templates As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", part, "src", "Templates"))
        For Each f As String In Directory.GetFiles(templates, "*.cll")
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        Return dir
    End Function

    Private Shared Function ListReports(ByVal dir As String) As List(Of ReportBase)
        ' No project open: the host still builds every report (its constructor reads the report's
        ' order from the project and keeps 0 when it cannot).
        Return ReportUtility.GetReportList(dir, Nothing, True).Cast(Of ReportBase)().ToList()
    End Function

    <Fact>
    Public Sub GetReportListFindsEveryReportOfEachPluginWithItsTemplate()
        Dim sd As List(Of ReportBase) = ListReports(ReportsFolder("ReportPluginSD", "006_ReportPluginSD", "ReportsSd"))
        Dim sl As List(Of ReportBase) = ListReports(ReportsFolder("ReportPluginSL", "007_ReportPluginSL", "ReportsSl"))

        Assert.Equal(74, sd.Count)
        Assert.Contains("1.01、工程总概算表", sd.Select(Function(r) r.ToString()))
        Assert.Contains("5.20、扉页（插页）20", sd.Select(Function(r) r.ToString()))
        ' The host leaves out five water-conservancy reports by name; 1.1 工程概算总表 takes its name
        ' from the project's ration standard, so it is listed only once a project is open.
        Assert.Equal(22, sl.Count)
        Assert.Contains("1.2、总概算表", sl.Select(Function(r) r.ToString()))
        Assert.DoesNotContain("1.2_2、总概算表(格式2)", sl.Select(Function(r) r.ToString()))

        ' Sorted by name, and every template the reports open is in the folder.
        Assert.Equal(sd.Select(Function(r) r.ToString()).OrderBy(Function(n) n, StringComparer.CurrentCulture), sd.Select(Function(r) r.ToString()))
        For Each r As ReportBase In sd.Concat(sl)
            Assert.True(File.Exists(r.TempletFileFullName.Replace("\"c, Path.DirectorySeparatorChar)), r.TempletFileFullName)
        Next
    End Sub

    ' Shows form as a dialog and presses the named buttons on it, in turn; with none, closes it
    ' as the close box does.
    Private Shared Sub ShowAndPress(ByVal form As Form, ByVal ParamArray buttons() As String)
        VbLibraryTests.RunUi(Sub()
                                 form.ShowDialog()
                                 form.Dispose()
                             End Sub,
                             Sub(f)
                                 For Each name As String In buttons
                                     CType(f.Controls.Find(name, True).Single(), Button).PerformClick()
                                 Next
                                 If buttons.Length = 0 Then f.Close()
                             End Sub)
    End Sub

    ' The 分部概算 option (不打印末级项目编号): the form shows the saved choice and, confirmed or
    ' cancelled, gives it back.
    <Theory>
    <InlineData("btnOK")>
    <InlineData("Button1")>
    Public Sub FbGSOptionFormKeepsTheSavedChoice(ByVal button As String)
        Dim form As New ReportPluginSD.frmFbGS()
        form.loadSet(True)
        ShowAndPress(form, button)
        Assert.True(form.NotPrintSonCode)
    End Sub

    ' The report options that the reports save after the dialog closes, however it closes:
    ' cancelled, each gives back what it was loaded with, so nothing else is saved.
    <Fact>
    Public Sub OptionFormsGiveBackTheLoadedValuesOnCancel()
        Dim level As New ReportPluginSD.frmTableLevelSelect()
        level.loadSet(False, 3)
        ShowAndPress(level, "btnCancel")
        Assert.Equal(3, level.Level)
        Assert.False(level.blnPrintSon)

        Dim secondSd As New ReportPluginSD.frmReportSecond()
        secondSd.loadSet(2)
        ShowAndPress(secondSd, "btnCancel")
        Dim secondSl As New ReportPluginSL.frmReportSecond()
        secondSl.loadSet(2)
        ShowAndPress(secondSl, "btnCancel")
        Assert.Equal(2, secondSd.SecondMaterialType)
        Assert.Equal(2, secondSl.SecondMaterialType)

        Dim sumEngineer As New ReportPluginSD.frmSumEngineer()
        sumEngineer.loadSet(True)
        ShowAndPress(sumEngineer)
        Assert.True(sumEngineer.blnPrintSon)

        Dim allGys As New ReportPluginSL.frmAllGys()
        allGys.loadSet(4, 5, 3, 2, 6)
        ShowAndPress(allGys, "BtnCancel")
        Assert.Equal({4, 5, 3, 2, 6}, {allGys.LevelDL, allGys.LevelF, allGys.LevelJJ, allGys.LevelJD, allGys.LevelLS})
    End Sub

    ' The 单价分析表 options of both plug-ins: saving keeps 按报表格式输出 as it was loaded.
    <Fact>
    Public Sub ProjPriceOptionFormsSaveTheLoadedReportFormat()
        Dim sd As New ReportPluginSD.frmReportProjPrice() With {.blnReport = True}
        sd.loadSet()
        ShowAndPress(sd, "btnConfig")
        Dim sl As New ReportPluginSL.frmReportProjPrice() With {.blnReport = True}
        sl.loadSet()
        ShowAndPress(sl, "btnConfig")
        Assert.True(sd.blnReport)
        Assert.True(sl.blnReport)
    End Sub

    ' 人材机汇总 setup of the water-conservancy reports: the selected category, the first one too,
    ' is named above its list.
    <Fact>
    Public Sub SumGljSetupNamesTheSelectedCategory()
        Dim shown As String = Nothing
        VbLibraryTests.RunUi(Sub()
                                 Using form As New ReportPluginSL.frmSumGljSetup()
                                     Dim sort As C1.Win.C1FlexGrid.C1FlexGrid = CType(form.Controls.Find("c1Sort", True).Single(), C1.Win.C1FlexGrid.C1FlexGrid)
                                     sort.Rows.Count = 2
                                     sort.SetData(0, 0, "钢材")
                                     sort.SetData(1, 0, "水泥")
                                     sort.Row = 1
                                     sort.Row = 0
                                     shown = form.Controls.Find("lblGlj", True).Single().Text
                                 End Using
                             End Sub,
                             Sub(f)
                             End Sub)
        Assert.Equal("【钢材】人材机列表：", shown)
    End Sub

    ' The 次要材料预算价格汇总表 option of the water-conservancy reports: 单价>0 (2), once saved, is
    ' the choice the form shows and, confirmed, gives back.
    <Fact>
    Public Sub SecondMaterialOptionFormKeepsThePricedChoice()
        Dim kept As Integer = 0
        VbLibraryTests.RunUi(Sub()
                                 Using form As New ReportPluginSL.frmReportSecond()
                                     form.loadSet(2)
                                     form.ShowDialog()
                                     kept = form.SecondMaterialType
                                 End Using
                             End Sub,
                             Sub(f) CType(f.Controls.Find("BtnOK", True).Single(), Button).PerformClick())
        Assert.Equal(2, kept)
    End Sub

    ' The 单价分析表 header and footer: a cell whose braces stand the wrong way round is left as it
    ' is, and a placeholder after it is still filled.
    <Fact>
    Public Sub ProjPriceHeadFillPassesReversedBraces()
        Dim table As New DataTable()
        table.Columns.Add("deunit")
        table.Rows.Add("100m³")
        Using cell As New AxCELL50Lib.AxCell()
            cell.SetCellString(1, 1, 0, "注}见{")
            cell.SetCellString(2, 1, 0, "单位：{deunit}")
            ReportPluginSL.ReportProjPrice_1.ReportFillHeadBottonOther(Nothing, cell, 0, table.Rows(0), 1, 1, 1, 1)
            Assert.Equal("注}见{", cell.GetCellString(1, 1, 0))
            Assert.Equal("单位：100m³", cell.GetCellString(2, 1, 0))
        End Using
    End Sub

    ' 建筑工程单价分析表 detail lines: a template field the line lacks stays blank and the rest of
    ' the line is written.
    <Fact>
    Public Sub FundationPriceLineSkipsAFieldItLacks()
        Dim table As New DataTable()
        table.Columns.Add("name")
        table.Columns.Add("unit")
        table.Rows.Add("人工", "工时")
        Using cell As New AxCELL50Lib.AxCell()
            Dim report As New ReportPluginSD.ReportProjPrice_Fundation(Nothing)
            report.FillCellData(cell, 0, table.Rows(0), 1, 3, New String() {"", "{name}", "{price}", "{unit}"}, New Integer(3) {}, 0)
            Assert.Equal("人工", cell.GetCellString(1, 1, 0))
            Assert.Equal("", cell.GetCellString(2, 1, 0))
            Assert.Equal("工时", cell.GetCellString(3, 1, 0))
        End Using
    End Sub

    ' An insert page (扉页) as the report page makes it: the page's template opened in the Cell
    ' control and its sheet written, which keeps the template's page and no placeholder in it.
    <Fact>
    Public Sub InsertPageWritesItsSheetFromItsTemplate()
        Dim page As ReportBase = ListReports(ReportsFolder("ReportPluginSD", "006_ReportPluginSD", "ReportsSd")).Single(Function(r) r.ToString() = "5.01、扉页（插页）01")
        Using cell As New AxCELL50Lib.AxCell()
            Assert.Equal(1, cell.OpenFile(page.TempletFileFullName, ""))
            Assert.True(page.WriteWorkSheet(cell, 0, cell.GetTotalSheets() - 1))
            Assert.Equal("扉页（插页）", cell.GetCellString(1, 1, 0))
            For r As Integer = 1 To cell.GetRows(0) - 1
                For c As Integer = 1 To cell.GetCols(0) - 1
                    Assert.DoesNotContain("{", cell.GetCellString(c, r, 0))
                Next
            Next
        End Using
    End Sub

End Class
