Partial Public Class frmTableselect
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    '窗体重写 dispose 以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '必需的 Windows 窗体设计器变量
    Private components As System.ComponentModel.IContainer

    '注意: 下列过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    Friend WithEvents RbtnFoundation As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnFix As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnOther As System.Windows.Forms.RadioButton
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents ckbAll As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.RbtnFoundation = New System.Windows.Forms.RadioButton
        Me.RbtnFix = New System.Windows.Forms.RadioButton
        Me.RbtnOther = New System.Windows.Forms.RadioButton
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.ckbAll = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'RbtnFoundation
        '
        Me.RbtnFoundation.Checked = True
        Me.RbtnFoundation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnFoundation.Location = New System.Drawing.Point(40, 24)
        Me.RbtnFoundation.Name = "RbtnFoundation"
        Me.RbtnFoundation.TabIndex = 0
        Me.RbtnFoundation.TabStop = True
        Me.RbtnFoundation.Text = "建筑工程"
        '
        'RbtnFix
        '
        Me.RbtnFix.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnFix.Location = New System.Drawing.Point(40, 60)
        Me.RbtnFix.Name = "RbtnFix"
        Me.RbtnFix.TabIndex = 1
        Me.RbtnFix.Text = "安装工程"
        '
        'RbtnOther
        '
        Me.RbtnOther.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RbtnOther.Location = New System.Drawing.Point(40, 96)
        Me.RbtnOther.Name = "RbtnOther"
        Me.RbtnOther.Size = New System.Drawing.Size(152, 24)
        Me.RbtnOther.TabIndex = 2
        Me.RbtnOther.Text = "环境保护和水土保持"
        '
        'BtnOK
        '
        Me.BtnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnOK.Location = New System.Drawing.Point(264, 96)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(96, 23)
        Me.BtnOK.TabIndex = 3
        Me.BtnOK.Text = "确定(&O)"
        '
        'BtnCancel
        '
        Me.BtnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnCancel.Location = New System.Drawing.Point(264, 128)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(96, 23)
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "取消(&C)"
        '
        'ckbAll
        '
        Me.ckbAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ckbAll.Location = New System.Drawing.Point(40, 128)
        Me.ckbAll.Name = "ckbAll"
        Me.ckbAll.Size = New System.Drawing.Size(96, 24)
        Me.ckbAll.TabIndex = 5
        Me.ckbAll.Text = "全部打印"
        '
        'frmTableselect
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(386, 180)
        Me.Controls.Add(Me.ckbAll)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.RbtnOther)
        Me.Controls.Add(Me.RbtnFix)
        Me.Controls.Add(Me.RbtnFoundation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTableselect"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "选择报表数据范围"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
