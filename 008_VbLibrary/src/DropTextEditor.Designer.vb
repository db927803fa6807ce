Partial Class DropTextEditor

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TextBoxEdit As System.Windows.Forms.TextBox

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextBoxEdit = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TextBoxEdit
        '
        Me.TextBoxEdit.AcceptsReturn = True
        Me.TextBoxEdit.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxEdit.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxEdit.Multiline = True
        Me.TextBoxEdit.Name = "TextBoxEdit"
        Me.TextBoxEdit.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxEdit.Size = New System.Drawing.Size(292, 158)
        Me.TextBoxEdit.TabIndex = 0
        Me.TextBoxEdit.Text = ""
        '
        'DropTextEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(292, 158)
        Me.Controls.Add(Me.TextBoxEdit)
        Me.FocusControl = Me.TextBoxEdit
        Me.Name = "DropTextEditor"
        Me.Text = "Editor"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
