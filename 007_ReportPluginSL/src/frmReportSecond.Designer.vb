Partial Public Class frmReportSecond
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents GBoxShowTitle As System.Windows.Forms.GroupBox
    Friend WithEvents RbtnUsed As System.Windows.Forms.RadioButton
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents RbtnhavePrice As System.Windows.Forms.RadioButton

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GBoxShowTitle = New System.Windows.Forms.GroupBox
        Me.RbtnhavePrice = New System.Windows.Forms.RadioButton
        Me.RbtnUsed = New System.Windows.Forms.RadioButton
        Me.BtnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GBoxShowTitle.SuspendLayout()
        Me.SuspendLayout()
        '
        'GBoxShowTitle
        '
        Me.GBoxShowTitle.Controls.Add(Me.RbtnhavePrice)
        Me.GBoxShowTitle.Controls.Add(Me.RbtnUsed)
        Me.GBoxShowTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GBoxShowTitle.Location = New System.Drawing.Point(16, 16)
        Me.GBoxShowTitle.Name = "GBoxShowTitle"
        Me.GBoxShowTitle.Size = New System.Drawing.Size(240, 144)
        Me.GBoxShowTitle.TabIndex = 1
        Me.GBoxShowTitle.TabStop = False
        Me.GBoxShowTitle.Text = "选择次要材料打印范围"
        '
        'RbtnhavePrice
        '
        Me.RbtnhavePrice.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnhavePrice.Location = New System.Drawing.Point(32, 88)
        Me.RbtnhavePrice.Name = "RbtnhavePrice"
        Me.RbtnhavePrice.TabIndex = 1
        Me.RbtnhavePrice.Text = "打印单价>0"
        '
        'RbtnUsed
        '
        Me.RbtnUsed.Checked = True
        Me.RbtnUsed.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnUsed.Location = New System.Drawing.Point(32, 40)
        Me.RbtnUsed.Name = "RbtnUsed"
        Me.RbtnUsed.TabIndex = 0
        Me.RbtnUsed.TabStop = True
        Me.RbtnUsed.Text = "打印已使用"
        '
        'BtnOK
        '
        Me.BtnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnOK.Location = New System.Drawing.Point(272, 88)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.TabIndex = 2
        Me.BtnOK.Text = "确定"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(272, 128)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "取消"
        '
        'frmReportSecond
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(362, 176)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.GBoxShowTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportSecond"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "次要材料报表选项"
        Me.GBoxShowTitle.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
