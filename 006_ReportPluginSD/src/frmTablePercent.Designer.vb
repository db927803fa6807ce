Partial Public Class frmTablePercent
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
    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private components As System.ComponentModel.IContainer
    Friend WithEvents RbtnM As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnP As System.Windows.Forms.RadioButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.RbtnM = New System.Windows.Forms.RadioButton
        Me.RbtnP = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(208, 24)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "确定"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(208, 64)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "取消"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 23)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "输出选择："
        '
        'RbtnM
        '
        Me.RbtnM.Checked = True
        Me.RbtnM.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnM.Location = New System.Drawing.Point(16, 56)
        Me.RbtnM.Name = "RbtnM"
        Me.RbtnM.Size = New System.Drawing.Size(64, 24)
        Me.RbtnM.TabIndex = 3
        Me.RbtnM.TabStop = True
        Me.RbtnM.Text = "金额"
        '
        'RbtnP
        '
        Me.RbtnP.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnP.Location = New System.Drawing.Point(88, 56)
        Me.RbtnP.Name = "RbtnP"
        Me.RbtnP.Size = New System.Drawing.Size(64, 24)
        Me.RbtnP.TabIndex = 4
        Me.RbtnP.Text = "百分比"
        '
        'frmTablePercent
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(314, 112)
        Me.Controls.Add(Me.RbtnP)
        Me.Controls.Add(Me.RbtnM)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTablePercent"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "选择项目级别"
        Me.ResumeLayout(False)

    End Sub

End Class
