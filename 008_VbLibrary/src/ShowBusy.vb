''' <summary>
''' A small borderless window that tells the user a long database job is running. The caller shows
''' it (Show, then Application.DoEvents so it paints) before the work and closes it afterwards.
''' </summary>
Public Class ShowBusy
    Inherits System.Windows.Forms.Form

    Private LabelBusy As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        LabelBusy = New System.Windows.Forms.Label()
        SuspendLayout()
        LabelBusy.Dock = DockStyle.Fill
        LabelBusy.TextAlign = ContentAlignment.MiddleCenter
        LabelBusy.Text = "正在处理数据,请稍候..."
        ClientSize = New Size(260, 70)
        Controls.Add(LabelBusy)
        FormBorderStyle = FormBorderStyle.FixedSingle
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
        Text = "请稍候"
        Name = "ShowBusy"
        ResumeLayout(False)
    End Sub

End Class
