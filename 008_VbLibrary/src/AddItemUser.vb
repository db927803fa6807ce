' Lists the candidate users from _data.GetAddUsers in a read-only grid and copies the selected
' rows into _data.MouduleTable when OK is pressed. Each copied row that has no errors is also
' handed to the owning ItemUserDlg through AddRow, and rows with errors go to
' ErrorUtility.ParseError. The constructor must receive both objects, because Load and the OK
' handler use them without checking.
Partial Public Class AddItemUser
    Inherits System.Windows.Forms.Form

#Region "Member"
    Private _data As DataLayer.ItemUser
    Private _dlg As ItemUserDlg
    Private _table As DataTable
#End Region

    Public Sub New(ByVal data As DataLayer.ItemUser, ByVal dlg As ItemUserDlg)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        _data = data
        _dlg = dlg
        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

#Region " Windows 窗体设计器生成的代码 "
    Private Shadows Sub m_Grid_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_Grid.AfterSelChange
        ' OK is enabled only while the grid holds a valid selection, so the click handler can rely
        ' on TopRow and BottomRow.
        Me.ButtonOk.Enabled = m_Grid.Selection.IsValid
    End Sub
#End Region

    Private Sub AddItemUser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_Grid.AllowEditing = False
        _table = _data.GetAddUsers()
        m_Grid.DataSource = _table.DefaultView
        ' With no fixed rows or columns, grid row index i is the i-th view row, so m_Grid(i, 0)
        ' reads that row's first column directly.
        m_Grid.Rows.Fixed = 0
        m_Grid.Cols.Fixed = 0
        m_Grid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
    End Sub


    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        '将选择的行添加到项目用户列表中
        Dim topRow As Integer = m_Grid.Selection.TopRow
        Dim bottomRow As Integer = m_Grid.Selection.BottomRow
        Dim i As Integer
        Dim row As DataRow
        ' Walks from the bottom of the selection upward; for rows 2 to 4 the users are added in
        ' the order 4, 3, 2.
        For i = bottomRow To topRow Step -1
            row = _data.GetNextEmptyRow()
            row(0) = m_Grid(i, 0) 'Column NAME_E
            _data.MouduleTable.Rows.Add(row)
            ' Errors are checked only after Rows.Add, since adding the row is what can mark it
            ' with errors.
            If row.HasErrors Then
                ErrorUtility.ParseError(row, _data, DataRowAction.Add, False)
            Else
                _dlg.AddRow(row)
            End If
        Next
        ' OK is returned even when some rows reported errors.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
