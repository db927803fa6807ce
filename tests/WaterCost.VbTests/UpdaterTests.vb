Imports System.IO
Imports Microsoft.Win32

' The updater backs up an installed copy under Version<old>\, writes the files it carries and
' records the new version in the registry.
<Collection("WinForms")>
Public Class UpdaterTests

    ' The registry key the updater reads its installed version and folder from (its own constant).
    Private Shared ReadOnly SubKey As String = CStr(GetType(WaterCost.Update.FormMain).GetField("SubKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))

    <Fact>
    Public Sub UpgradeBacksUpOldFilesAndRecordsTheNewVersion()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "wcupdate" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "ReportsSl"))
        File.WriteAllText(Path.Combine(dir, "WaterCost.Gys.exe"), "old exe")
        File.WriteAllText(Path.Combine(dir, "VersionControl.dll"), "old dll")
        File.WriteAllText(Path.Combine(dir, "ReportsSl", "ReportPluginSL.dll"), "old plugin")
        Dim oldVersion As Object = Registry.LocalMachine.CreateSubKey(SubKey).GetValue("Version")
        Dim oldDir As Object = Registry.LocalMachine.CreateSubKey(SubKey).GetValue("SetupDir")
        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(SubKey)
                key.SetValue("Version", "2016.03")
                key.SetValue("SetupDir", dir)
            End Using

            ' The updater's form on a UI thread of its own: 升级 pressed once it shows, every message
            ' answered with OK.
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

            ' Without a key the updater asks whether to go on (answered OK), then reports success.
            Assert.Equal(2, answered)
            Assert.Equal("old dll", File.ReadAllText(Path.Combine(dir, "Version2016.03", "VersionControl.dll")))
            Assert.Equal("old exe", File.ReadAllText(Path.Combine(dir, "Version2016.03", "WaterCost.Gys.exe")))
            Assert.Equal("old plugin", File.ReadAllText(Path.Combine(dir, "Version2016.03", "ReportsSl", "ReportPluginSL.dll")))
            Dim written As Byte() = File.ReadAllBytes(Path.Combine(dir, "VersionControl.dll"))
            Assert.Equal(AscW("M"c), CInt(written(0)))
            Assert.Equal("2016.06", Registry.LocalMachine.OpenSubKey(SubKey).GetValue("Version"))
        Finally
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(SubKey)
                If oldVersion Is Nothing Then key.DeleteValue("Version", False) Else key.SetValue("Version", oldVersion)
                If oldDir Is Nothing Then key.DeleteValue("SetupDir", False) Else key.SetValue("SetupDir", oldDir)
            End Using
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
