Partial Public Class frmReportProjPrice
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nupDbl As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnPriceDiffSet As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ckbEndTotal As System.Windows.Forms.CheckBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnConfig = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnPriceDiffSet = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label
        Me.nupDbl = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.ckbEndTotal = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        CType(Me.nupDbl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(472, 186)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "取消(&C)"
        '
        'btnConfig
        '
        Me.btnConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfig.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfig.Location = New System.Drawing.Point(372, 186)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(88, 23)
        Me.btnConfig.TabIndex = 4
        Me.btnConfig.Text = "保存(&S)"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(32, 24)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(184, 24)
        Me.CheckBox1.TabIndex = 6
        Me.CheckBox1.Text = "重复打印多次使用的工程单价"
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(224, 80)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(136, 24)
        Me.CheckBox2.TabIndex = 6
        Me.CheckBox2.Text = "附带定额分析单位"
        Me.CheckBox2.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ckbEndTotal)
        Me.GroupBox1.Controls.Add(Me.btnPriceDiffSet)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.nupDbl)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(556, 164)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "单价报表格式设置"
        '
        'btnPriceDiffSet
        '
        Me.btnPriceDiffSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPriceDiffSet.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPriceDiffSet.Location = New System.Drawing.Point(428, 124)
        Me.btnPriceDiffSet.Name = "btnPriceDiffSet"
        Me.btnPriceDiffSet.Size = New System.Drawing.Size(116, 23)
        Me.btnPriceDiffSet.TabIndex = 10
        Me.btnPriceDiffSet.Text = "价差打印详细设置"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 124)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 23)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "每页打印的单价数(浙江格式)"
        '
        'nupDbl
        '
        Me.nupDbl.Location = New System.Drawing.Point(224, 120)
        Me.nupDbl.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupDbl.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupDbl.Name = "nupDbl"
        Me.nupDbl.TabIndex = 7
        Me.nupDbl.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(224, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(324, 48)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "选中该项则单价按清单中的顺序进行逐个打印,如果单价多次使用即多次打印.如果不选中,则单价按工程单价编制列表顺序打印输出"
        '
        'ckbEndTotal
        '
        Me.ckbEndTotal.Location = New System.Drawing.Point(32, 80)
        Me.ckbEndTotal.Name = "ckbEndTotal"
        Me.ckbEndTotal.Size = New System.Drawing.Size(184, 24)
        Me.ckbEndTotal.TabIndex = 11
        Me.ckbEndTotal.Text = "合计放在每个单价表页最后"
        '
        'frmReportProjPrice
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(594, 220)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportProjPrice"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "报表设置"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.nupDbl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
