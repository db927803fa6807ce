' Shows the users held by a SystemUser object in a grid, one row per user, and turns each
' DataRow's bit-mask permission column into check boxes. Grid edits are written back to the
' DataRow stored in that grid row's UserData. Adding goes through NewSysUserDlg and appends both a
' DataRow and a grid row. Deleting removes both after two checks, one of which tries to create a
' global temporary table named from a hash of the user name and drops it afterwards. The Delete
' button state is recomputed on each Application.Idle while the form is open.
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer

Public Class SysUserDlg
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SpecialInitial()
    End Sub

#End Region
    ''' <summary>
    ''' Grid column indexes. Column 0 is the fixed row-header column, so data columns start at 1.
    ''' </summary>
    Private Const GColName As Integer = 1
    Private Const GColCanChange As Integer = 2
    Private Const GColCanNewItem As Integer = 3
    Private Const GColisCheck As Integer = 4
    Private Const GColMemo As Integer = 5

    ''' <summary>
    ''' Each DataRow in its MouduleTable holds the name in column 0, the password in 1, the
    ''' permission bit mask in 2 and the memo in 3.
    ''' </summary>
    Private m_data As SystemUser
    Private Sub SpecialInitial()
        Me.m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row

        ' Reset to only the fixed column and header row, so the five Cols.Add calls below land on
        ' indexes 1 to 5, matching the constants.
        Me.m_Grid.Cols.Count = 1
        Me.m_Grid.Rows.Count = 1
        With Me.m_Grid.Cols.Add
            .DataType = GetType(String)
            .Caption = "用户名"
            .AllowEditing = False
        End With
        With Me.m_Grid.Cols.Add
            .DataType = GetType(Boolean)
            .Caption = "允许修改口令"
        End With
        With Me.m_Grid.Cols.Add
            .DataType = GetType(Boolean)
            .Caption = "允许新建项目"
        End With
        With Me.m_Grid.Cols.Add
            .DataType = GetType(Boolean)
            .Caption = "审核"
        End With
        With Me.m_Grid.Cols.Add
            .DataType = GetType(String)
            .Caption = "备注"
        End With


        Me.m_data = New SystemUser

        For Each cdr As DataRow In Me.m_data.MouduleTable.Rows
            Dim newr As C1.Win.C1FlexGrid.Row = Me.m_Grid.Rows.Add
            newr.Item(GColName) = cdr.Item(0)
            ' Each check box is true when its flag bit is set. For example, a mask with both the
            ' ChangePass and Check bits set shows ChangePass and Check ticked and NewItem
            ' unticked.
            newr.Item(GColCanChange) = (Convert.ToInt32(cdr.Item(2)) And SystemUser.UserModuleChangePass) <> 0
            newr.Item(GColCanNewItem) = (Convert.ToInt32(cdr.Item(2)) And SystemUser.UserModuleNewItem) <> 0
            newr.Item(GColisCheck) = (Convert.ToInt32(cdr.Item(2)) And SystemUser.UserModuleCheck) <> 0
            newr.Item(GColMemo) = cdr.Item(3)

            ' Keeps the source DataRow on the grid row, so edits and deletes can reach it without
            ' searching by name.
            newr.UserData = cdr
        Next

        Me.m_Grid.AutoSizeCols()
        Me.m_Grid.Cols.Item(0).Width = 10
    End Sub

    Private Sub SysUserDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Idle fires often, so the Delete button follows the current row without handling
        ' selection events.
        AddHandler Application.Idle, AddressOf UpdateButtons
    End Sub

    Private Sub UpdateButtons(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Delete is disabled when the cursor is on the header row or past the last row, so
        ' ButtonDelete_Click always reads a real data row.
        If Me.m_Grid.Row < Me.m_Grid.Rows.Fixed _
            OrElse Me.m_Grid.Row >= Me.m_Grid.Rows.Count Then

            Me.ButtonDelete.Enabled = False
        Else
            Me.ButtonDelete.Enabled = True
        End If
    End Sub


    Private Sub SysUserDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Idle is a shared event. Without removing the handler, it would keep this form referenced
        ' and keep running after the form closes.
        RemoveHandler Application.Idle, AddressOf UpdateButtons
    End Sub

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        Dim cdr As DataRow = CType(Me.m_Grid.Rows.Item(e.Row).UserData, DataRow)
        Debug.Assert(Not cdr Is Nothing, "Error : cdr==nothing")
        ' The Name column is not editable, so only the three flag columns and the memo reach this
        ' Select.
        cdr.BeginEdit()

        Select Case e.Col
            Case GColCanChange
                If Convert.ToBoolean(Me.m_Grid.Item(e.Row, e.Col)) Then
                    cdr.Item(2) = Convert.ToInt32(cdr.Item(2)) Or SystemUser.UserModuleChangePass
                Else
                    cdr.Item(2) = Convert.ToInt32(cdr.Item(2)) And (Not SystemUser.UserModuleChangePass)
                End If
            Case GColCanNewItem
                If Convert.ToBoolean(Me.m_Grid.Item(e.Row, e.Col)) Then
                    ' NewItem and Check are kept mutually exclusive. Ticking one clears the other
                    ' bit and unticks the other cell. For example, mask ChangePass Or Check
                    ' becomes ChangePass Or NewItem.
                    cdr.Item(2) = (Convert.ToInt32(cdr.Item(2)) Or SystemUser.UserModuleNewItem) And (Not SystemUser.UserModuleCheck)
                    Me.m_Grid.Item(e.Row, GColisCheck) = False
                Else
                    cdr.Item(2) = Convert.ToInt32(cdr.Item(2)) And (Not SystemUser.UserModuleNewItem)
                End If
            Case GColMemo
                cdr.Item(3) = Me.m_Grid.Item(e.Row, e.Col)
            Case GColisCheck
                If Convert.ToBoolean(Me.m_Grid.Item(e.Row, e.Col)) Then
                    cdr.Item(2) = (Convert.ToInt32(cdr.Item(2)) Or SystemUser.UserModuleCheck) And (Not SystemUser.UserModuleNewItem)
                    Me.m_Grid.Item(e.Row, GColCanNewItem) = False
                Else
                    cdr.Item(2) = Convert.ToInt32(cdr.Item(2)) And (Not SystemUser.UserModuleCheck)
                End If
        End Select
        cdr.EndEdit()

    End Sub

    Private Sub ButtonAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        Dim newdlg As New NewSysUserDlg

        If newdlg.ShowDialog() = DialogResult.OK Then
            ' New users always start with the Login bit. Then each ticked box in the dialog ORs in
            ' its flag.
            Dim cpower As Integer = SystemUser.UserModuleLogin
            If newdlg.CheckBoxChangePass.Checked Then
                cpower = cpower Or SystemUser.UserModuleChangePass
            End If
            If newdlg.CheckBoxNewItem.Checked Then
                cpower = cpower Or SystemUser.UserModuleNewItem
            End If
            If newdlg.CheckBoxCheck.Checked Then
                cpower = cpower Or SystemUser.UserModuleCheck
            End If
            Dim newdr As DataRow = Me.m_data.GetNextEmptyRow
            newdr.Item(0) = newdlg.TextBoxUserName.Text
            newdr.Item(1) = newdlg.PassWord
            newdr.Item(3) = newdlg.TextBoxMemo.Text
            newdr.Item(2) = cpower

            ' The row is added to the table first. Its error state then decides whether a grid row
            ' is created, so the grid never shows a row that failed validation.
            Me.m_data.MouduleTable.Rows.Add(newdr)
            If (newdr.HasErrors = True) Then
                ErrorUtility.ParseError(newdr, Me.m_data, DataRowAction.Add, False)
            Else
                Dim newr As C1.Win.C1FlexGrid.Row = Me.m_Grid.Rows.Add
                newr.Item(GColName) = newdr.Item(0)
                newr.Item(GColCanChange) = (Convert.ToInt32(newdr.Item(2)) And SystemUser.UserModuleChangePass) <> 0
                newr.Item(GColCanNewItem) = (Convert.ToInt32(newdr.Item(2)) And SystemUser.UserModuleNewItem) <> 0
                newr.Item(GColisCheck) = (Convert.ToInt32(newdr.Item(2)) And SystemUser.UserModuleCheck) <> 0
                newr.Item(GColMemo) = newdr.Item(3)

                newr.UserData = newdr
            End If
        End If
        newdlg.Dispose()

    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        Dim cdr As DataRow
        Dim newname As String = Me.m_Grid.Item(Me.m_Grid.Row, GColName).ToString

        ' The name is read from the grid, which is safe because Delete is only enabled on a data
        ' row. Users who own items are refused before the marker table is attempted.
        If ItemsList.UserHaveItem(newname) Then
            ' 用户已经有项目，不能删除
            Resource.ShowMessage("USER_HAVEITEM_NOTDELETE", newname)
            Return
        ElseIf UserLoginIn(newname) = False Then
            Resource.ShowMessage("USER_LOGIN_NOTDELETE", newname)
            Return
        End If

        cdr = CType(Me.m_Grid.Rows.Item(Me.m_Grid.Row).UserData, DataRow)
        Debug.Assert(Not cdr Is Nothing, "No Data")
        cdr.Delete()
        If cdr.HasErrors = True Then
            ErrorUtility.ParseError(cdr, Me.m_data, DataRowAction.Delete, False)
        Else
            Me.m_Grid.Rows.Remove(Me.m_Grid.Row)
        End If
        ' Reached whenever the marker table was created, even if the delete reported errors, so
        ' the table is dropped again.
        UserLoginOut(newname)
    End Sub

    ''' <summary>
    ''' Creating the table fails if it already exists. The exception is swallowed and the function
    ''' falls through, returning the default False.
    ''' </summary>
    Shared Function UserLoginIn(ByVal username As String) As Boolean
        Try
            ' The hash is widened to Long and masked to 32 bits, so a negative hash such as -1
            ' becomes 4294967295 and the table name has no minus sign.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
                "SELECT 1 AS CANDO INTO ##USER_" & (CLng(username.GetHashCode) And &HFFFFFFFFL).ToString)
            Return True

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Uses the same name derivation as UserLoginIn. Errors, such as the table not existing, are
    ''' ignored.
    ''' </summary>
    Shared Sub UserLoginOut(ByVal username As String)
        Try

            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, _
                "DROP TABLE ##USER_" & (CLng(username.GetHashCode) And &HFFFFFFFFL).ToString)
        Catch ex As Exception

        End Try
    End Sub

End Class
