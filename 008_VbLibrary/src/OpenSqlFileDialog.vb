' A file picker form that browses the database server's drives, not the local machine's. Drives
' come from xp_fixeddrives, folder contents from xp_dirtree as nodes expand, and existence checks
' from xp_fileexist, all through SqlHelper on the shared connection string. Each drive or folder
' node gets an empty placeholder child, and that placeholder's empty text triggers loading on
' first expand. Selecting nodes or typing a name keeps _dName and _fName in step, FileName joins
' them, and OK closes only when the existence check fits the save or open mode.
Imports System.IO
Imports VbLibrary.DataLayer


Public Class OpenSqlFileDialog

    Dim _fName As String = ""
    Public _dName As String = ""
    Dim _isSave As Boolean

    Public ReadOnly Property FileName() As String
        Get
            Return _dName + "\" + _fName
        End Get
    End Property

    Public Sub New(ByVal isSave As Boolean, ByVal fName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _fName = fName
        _isSave = isSave
        TextBoxFileName.Text = _fName
        ' In open mode the name can only come from selecting a file node, so typing is blocked.
        If Not _isSave Then
            TextBoxFileName.ReadOnly = True
        End If

        LoadDisk()
    End Sub

    Private Sub LoadDisk()
        TreeViewFile.Nodes.Clear()

        Dim dt As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, "exec master..xp_fixeddrives").Tables(0)
        Dim nt As TreeNode
        For Each dr As DataRow In dt.Rows
            nt = TreeViewFile.Nodes.Add(dr(0).ToString + ":")
            nt.ImageIndex = 0
            nt.SelectedImageIndex = 0
            ' The empty child makes the drive expandable and marks it as not yet loaded for
            ' BeforeExpand.
            nt.Nodes.Add("")
        Next
    End Sub

    Private Sub LoadSubTree(ByVal nod As TreeNode)
        nod.Nodes.Clear()

        ' FullPath joins node texts with the tree separator, so a drive "C:" and folder "Data"
        ' give "C:\Data". Arguments 1,1 ask for one level with files included, and quotes are
        ' doubled so an apostrophe in a folder name stays inside the literal.
        Dim ds As DataSet = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, "master..xp_dirtree '" & nod.FullPath.Replace("'", "''") & "',1,1")
        If ds.Tables.Count = 0 Then
            Return
        End If
        Dim dt As DataTable = ds.Tables(0)

        ' Folders are added before files, so they list above them.
        dt.DefaultView.RowFilter = "file=0"

        Dim newnod As TreeNode
        For Each drv As DataRowView In dt.DefaultView
            newnod = nod.Nodes.Add(drv(0).ToString)
            newnod.Nodes.Add("")
            newnod.ImageIndex = 1
            newnod.SelectedImageIndex = 1
        Next

        dt.DefaultView.RowFilter = "file=1"

        For Each drv As DataRowView In dt.DefaultView
            Dim xfi As New FileInfo(drv(0).ToString())
            ' Only files with no extension, .dat or .kyn, compared case-insensitively, are listed;
            ' every other file is skipped.
            If xfi.Extension = "" OrElse String.Compare(xfi.Extension, ".dat", True) = 0 Then
            ElseIf String.Compare(xfi.Extension, ".kyn", True) = 0 Then
            Else
                Continue For
            End If

            newnod = nod.Nodes.Add(drv(0).ToString)
            ' A non-null Tag marks a file node; AfterSelect uses it to tell files from folders and
            ' drives.
            newnod.Tag = ""
            newnod.ImageIndex = 3
            newnod.SelectedImageIndex = 3
        Next

    End Sub

    Private Function ExistFile(ByVal file As String) As Boolean
        Dim dt As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, "exec master..xp_fileexist '" & file.Replace("'", "''") & "'").Tables(0)

        ' The first column of the first row is nonzero when the path exists as a file.
        Return Convert.ToInt32(dt.Rows(0)(0)) > 0

    End Function


    Private Sub TreeViewFile_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewFile.BeforeExpand
        ' Loaded children have real names, so only the placeholder has empty text.
        If e.Node.FirstNode.Text.Length = 0 Then
            LoadSubTree(e.Node)

        End If
    End Sub

    Private Sub TreeViewFile_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFile.AfterSelect
        ' For a drive or folder, that node becomes the directory and the typed name is kept.
        If e.Node.Tag Is Nothing Then

            _fName = TextBoxFileName.Text
            _dName = e.Node.FullPath
            LabelSelFile.Text = _dName + "\" + _fName
        Else
            _fName = e.Node.Text
            _dName = e.Node.Parent.FullPath
            TextBoxFileName.Text = _fName
            LabelSelFile.Text = _dName + "\" + _fName
        End If
    End Sub

    Private Sub TextBoxFileName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFileName.TextChanged
        _fName = TextBoxFileName.Text

        LabelSelFile.Text = _dName + "\" + _fName

    End Sub

    Private Sub TreeViewFile_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFile.AfterExpand
        ' Drive nodes keep icon 0; folders with children show icon 2 while open and 1 when
        ' collapsed.
        If e.Node.Parent Is Nothing Then Return
        If e.Node.FirstNode Is Nothing Then
        Else
            e.Node.ImageIndex = 2
            e.Node.SelectedImageIndex = 2
        End If
    End Sub

    Private Sub TreeViewFile_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewFile.AfterCollapse
        If e.Node.Parent Is Nothing Then Return
        If e.Node.FirstNode Is Nothing Then
        Else
            e.Node.ImageIndex = 1
            e.Node.SelectedImageIndex = 1
        End If
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If _fName.Length = 0 OrElse _dName.Length = 0 Then Exit Sub
        If _isSave Then
            ' Saving over an existing file, or opening a missing one, shows a message and leaves
            ' the dialog open.
            If (ExistFile(_dName + "\" + _fName)) Then
                Resource.ShowMessage("REPLACE_FILE")
                Exit Sub
            End If
        Else
            If Not ExistFile(_dName + "\" + _fName) Then
                Resource.ShowMessage("FILE_NOT_EXIST")
                Exit Sub
            End If
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


End Class
