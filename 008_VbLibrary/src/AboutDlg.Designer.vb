<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDlg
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

    Friend WithEvents LabelWarning As System.Windows.Forms.Label
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelLine As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LabelUserId As System.Windows.Forms.Label
    Friend WithEvents LabelRight As System.Windows.Forms.Label
    Friend WithEvents Labeltype As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblItemVerInfo As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelWarning = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelLine = New System.Windows.Forms.Label()
        Me.LabelRight = New System.Windows.Forms.Label()
        Me.Labeltype = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LabelUserId = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblItemVerInfo = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'LabelWarning
        '
        Me.LabelWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelWarning.Location = New System.Drawing.Point(16, 148)
        Me.LabelWarning.Name = "LabelWarning"
        Me.LabelWarning.Size = New System.Drawing.Size(405, 45)
        Me.LabelWarning.TabIndex = 0
        Me.LabelWarning.Text = "警告：本计算机程序受版权法保护。如未经授权而擅自复制或传播本程序（或其中任何部分），将受到" & _
            "严厉的民事和刑事制裁，并将在法律许可的最大限度内受到起诉。"
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(437, 159)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定"
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(28, 26)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(67, 18)
        Me.LabelName.TabIndex = 2
        Me.LabelName.Text = "程序版本："
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(28, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 18)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "版权所有："
        '
        'LabelLine
        '
        Me.LabelLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelLine.Location = New System.Drawing.Point(19, 201)
        Me.LabelLine.Name = "LabelLine"
        Me.LabelLine.Size = New System.Drawing.Size(490, 3)
        Me.LabelLine.TabIndex = 6
        '
        'LabelRight
        '
        Me.LabelRight.Location = New System.Drawing.Point(98, 72)
        Me.LabelRight.Name = "LabelRight"
        Me.LabelRight.Size = New System.Drawing.Size(312, 18)
        Me.LabelRight.TabIndex = 11
        Me.LabelRight.Text = "symeren"
        '
        'Labeltype
        '
        Me.Labeltype.Location = New System.Drawing.Point(98, 26)
        Me.Labeltype.Name = "Labeltype"
        Me.Labeltype.Size = New System.Drawing.Size(419, 18)
        Me.Labeltype.TabIndex = 12
        Me.Labeltype.Text = "symeren水利水电工程造价管理系统"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(28, 95)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 15)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "用 户 ID："
        '
        'LabelUserId
        '
        Me.LabelUserId.Location = New System.Drawing.Point(98, 93)
        Me.LabelUserId.Name = "LabelUserId"
        Me.LabelUserId.Size = New System.Drawing.Size(299, 17)
        Me.LabelUserId.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(28, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 18)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "项目版本："
        '
        'lblItemVerInfo
        '
        Me.lblItemVerInfo.Location = New System.Drawing.Point(98, 50)
        Me.lblItemVerInfo.Name = "lblItemVerInfo"
        Me.lblItemVerInfo.Size = New System.Drawing.Size(299, 17)
        Me.lblItemVerInfo.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(28, 121)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 15)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "技术支持："
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(98, 116)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(305, 23)
        Me.LinkLabel1.TabIndex = 17
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.talrelia.com"
        '
        'AboutDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(529, 223)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblItemVerInfo)
        Me.Controls.Add(Me.Label2)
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
        Me.Name = "AboutDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "关于 symeren水利水电工程造价管理系统"
        Me.ResumeLayout(False)

    End Sub
End Class
