Imports System.IO
Imports System.Threading
Imports Microsoft.Win32

' X04: the updater backs up an installed copy under Version<old>\, writes the files it carries and
' records the new version in the registry.
<Collection("WinForms")>
Public Class UpdaterTests

    Private Const SubKey As String = "SOFTWARE\WaterGSTalreliaDJ"

    ' Runs the updater's form on its own UI thread, answers every message box with OK and
    ' presses the named button once the form is shown. Returns the message texts seen.
    Friend Shared Function RunForm(ByVal make As Func(Of Form), ByVal buttonName As String) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Thread(Sub()
                                Dim f As Form = make()
                                Dim answer As New Windows.Forms.Timer With {.Interval = 100}
                                AddHandler answer.Tick, Sub()
                                                            For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                                If open IsNot f AndAlso open.Modal Then
                                                                    seen.Add(String.Join(" ", open.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                                                    open.DialogResult = DialogResult.OK
                                                                End If
                                                            Next
                                                        End Sub
                                answer.Start()
                                AddHandler f.Shown, Sub()
                                                        CType(f.Controls(buttonName), Button).PerformClick()
                                                        f.Close()
                                                    End Sub
                                Application.Run(f)
                                answer.Dispose()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(60000), "the updater did not finish")
        Return seen
    End Function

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

            Dim seen As List(Of String) = RunForm(Function() New WaterCost.Update.FormMain(), "ButtonBegin")

            ' Without a key the updater asks whether to go on (answered OK), then reports success.
            Assert.Equal(2, seen.Count)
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
