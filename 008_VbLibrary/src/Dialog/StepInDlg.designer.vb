Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StepInDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ProgressBarIn As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelDescription As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressBarIn = New System.Windows.Forms.ProgressBar()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ProgressBarIn
        '
        Me.ProgressBarIn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressBarIn.Location = New System.Drawing.Point(5, 25)
        Me.ProgressBarIn.Maximum = 1090
        Me.ProgressBarIn.Name = "ProgressBarIn"
        Me.ProgressBarIn.Size = New System.Drawing.Size(426, 22)
        Me.ProgressBarIn.TabIndex = 0
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(11, 6)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(411, 11)
        Me.LabelDescription.TabIndex = 1
        Me.LabelDescription.Text = "新建项目,初始化项目数据...."
        '
        'StepInDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(436, 52)
        Me.Controls.Add(Me.LabelDescription)
        Me.Controls.Add(Me.ProgressBarIn)
        Me.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.DockPadding.Bottom = 5
        Me.DockPadding.Left = 5
        Me.DockPadding.Right = 5
        Me.DockPadding.Top = 25
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "StepInDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
