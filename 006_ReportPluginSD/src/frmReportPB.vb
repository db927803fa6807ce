''' <summary>
''' The progress window a report shows while it fills its sheet. setPB sets the number of steps and
''' the step reached, PBAdd moves on and tells whether the user asked to stop (取消).
''' </summary>
Public Class frmReportPB

    Private blnStop As Boolean = False

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
    End Sub

    '设置进度条的总步数和当前步数
    Public Sub setPB(ByVal intMax As Integer, ByVal intValue As Integer)
        pbReport.Minimum = 0
        pbReport.Maximum = Math.Max(intMax, 0)
        pbReport.Value = Math.Min(Math.Max(intValue, 0), pbReport.Maximum)
        blnStop = False
        ShowStep()
    End Sub

    '进度前进 intStep 步；返回 True 表示用户要求停止生成
    Public Function PBAdd(ByVal intStep As Integer) As Boolean
        pbReport.Value = Math.Min(Math.Max(pbReport.Value + intStep, 0), pbReport.Maximum)
        ShowStep()
        ' Lets the window repaint and the 取消 button be pressed while the report runs.
        Application.DoEvents()
        Return blnStop
    End Function

    Private Sub ShowStep()
        lblStep.Text = String.Format("正在生成报表，请稍候…… {0}/{1}", pbReport.Value, pbReport.Maximum)
        lblStep.Refresh()
        pbReport.Refresh()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        blnStop = True
        btnCancel.Enabled = False
    End Sub

End Class
