<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportSubentrySum
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents chkLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents ButtonDown As System.Windows.Forms.Button
    Friend WithEvents ButtonUp As System.Windows.Forms.Button
    Friend WithEvents ckbRepeat As System.Windows.Forms.CheckBox
    Friend WithEvents CkbShowUsed As System.Windows.Forms.CheckBox
    'Windows 窗体设计器要求该过程
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkLst = New System.Windows.Forms.CheckedListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnConfig = New System.Windows.Forms.Button
        Me.ButtonDown = New System.Windows.Forms.Button
        Me.ButtonUp = New System.Windows.Forms.Button
        Me.ckbRepeat = New System.Windows.Forms.CheckBox
        Me.CkbShowUsed = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'chkLst
        '
        Me.chkLst.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLst.Location = New System.Drawing.Point(8, 28)
        Me.chkLst.Name = "chkLst"
        Me.chkLst.Size = New System.Drawing.Size(320, 244)
        Me.chkLst.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(256, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "请选择需要在汇总表中显示的费用项目："
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(336, 296)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "取消(&C)"
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(336, 260)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 3
        Me.btnConfig.Text = "保存(&S)"
        '
        'ButtonDown
        '
        Me.ButtonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDown.Location = New System.Drawing.Point(340, 72)
        Me.ButtonDown.Name = "ButtonDown"
        Me.ButtonDown.Size = New System.Drawing.Size(88, 23)
        Me.ButtonDown.TabIndex = 5
        Me.ButtonDown.Text = "下移(&D)"
        '
        'ButtonUp
        '
        Me.ButtonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonUp.Location = New System.Drawing.Point(340, 36)
        Me.ButtonUp.Name = "ButtonUp"
        Me.ButtonUp.Size = New System.Drawing.Size(88, 23)
        Me.ButtonUp.TabIndex = 4
        Me.ButtonUp.Text = "上移(&U)"
        '
        'ckbRepeat
        '
        Me.ckbRepeat.Location = New System.Drawing.Point(20, 288)
        Me.ckbRepeat.Name = "ckbRepeat"
        Me.ckbRepeat.Size = New System.Drawing.Size(124, 24)
        Me.ckbRepeat.TabIndex = 6
        Me.ckbRepeat.Text = "按概算清单打印"
        '
        'CkbShowUsed
        '
        Me.CkbShowUsed.Location = New System.Drawing.Point(148, 288)
        Me.CkbShowUsed.Name = "CkbShowUsed"
        Me.CkbShowUsed.Size = New System.Drawing.Size(128, 24)
        Me.CkbShowUsed.TabIndex = 7
        Me.CkbShowUsed.Text = "仅打印被引用单价"
        '
        'frmReportSubentrySum
        '
        Me.AcceptButton = Me.btnConfig
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(434, 328)
        Me.Controls.Add(Me.CkbShowUsed)
        Me.Controls.Add(Me.ckbRepeat)
        Me.Controls.Add(Me.ButtonDown)
        Me.Controls.Add(Me.ButtonUp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkLst)
        Me.Controls.Add(Me.btnConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportSubentrySum"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "费用设置"
        Me.ResumeLayout(False)

    End Sub

End Class
