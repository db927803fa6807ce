Imports System.IO
Imports Microsoft.Win32

' The updater backs up an installed copy under Version<old>\, writes the files it carries and
' records the new version in the registry.
<Collection("WinForms")>
Public Class UpdaterTests

    ' The registry key the updater reads its installed version and folder from (its own constant).
    Private Shared ReadOnly SubKey As String = CStr(GetType(WaterCost.Update.FormMain).GetField("SubKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))

    ' Runs the updater's form over an install of the given version in dir: 升级 pressed once it
    ' shows, every message answered with OK. Gives the number of messages answered and the
    ' version the registry then holds; the registry's own values are put back.
    Private Shared Function Upgrade(ByVal version As String, ByVal dir As String) As Tuple(Of Integer, Object)
        Dim oldVersion As Object = Registry.LocalMachine.CreateSubKey(SubKey).GetValue("Version")
        Dim oldDir As Object = Registry.LocalMachine.CreateSubKey(SubKey).GetValue("SetupDir")
        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(SubKey)
                key.SetValue("Version", version)
                key.SetValue("SetupDir", dir)
            End Using

            Dim answered As Integer = 0
            VbLibraryTests.RunUi(Sub()
                                     Dim f As New WaterCost.Update.FormMain()
                                     AddHandler f.Shown, Sub()
                                                             CType(f.Controls("ButtonBegin"), Button).PerformClick()
                                                             f.Close()
                                                         End Sub
                                     Application.Run(f)
                                 End Sub,
                                 Sub(open)
                                     answered += 1
                                     open.DialogResult = DialogResult.OK
                                 End Sub)
            Return Tuple.Create(answered, Registry.LocalMachine.OpenSubKey(SubKey).GetValue("Version"))
        Finally
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(SubKey)
                If oldVersion Is Nothing Then key.DeleteValue("Version", False) Else key.SetValue("Version", oldVersion)
                If oldDir Is Nothing Then key.DeleteValue("SetupDir", False) Else key.SetValue("SetupDir", oldDir)
            End Using
        End Try
    End Function

    <Fact>
    Public Sub UpgradeBacksUpOldFilesAndRecordsTheNewVersion()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "wcupdate" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "ReportsSl"))
        File.WriteAllText(Path.Combine(dir, "WaterCost.Gys.exe"), "old exe")
        File.WriteAllText(Path.Combine(dir, "VersionControl.dll"), "old dll")
        File.WriteAllText(Path.Combine(dir, "ReportsSl", "ReportPluginSL.dll"), "old plugin")
        Try
            Dim result As Tuple(Of Integer, Object) = Upgrade("2016.03", dir)

            ' Without a key the updater asks whether to go on (answered OK), then reports success.
            Assert.Equal(2, result.Item1)
            Assert.Equal("old dll", File.ReadAllText(Path.Combine(dir, "Version2016.03", "VersionControl.dll")))
            Assert.Equal("old exe", File.ReadAllText(Path.Combine(dir, "Version2016.03", "WaterCost.Gys.exe")))
            Assert.Equal("old plugin", File.ReadAllText(Path.Combine(dir, "Version2016.03", "ReportsSl", "ReportPluginSL.dll")))
            Dim written As Byte() = File.ReadAllBytes(Path.Combine(dir, "VersionControl.dll"))
            Assert.Equal(AscW("M"c), CInt(written(0)))
            Assert.Equal("2016.06", result.Item2)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ' An install of 2008.05 has the 主要工程量汇总表 report as a .cll/.cllb pair: the upgrade backs
    ' up both, as it does every other pair of that version's list.
    <Fact>
    Public Sub UpgradeFrom200805BacksUpBothFilesOfTheQuantitySummaryReport()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "wcupdate" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "ReportsSl"))
        File.WriteAllText(Path.Combine(dir, "WaterCost.Gys.exe"), "old exe")
        File.WriteAllText(Path.Combine(dir, "ReportsSl", "概算附表_主要工程量汇总表.cll"), "old cll")
        File.WriteAllText(Path.Combine(dir, "ReportsSl", "概算附表_主要工程量汇总表.cllb"), "old cllb")
        Try
            Assert.Equal("2016.06", Upgrade("2008.05", dir).Item2)
            Dim backup As String = Path.Combine(dir, "Version2008.05", "ReportsSl")
            Assert.Equal("old cll", File.ReadAllText(Path.Combine(backup, "概算附表_主要工程量汇总表.cll")))
            Assert.Equal("old cllb", File.ReadAllText(Path.Combine(backup, "概算附表_主要工程量汇总表.cllb")))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ' A report that cannot be written (a folder stands in its place), in the last report step or an
    ' earlier one, fails the upgrade: the error is shown, the program files are moved back and the
    ' old version stays recorded.
    <Fact>
    Public Sub UpgradeWhoseReportCannotBeWrittenRestoresTheProgramAndKeepsTheOldVersion()
        For Each report As String In {"ReportPluginSL.dll", "概算附表_施工机械台(组)班(时)费计算表(格式1).cll"}
            Dim dir As String = Path.Combine(Path.GetTempPath(), "wcupdate" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Path.Combine(dir, "ReportsSl", report))
            File.WriteAllText(Path.Combine(dir, "WaterCost.Gys.exe"), "old exe")
            Try
                Dim result As Tuple(Of Integer, Object) = Upgrade("2016.03", dir)
                Assert.Equal("2016.03", result.Item2)
                Assert.Equal(2, result.Item1)
                Assert.Equal("old exe", File.ReadAllText(Path.Combine(dir, "WaterCost.Gys.exe")))
            Finally
                Directory.Delete(dir, True)
            End Try
        Next
    End Sub

End Class
