Partial Public Class frmTableLevelSelect

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
    End Sub

    Public blnPrintSon As Boolean = True
    Public Level As Integer = 0
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Index 0 means all items; 1 to 6 pick one level.
        Level = CmbLevel.SelectedIndex
        Me.Close()
    End Sub

    Public Sub loadSet(ByVal o As Boolean, ByVal _Level As Integer)
        ' Throws if _Level is outside 0 to 6. Cancel gives back the values loaded here.
        CmbLevel.SelectedIndex = _Level
        blnPrintSon = o
        Level = _Level
    End Sub
End Class
