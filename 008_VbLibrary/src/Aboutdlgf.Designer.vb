Partial Public Class AboutDlgF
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

#Region " Windows 窗体设计器生成的代码 "
    Friend WithEvents LabelWarning As System.Windows.Forms.Label
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelLine As System.Windows.Forms.Label
    Friend WithEvents LabelRight As System.Windows.Forms.Label
    Friend WithEvents Labeltype As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LabelUserId As System.Windows.Forms.Label

    '必需的设计器变量。
    Private components As System.ComponentModel.IContainer
    '请勿使用设计器修改此过程。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LabelWarning = New System.Windows.Forms.Label
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.LabelName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelLine = New System.Windows.Forms.Label
        Me.LabelRight = New System.Windows.Forms.Label
        Me.Labeltype = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.LabelUserId = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LabelWarning
        '
        Me.LabelWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelWarning.Location = New System.Drawing.Point(16, 118)
        Me.LabelWarning.Name = "LabelWarning"
        Me.LabelWarning.Size = New System.Drawing.Size(342, 45)
        Me.LabelWarning.TabIndex = 0
        Me.LabelWarning.Text = "警告：本计算机程序受版权法保护。如未经授权而擅自复制或传播本程序（或其中任何部分），将受到严厉的民事和刑事制裁，并将在法律许可的最大限度内受到起诉。"
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(358, 128)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定"
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(30, 26)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(67, 18)
        Me.LabelName.TabIndex = 2
        Me.LabelName.Text = "版本："
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(30, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 18)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "版权所有："
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Location = New System.Drawing.Point(19, 172)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(409, 2)
        Me.LabelLine.TabIndex = 6
        '
        'LabelRight
        '
        Me.LabelRight.Location = New System.Drawing.Point(96, 56)
        Me.LabelRight.Name = "LabelRight"
        Me.LabelRight.Size = New System.Drawing.Size(312, 18)
        Me.LabelRight.TabIndex = 11
        Me.LabelRight.Text = "示例工程咨询公司"
        '
        'Labeltype
        '
        Me.Labeltype.Location = New System.Drawing.Point(95, 26)
        Me.Labeltype.Name = "Labeltype"
        Me.Labeltype.Size = New System.Drawing.Size(362, 18)
        Me.Labeltype.TabIndex = 12
        Me.Labeltype.Text = "示例工程咨询公司水利水电工程造价管理系统"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(28, 86)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 15)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "用户ID："
        '
        'LabelUserId
        '
        Me.LabelUserId.Location = New System.Drawing.Point(98, 84)
        Me.LabelUserId.Name = "LabelUserId"
        Me.LabelUserId.Size = New System.Drawing.Size(299, 17)
        Me.LabelUserId.TabIndex = 10
        '
        'AboutDlgF
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(461, 193)
        Me.Controls.Add(Me.Labeltype)
        Me.Controls.Add(Me.LabelRight)
        Me.Controls.Add(Me.LabelLine)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.LabelWarning)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.LabelUserId)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AbouutDlgF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "关于 示例工程咨询公司水利水电工程造价管理系统"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
