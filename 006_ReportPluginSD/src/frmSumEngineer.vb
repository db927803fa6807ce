Partial Public Class frmSumEngineer

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
    End Sub

    Public blnPrintSon As Boolean
    Public Sub loadSet(ByVal isprint As Boolean)
        Me.ckbObtain.Checked = isprint
        Me.blnPrintSon = isprint
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Only OK copies the box; closing otherwise leaves blnPrintSon as loadSet set it.
        Me.blnPrintSon = Me.ckbObtain.Checked
        Me.Close()
    End Sub
End Class
