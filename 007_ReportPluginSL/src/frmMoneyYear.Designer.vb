Partial Public Class frmMoneyYear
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
    Friend WithEvents nupdepend As System.Windows.Forms.NumericUpDown
    Friend WithEvents nupPeople As System.Windows.Forms.NumericUpDown
    Friend WithEvents nupFoundation As System.Windows.Forms.NumericUpDown
    Friend WithEvents nupFix As System.Windows.Forms.NumericUpDown
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.nupdepend = New System.Windows.Forms.NumericUpDown
        Me.nupPeople = New System.Windows.Forms.NumericUpDown
        Me.nupFoundation = New System.Windows.Forms.NumericUpDown
        Me.nupFix = New System.Windows.Forms.NumericUpDown
        Me.label5 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        CType(Me.nupdepend, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupPeople, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupFoundation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupFix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'nupdepend
        '
        Me.nupdepend.Location = New System.Drawing.Point(200, 112)
        Me.nupdepend.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nupdepend.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupdepend.Name = "nupdepend"
        Me.nupdepend.Size = New System.Drawing.Size(40, 21)
        Me.nupdepend.TabIndex = 23
        Me.nupdepend.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'nupPeople
        '
        Me.nupPeople.Location = New System.Drawing.Point(200, 48)
        Me.nupPeople.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nupPeople.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupPeople.Name = "nupPeople"
        Me.nupPeople.Size = New System.Drawing.Size(40, 21)
        Me.nupPeople.TabIndex = 22
        Me.nupPeople.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'nupFoundation
        '
        Me.nupFoundation.Location = New System.Drawing.Point(200, 16)
        Me.nupFoundation.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nupFoundation.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupFoundation.Name = "nupFoundation"
        Me.nupFoundation.Size = New System.Drawing.Size(40, 21)
        Me.nupFoundation.TabIndex = 21
        Me.nupFoundation.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'nupFix
        '
        Me.nupFix.Location = New System.Drawing.Point(200, 80)
        Me.nupFix.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nupFix.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupFix.Name = "nupFix"
        Me.nupFix.Size = New System.Drawing.Size(40, 21)
        Me.nupFix.TabIndex = 22
        Me.nupFix.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(32, 80)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(144, 26)
        Me.label5.TabIndex = 19
        Me.label5.Text = "设备及安装工程级别"
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(32, 112)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(136, 26)
        Me.label4.TabIndex = 20
        Me.label4.Text = "独立费用级别"
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(32, 48)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(144, 26)
        Me.label3.TabIndex = 19
        Me.label3.Text = "建设征地和移民安置级别"
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(32, 16)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(104, 26)
        Me.label2.TabIndex = 18
        Me.label2.Text = "工程部分级别"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(272, 112)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 24
        Me.btnCancel.Text = "取消"
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(272, 48)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 24
        Me.btnOK.Text = "确定"
        '
        'frmMoneyYear
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(354, 172)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.nupdepend)
        Me.Controls.Add(Me.nupPeople)
        Me.Controls.Add(Me.nupFoundation)
        Me.Controls.Add(Me.nupFix)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMoneyYear"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "分年度投资/资金流量表参数设置"
        CType(Me.nupdepend, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupPeople, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupFoundation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupFix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
