' Lets the user pick a directory on the database server's disks by browsing a tree filled from the
' server's xp_fixeddrives and xp_dirtree procedures. Drives load when the form is built, and each
' folder's children load only on first expansion, using an empty placeholder child as the "not yet
' loaded" marker. On load, the stored "ItemDir" option is walked segment by segment to preselect
' that folder. Selecting a node shows its full path in LabelSelFile, and OK copies that text into
' DirName before closing with DialogResult.OK.
Imports VbLibrary.DataLayer

Public Class OpenSqlDirDialog
	Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

	Public Sub New()
		MyBase.New()

		'该调用是 Windows 窗体设计器所必需的。
		InitializeComponent()
		'在 InitializeComponent() 调用之后添加任何初始化

		LoadDisk()
	End Sub

#End Region


	Private _dName As String = ""

	Public ReadOnly Property DirName() As String
		Get
			Return _dName
		End Get
	End Property

	Private Sub LoadDisk()
		Me.TreeViewFile.Nodes.Clear()

		Dim tblDebt As DataTable
		tblDebt = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, "exec master..xp_fixeddrives").Tables(0)

		Dim nod As TreeNode
		For Each dr As DataRow In tblDebt.Rows
			' Appending ":" turns a drive row such as "C" into "C:", so node FullPath values read
			' like "C:\Data" with the tree's separator.
			nod = Me.TreeViewFile.Nodes.Add(dr(0).ToString() & ":")
			nod.ImageIndex = 0
			nod.SelectedImageIndex = 0
			nod.Nodes.Add("") '增加一个空节点，可以有"+"号
		Next
	End Sub

	Private Sub LoadSubTree(ByVal nod As TreeNode)
		nod.Nodes.Clear()

		Dim ds As DataSet
		' Quotes in the path are doubled so a folder such as "O'Neil" stays inside the string
		' literal.
		ds = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, "master..xp_dirtree '" & nod.FullPath.Replace("'", "''") & "',1,1")
		If ds.Tables.Count = 0 Then Return

		Dim tr As DataTable
		Dim n As TreeNode
		tr = ds.Tables(0)
		' The result carries a file column; keeping rows where it is 0 lists only directories.
		tr.DefaultView.RowFilter = "file=0"   '只显示目录
		For Each dv As DataRowView In tr.DefaultView
			n = nod.Nodes.Add(dv(0).ToString())
			n.Nodes.Add("") '增加一个空节点，可以有"+"号
			n.ImageIndex = 1
			n.SelectedImageIndex = 1
		Next
	End Sub


	Private Sub TreeViewFile_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewFile.BeforeExpand
		' An empty-text first child is the placeholder, so children are fetched once; a loaded
		' folder's first child has a real name.
		If (e.Node.FirstNode.Text.Length = 0) Then
			LoadSubTree(e.Node)
		End If
	End Sub

	Private Sub TreeViewFile_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFile.AfterSelect
		_dName = e.Node.FullPath
		Me.LabelSelFile.Text = _dName
	End Sub

	Private Sub TreeViewFile_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFile.AfterExpand
		' Expanding and collapsing swap a loaded folder's icon between index 2 and index 1.
		If e.Node.Parent Is Nothing Then Return         '不处理根节点
		If e.Node.FirstNode Is Nothing Then Return      '不处理没有子节点的节点
		e.Node.ImageIndex = 2
		e.Node.SelectedImageIndex = 2
	End Sub

	Private Sub TreeViewFile_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFile.AfterCollapse
		If e.Node.Parent Is Nothing Then Return         '不处理根节点
		If e.Node.FirstNode Is Nothing Then Return      '不处理没有子节点的节点
		e.Node.ImageIndex = 1
		e.Node.SelectedImageIndex = 1
	End Sub

	Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
		' An empty label means nothing has been selected yet.
		If Me.LabelSelFile.Text.Length = 0 Then Return
		_dName = Me.LabelSelFile.Text
		DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub OpenSqlDirDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim key As String = "ItemDir"
		Me.LabelOldDir.Text = DBUtility.GetOption(key)
		Try
			Dim found As TreeNode = Nothing
			Dim nodes As TreeNodeCollection = TreeViewFile.Nodes
			' "D:\Data\Items" gives the segments "D:", "Data" and "Items"; each Expand fires
			' BeforeExpand, which loads the next level before it is searched without regard to
			' case.
			For Each part As String In Me.LabelOldDir.Text.Split("\"c)
				If part.Length > 0 Then
					If Not found Is Nothing Then
						found.Expand()
						nodes = found.Nodes
					End If
					found = Nothing
					For Each n As TreeNode In nodes
						If String.Compare(n.Text, part, True) = 0 Then
							found = n
							Exit For
						End If
					Next
					' At the first segment with no match, found is Nothing, so a partial match
					' selects no node.
					If found Is Nothing Then Exit For
				End If
			Next
			If Not found Is Nothing Then TreeViewFile.SelectedNode = found
		Catch ex As Exception

		End Try

	End Sub

	Private Sub LabelOldDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelOldDir.Click
		Try
			' Failures to open the path are ignored.
			System.Diagnostics.Process.Start(Me.LabelOldDir.Text)
		Catch ex As Exception

		End Try
	End Sub

	Private Sub LabelSelFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelSelFile.Click
		Try
			System.Diagnostics.Process.Start(Me.LabelSelFile.Text)
		Catch ex As Exception

		End Try
	End Sub
End Class
