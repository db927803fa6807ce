Partial Class OpenSqlFileDialog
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

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxFileName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents TreeViewFile As System.Windows.Forms.TreeView
    Friend WithEvents LabelSelFile As System.Windows.Forms.Label
    Friend WithEvents ImageListIO As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(OpenSqlFileDialog))
        Me.TreeViewFile = New System.Windows.Forms.TreeView
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxFileName = New System.Windows.Forms.TextBox
        Me.LabelSelFile = New System.Windows.Forms.Label
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ImageListIO = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'TreeViewFile
        '
        Me.TreeViewFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewFile.ImageList = Me.ImageListIO
        Me.TreeViewFile.Location = New System.Drawing.Point(10, 10)
        Me.TreeViewFile.Name = "TreeViewFile"
        Me.TreeViewFile.Size = New System.Drawing.Size(373, 236)
        Me.TreeViewFile.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(15, 260)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "文件名:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(15, 291)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "选定的文件:"
        '
        'TextBoxFileName
        '
        Me.TextBoxFileName.Location = New System.Drawing.Point(116, 256)
        Me.TextBoxFileName.Name = "TextBoxFileName"
        Me.TextBoxFileName.Size = New System.Drawing.Size(266, 21)
        Me.TextBoxFileName.TabIndex = 3
        Me.TextBoxFileName.Text = ""
        '
        'LabelSelFile
        '
        Me.LabelSelFile.Location = New System.Drawing.Point(116, 290)
        Me.LabelSelFile.Name = "LabelSelFile"
        Me.LabelSelFile.Size = New System.Drawing.Size(266, 12)
        Me.LabelSelFile.TabIndex = 4
        '
        'ButtonOk
        '
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(226, 318)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.TabIndex = 5
        Me.ButtonOk.Text = "确定"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(307, 318)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.TabIndex = 6
        Me.ButtonCancel.Text = "取消"
        '
        'ImageListIO
        '
        Me.ImageListIO.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIO.ImageStream = CType(resources.GetObject("ImageListIO.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIO.TransparentColor = System.Drawing.Color.Transparent
        '
        'OpenSqlFileDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(393, 346)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.LabelSelFile)
        Me.Controls.Add(Me.TextBoxFileName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TreeViewFile)
        Me.DockPadding.Bottom = 100
        Me.DockPadding.Left = 10
        Me.DockPadding.Right = 10
        Me.DockPadding.Top = 10
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OpenSqlFileDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "选择文件位置"
        Me.ResumeLayout(False)

    End Sub

End Class
