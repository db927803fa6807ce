<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAllGys
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents nupFoundation As System.Windows.Forms.NumericUpDown
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents nupLS As System.Windows.Forms.NumericUpDown
    Friend WithEvents nupJJ As System.Windows.Forms.NumericUpDown
    Friend WithEvents nupJD As System.Windows.Forms.NumericUpDown
    Friend WithEvents NupDL As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.nupLS = New System.Windows.Forms.NumericUpDown
        Me.nupJJ = New System.Windows.Forms.NumericUpDown
        Me.nupFoundation = New System.Windows.Forms.NumericUpDown
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label5 = New System.Windows.Forms.Label
        Me.nupJD = New System.Windows.Forms.NumericUpDown
        Me.label2 = New System.Windows.Forms.Label
        Me.NupDL = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        CType(Me.nupLS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupJJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupFoundation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupJD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NupDL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'nupLS
        '
        Me.nupLS.Location = New System.Drawing.Point(120, 120)
        Me.nupLS.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nupLS.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupLS.Name = "nupLS"
        Me.nupLS.Size = New System.Drawing.Size(56, 21)
        Me.nupLS.TabIndex = 31
        Me.nupLS.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'nupJJ
        '
        Me.nupJJ.Location = New System.Drawing.Point(120, 96)
        Me.nupJJ.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nupJJ.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupJJ.Name = "nupJJ"
        Me.nupJJ.Size = New System.Drawing.Size(56, 21)
        Me.nupJJ.TabIndex = 30
        Me.nupJJ.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'nupFoundation
        '
        Me.nupFoundation.Location = New System.Drawing.Point(120, 48)
        Me.nupFoundation.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nupFoundation.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupFoundation.Name = "nupFoundation"
        Me.nupFoundation.Size = New System.Drawing.Size(56, 21)
        Me.nupFoundation.TabIndex = 29
        Me.nupFoundation.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(24, 124)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(80, 16)
        Me.label4.TabIndex = 28
        Me.label4.Text = "临时工程级别"
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(24, 99)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(80, 16)
        Me.label3.TabIndex = 27
        Me.label3.Text = "金结设备级别"
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(24, 51)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(80, 16)
        Me.label5.TabIndex = 26
        Me.label5.Text = "建筑工程级别"
        '
        'nupJD
        '
        Me.nupJD.Location = New System.Drawing.Point(120, 72)
        Me.nupJD.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nupJD.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupJD.Name = "nupJD"
        Me.nupJD.Size = New System.Drawing.Size(56, 21)
        Me.nupJD.TabIndex = 25
        Me.nupJD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(24, 75)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(80, 17)
        Me.label2.TabIndex = 24
        Me.label2.Text = "机电设备级别"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NupDL
        '
        Me.NupDL.Location = New System.Drawing.Point(288, 46)
        Me.NupDL.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NupDL.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NupDL.Name = "NupDL"
        Me.NupDL.Size = New System.Drawing.Size(64, 21)
        Me.NupDL.TabIndex = 33
        Me.NupDL.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(192, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "独立费用级别"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(280, 88)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 23)
        Me.btnOK.TabIndex = 34
        Me.btnOK.Text = "确定"
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(280, 120)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(72, 23)
        Me.BtnCancel.TabIndex = 35
        Me.BtnCancel.Text = "取消"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 23)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "输出项目级别选择："
        '
        'frmAllGys
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(370, 168)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.NupDL)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nupLS)
        Me.Controls.Add(Me.nupJJ)
        Me.Controls.Add(Me.nupFoundation)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.nupJD)
        Me.Controls.Add(Me.label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAllGys"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "总概算级别设置"
        CType(Me.nupLS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupJJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupFoundation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupJD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NupDL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
