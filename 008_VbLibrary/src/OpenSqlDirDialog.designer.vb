Partial Class OpenSqlDirDialog
	Inherits System.Windows.Forms.Form

	'Windows 窗体设计器所必需的
	Private components As System.ComponentModel.IContainer

	'窗体重写 dispose 以清理组件列表。
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents ButtonOk As System.Windows.Forms.Button
	Friend WithEvents ButtonCancel As System.Windows.Forms.Button
	Friend WithEvents TreeViewFile As System.Windows.Forms.TreeView
	Friend WithEvents LabelSelFile As System.Windows.Forms.Label
	Friend WithEvents ImageListIO As System.Windows.Forms.ImageList
	Friend WithEvents LabelOldDir As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label

	'它是 Windows 窗体设计器所必需的。
	'可以使用 Windows 窗体设计器修改它。
	'不要使用代码编辑器修改它。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(OpenSqlDirDialog))
		Me.TreeViewFile = New System.Windows.Forms.TreeView
		Me.ImageListIO = New System.Windows.Forms.ImageList(Me.components)
		Me.Label2 = New System.Windows.Forms.Label
		Me.LabelSelFile = New System.Windows.Forms.Label
		Me.ButtonOk = New System.Windows.Forms.Button
		Me.ButtonCancel = New System.Windows.Forms.Button
		Me.LabelOldDir = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'TreeViewFile
		'
		Me.TreeViewFile.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TreeViewFile.ImageList = Me.ImageListIO
		Me.TreeViewFile.Location = New System.Drawing.Point(10, 10)
		Me.TreeViewFile.Name = "TreeViewFile"
		Me.TreeViewFile.Size = New System.Drawing.Size(373, 239)
		Me.TreeViewFile.TabIndex = 0
		'
		'ImageListIO
		'
		Me.ImageListIO.ImageSize = New System.Drawing.Size(16, 16)
		Me.ImageListIO.ImageStream = CType(resources.GetObject("ImageListIO.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageListIO.TransparentColor = System.Drawing.Color.Transparent
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(15, 262)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(88, 12)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "选定新的位置:"
		'
		'LabelSelFile
		'
		Me.LabelSelFile.Cursor = System.Windows.Forms.Cursors.Hand
		Me.LabelSelFile.Location = New System.Drawing.Point(116, 261)
		Me.LabelSelFile.Name = "LabelSelFile"
		Me.LabelSelFile.Size = New System.Drawing.Size(266, 12)
		Me.LabelSelFile.TabIndex = 4
		'
		'ButtonOk
		'
		Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ButtonOk.Location = New System.Drawing.Point(226, 308)
		Me.ButtonOk.Name = "ButtonOk"
		Me.ButtonOk.TabIndex = 5
		Me.ButtonOk.Text = "确定"
		'
		'ButtonCancel
		'
		Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.ButtonCancel.Location = New System.Drawing.Point(307, 308)
		Me.ButtonCancel.Name = "ButtonCancel"
		Me.ButtonCancel.TabIndex = 6
		Me.ButtonCancel.Text = "取消"
		'
		'LabelOldDir
		'
		Me.LabelOldDir.Cursor = System.Windows.Forms.Cursors.Hand
		Me.LabelOldDir.Location = New System.Drawing.Point(116, 284)
		Me.LabelOldDir.Name = "LabelOldDir"
		Me.LabelOldDir.Size = New System.Drawing.Size(266, 12)
		Me.LabelOldDir.TabIndex = 8
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(15, 285)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(73, 12)
		Me.Label3.TabIndex = 7
		Me.Label3.Text = "原位置:"
		'
		'OpenSqlDirDialog
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.ClientSize = New System.Drawing.Size(393, 339)
		Me.Controls.Add(Me.LabelOldDir)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.ButtonCancel)
		Me.Controls.Add(Me.ButtonOk)
		Me.Controls.Add(Me.LabelSelFile)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.TreeViewFile)
		Me.DockPadding.Bottom = 90
		Me.DockPadding.Left = 10
		Me.DockPadding.Right = 10
		Me.DockPadding.Top = 10
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "OpenSqlDirDialog"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "选择项目文件保存位置"
		Me.ResumeLayout(False)

	End Sub

End Class
