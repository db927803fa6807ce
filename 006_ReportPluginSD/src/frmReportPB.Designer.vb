Partial Public Class frmReportPB
    Inherits System.Windows.Forms.Form

    '窗体重写 dispose 以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '必需的 Windows 窗体设计器变量。
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents pbReport As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblStep = New System.Windows.Forms.Label
        Me.pbReport = New System.Windows.Forms.ProgressBar
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblStep
        '
        Me.lblStep.Location = New System.Drawing.Point(16, 16)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(320, 20)
        Me.lblStep.TabIndex = 0
        Me.lblStep.Text = "正在生成报表，请稍候……"
        '
        'pbReport
        '
        Me.pbReport.Location = New System.Drawing.Point(16, 40)
        Me.pbReport.Name = "pbReport"
        Me.pbReport.Size = New System.Drawing.Size(320, 20)
        Me.pbReport.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(261, 72)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "取消"
        '
        'frmReportPB
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(352, 108)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.pbReport)
        Me.Controls.Add(Me.lblStep)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportPB"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "生成报表"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
