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

    ' The 分部概算 option (不打印末级项目编号): the form shows the saved choice and, confirmed,
    ' gives it back.
    <Fact>
    Public Sub FbGSOptionFormKeepsTheSavedChoice()
        Dim kept As Boolean = False
        VbLibraryTests.RunUi(Sub()
                                 Using form As New ReportPluginSD.frmFbGS()
                                     form.loadSet(True)
                                     form.ShowDialog()
                                     kept = form.NotPrintSonCode
                                 End Using
                             End Sub,
                             Sub(f) CType(f.Controls.Find("btnOK", True).Single(), Button).PerformClick())
        Assert.True(kept)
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
