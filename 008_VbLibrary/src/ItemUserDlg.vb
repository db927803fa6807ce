' A Windows Forms dialog that lists users from an ItemUser table and shows each user's integer
' permission value as a row of checkboxes, one checkbox per bit. The constructor calls
' SpecialInitial, then LoadData builds the two header rows and calls AddRow once per data row to
' decode the bits. Each grid row keeps its DataRow in UserData, which AfterEdit and the delete
' button both depend on. AfterEdit sets or clears a single bit in that DataRow. Delete marks it
' deleted once SysUserDlg's login check passes. Application.Idle keeps the delete button's enabled
' state current while the form is open.
Imports VbLibrary.DataLayer
Imports System.Data.SqlClient
Public Class ItemUserDlg
    ''' <summary>
    ''' Grid column indexes. Column 0 is the fixed header column and column 1 holds the user name.
    ''' Columns 2 to 28 are permission checkboxes. AddRow and AfterEdit both use these indexes to
    ''' choose which bit of the permission value a column reads or writes.
    ''' </summary>
    Private Const colName As Integer = 1 '列编号，用户名
    Private Const colItemProperty As Integer = 2 'ItemProperty
    Private Const colManualPrice As Integer = 3 'ManualPrice 
    Private Const colMaterialDriveFee As Integer = 4 'MaterialDriveFee 
    Private Const colMaterialPrice As Integer = 5 'MaterialPrice 
    Private Const colDfs As Integer = 6 '电水风
    Private Const colMachinePrice As Integer = 7 'MachinePrice 
    Private Const colPrjStoneStep As Integer = 8 'PrjStoneStep 砂单
    Private Const colStone As Integer = 9 '砂石料
    Private Const colAssortPrice As Integer = 10 'AssortPrice 
    Private Const colSBDrive As Integer = 11 'SBDrive 
    Private Const colProjPrice As Integer = 12 'ProjPrice 
    Private Const colFixtureEngineerprice As Integer = 13 'FixtureEngineerprice 
    Private Const colSemiPrice As Integer = 14 'SemiPrice 
    Private Const colAppendRation As Integer = 15 'AppendRation 
    Private Const colFetchFee As Integer = 16 'FetchFee 
    Private Const colTempFee As Integer = 17 'TempFee 
    Private Const colFoundation As Integer = 18 'Foundation 
    Private Const colEnvProtectEng As Integer = 19 'EnvProtectEng 
    Private Const colMachineFix As Integer = 20 'MachineFix 
    Private Const colSteelFix As Integer = 21 'SteelFix 
    Private Const colConstructAndMove As Integer = 22 'ConstructAndMove 
    Private Const colpeopleMove As Integer = 23 'peopleMove 
    Private Const colOtherFee As Integer = 24 'Sf 
    Private Const colMoneyYear As Integer = 25 'MoneyYear 
    Private Const colMoneyMove As Integer = 26 'MoneyMove 
    Private Const colAllGYS As Integer = 27 'AllG 
    Private Const colReport As Integer = 28 '报表
    '顺序必须和上面的colXXX常量一致：
    Private Const Captions As String = "项目|人工|材运|材料|电水风|机械|砂单|砂石料|配合比|设运|建单|安单|中单|补定|取费|施工|建筑|环境|机电|金结|征地|移民|独立|分年|资金|总概算|报表"

    ''' <summary>
    ''' Created in LoadData from _conn. Its MouduleTable rows become the grid rows, and the same
    ''' object is passed to AddItemUser and to ErrorUtility when a delete fails.
    ''' </summary>
    Private m_data As ItemUser
    Private _conn As SqlConnection
    ''' <summary>
    ''' The connection must already be stored before SpecialInitial runs, because SpecialInitial
    ''' goes straight on to LoadData, which builds ItemUser from _conn.
    ''' </summary>
    Public Sub New(ByVal conn As SqlConnection)
        MyBase.New()

        'Windows 窗体设计器所必需的
        InitializeComponent()
        _conn = conn

        SpecialInitial()
    End Sub

    ''' <summary>
    ''' Sets the grid behaviour before any rows exist, then fills the grid. FixedOnly merging lets
    ''' equal header texts join into one cell while data cells never merge.
    ''' </summary>
    Private Sub SpecialInitial()
        m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        m_Grid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
        LoadData()
    End Sub

    ''' <summary>
    ''' Builds the grid from scratch. Column indexes follow the order of Cols.Add, so the user name
    ''' column lands at 1 and the permission columns at 2 onward, matching the colXXX constants.
    ''' </summary>
    Private Sub LoadData()
        ' Two fixed rows: row 0 holds a shared group caption and row 1 holds each column's own
        ' caption.
        m_Grid.Rows.Count = 2
        m_Grid.Rows.Fixed = 2

        ' Start with only the fixed column so that the columns added below get predictable
        ' indexes.
        m_Grid.Cols.Count = 1
        m_Grid.Rows(0).AllowMerging = True
        m_Grid.Rows(1).AllowMerging = True
        m_Grid.Rows(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        m_Grid.Rows(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        '分割头
        Dim aCaptions() As String = Captions.Split(New Char() {"|"c})
        Dim arColumn As C1.Win.C1FlexGrid.Column
        ' Both header cells hold the same text, so with merging allowed they show as one tall
        ' cell.
        With m_Grid.Cols(0)
            .Item(0) = " "
            .Item(1) = " "
            .AllowMerging = True
        End With
        ' The user name column repeats its caption in both header rows so it merges vertically. It
        ' is read-only, which also keeps AfterEdit from ever seeing colName.
        arColumn = m_Grid.Cols.Add
        arColumn.DataType = GetType(String)
        arColumn.Item(0) = "用户名"
        arColumn.Item(1) = "用户名"
        arColumn.AllowMerging = True
        arColumn.AllowEditing = False

        Dim i As Integer
        ' Captions holds 27 entries, and entry i goes to column i + 2. For example, entry 0 goes
        ' to colItemProperty (2) and entry 26 goes to colReport (28). Every permission column has
        ' the same row-0 text, so the whole range merges into one banner above the individual
        ' captions. The Boolean data type makes the cells show as checkboxes.
        For i = 0 To aCaptions.Length - 1
            arColumn = m_Grid.Cols.Add
            arColumn.DataType = GetType(Boolean)
            arColumn.Item(0) = "修 改 权 限"
            arColumn.Item(1) = aCaptions(i)
            arColumn.AllowMerging = True

        Next

        ' Each row of MouduleTable becomes one grid row through AddRow. Column 0 of the DataRow is
        ' the user name and column 1 is the permission integer.
        m_data = New ItemUser(_conn)
        Dim dr As System.Data.DataRow
        For Each dr In m_data.MouduleTable.Rows
            AddRow(dr)
        Next
        ' Sizes columns 1 through the last to fit their contents, with no extra padding.
        m_Grid.AutoSizeCols(1, m_Grid.Cols.Count - 1, 0)
        m_Grid.Cols(m_Grid.Cols.Fixed - 1).Width = 16 ' 解决排序列中的箭头遮挡文字的问题
        ' Clears the current row so UpdateButtons keeps the delete button disabled until the user
        ' picks a user row.
        m_Grid.Row = -1
    End Sub

    ''' <summary>
    ''' Appends one grid row for a DataRow and decodes its permission integer into 27 checkboxes. It
    ''' is public, and the form itself is handed to AddItemUser. The bit assigned to each column
    ''' here must be the same bit AfterEdit writes for that column, or a checkbox would show one
    ''' permission and change another.
    ''' </summary>
    Public Sub AddRow(ByVal dr As System.Data.DataRow)
        Dim row As C1.Win.C1FlexGrid.Row
        row = m_Grid.Rows.Add
        row.Item(colName) = dr(0)
        Dim nAuth As Integer
        ' Convert.ToInt32 throws if this field holds DBNull, so every row is expected to carry a
        ' numeric permission value.
        nAuth = Convert.ToInt32(dr(1))
        ' And yields the masked value, and any nonzero result counts as True. For example, with
        ' nAuth = 6 (binary 110), bit 1 gives 0, so ItemProperty is unchecked, while bit 2 gives
        ' 2, so ManualPrice is checked.
        If nAuth And 1 Then ' ItemProperty
            row.Item(colItemProperty) = True
        Else
            row.Item(colItemProperty) = False
        End If

        If nAuth And 2 Then ' ManualPrice 
            row.Item(colManualPrice) = True
        Else
            row.Item(colManualPrice) = False
        End If

        ' The bits are not assigned in column order: this third column uses 524288 (2^19), and the
        ' next one uses 4. When adding a column, pick its bit from this mapping and not from its
        ' position.
        If nAuth And 524288 Then ' MaterialDriveFee 
            row.Item(colMaterialDriveFee) = True
        Else
            row.Item(colMaterialDriveFee) = False
        End If

        If nAuth And 4 Then ' MaterialPrice 
            row.Item(colMaterialPrice) = True
        Else
            row.Item(colMaterialPrice) = False
        End If

        If nAuth And 2048 Then ' SandUnit
            row.Item(colDfs) = True
        Else
            row.Item(colDfs) = False
        End If

        If nAuth And 16 Then ' MachinePrice 
            row.Item(colMachinePrice) = True
        Else
            row.Item(colMachinePrice) = False
        End If

        If nAuth And 4194304 Then ' PrjStoneStep 
            row.Item(colPrjStoneStep) = True
        Else
            row.Item(colPrjStoneStep) = False
        End If

        If nAuth And 4096 Then ' Stone 
            row.Item(colStone) = True
        Else
            row.Item(colStone) = False
        End If

        If nAuth And 8 Then ' AssortPrice 
            row.Item(colAssortPrice) = True
        Else
            row.Item(colAssortPrice) = False
        End If

        If nAuth And 8192 Then ' SBDrive 
            row.Item(colSBDrive) = True
        Else
            row.Item(colSBDrive) = False
        End If

        If nAuth And 256 Then ' ProjPrice 
            row.Item(colProjPrice) = True
        Else
            row.Item(colProjPrice) = False
        End If

        If nAuth And 1048576 Then ' FixtureEngineerprice 
            row.Item(colFixtureEngineerprice) = True
        Else
            row.Item(colFixtureEngineerprice) = False
        End If

        If nAuth And 2097152 Then ' SemiPrice 
            row.Item(colSemiPrice) = True
        Else
            row.Item(colSemiPrice) = False
        End If

        If nAuth And 32 Then ' AppendRation 
            row.Item(colAppendRation) = True
        Else
            row.Item(colAppendRation) = False
        End If

        If nAuth And 64 Then ' FetchFee 
            row.Item(colFetchFee) = True
        Else
            row.Item(colFetchFee) = False
        End If

        If nAuth And 16384 Then ' Foundation 
            row.Item(colFoundation) = True
        Else
            row.Item(colFoundation) = False
        End If

        If nAuth And 131072 Then ' TempFee 
            row.Item(colTempFee) = True
        Else
            row.Item(colTempFee) = False
        End If

        If nAuth And 268435456 Then ' EnvProtectEng 
            row.Item(colEnvProtectEng) = True
        Else
            row.Item(colEnvProtectEng) = False
        End If

        If nAuth And 32768 Then ' MachineFix 
            row.Item(colMachineFix) = True
        Else
            row.Item(colMachineFix) = False
        End If

        If nAuth And 65536 Then ' SteelFix 
            row.Item(colSteelFix) = True
        Else
            row.Item(colSteelFix) = False
        End If

        If nAuth And 536870912 Then ' ConstructAndMove 
            row.Item(colConstructAndMove) = True
        Else
            row.Item(colConstructAndMove) = False
        End If

        If nAuth And 33554432 Then ' peopleMove 
            row.Item(colpeopleMove) = True
        Else
            row.Item(colpeopleMove) = False
        End If

        If nAuth And 262144 Then ' OtherFee 
            row.Item(colOtherFee) = True
        Else
            row.Item(colOtherFee) = False
        End If

        If nAuth And 8388608 Then ' MoneyYear 
            row.Item(colMoneyYear) = True
        Else
            row.Item(colMoneyYear) = False
        End If

        If nAuth And 16777216 Then ' MoneyMove 
            row.Item(colMoneyMove) = True
        Else
            row.Item(colMoneyMove) = False
        End If

        If nAuth And 67108864 Then ' AllG 
            row.Item(colAllGYS) = True
        Else
            row.Item(colAllGYS) = False
        End If

        If nAuth And 134217728 Then ' Report 
            row.Item(colReport) = True
        Else
            row.Item(colReport) = False
        End If

        ' Links the grid row back to its DataRow. AfterEdit and ButtonDelete_Click read this to
        ' find the record to change.
        row.UserData = dr
    End Sub

    ''' <summary>
    ''' Application.Idle is a shared event, so this handler fires on every idle cycle for as long as
    ''' the form stays subscribed.
    ''' </summary>
    Private Sub SysUserDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler Application.Idle, AddressOf UpdateButtons
    End Sub

    ''' <summary>
    ''' Enables delete only when the current row is a data row. Rows 0 and 1 are headers and -1
    ''' means no selection, which also ensures ButtonDelete_Click has a real DataRow in UserData.
    ''' </summary>
    Private Sub UpdateButtons(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_Grid.Row >= m_Grid.Rows.Fixed AndAlso m_Grid.Row < m_Grid.Rows.Count Then
            ButtonDelete.Enabled = True
        Else
            ButtonDelete.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Unsubscribing is required: the shared Idle event would otherwise keep this form referenced
    ''' and keep calling UpdateButtons on closed controls.
    ''' </summary>
    Private Sub SysUserDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        RemoveHandler Application.Idle, AddressOf UpdateButtons
    End Sub

    ''' <summary>
    ''' Writes a checkbox change back into the permission integer of the row's DataRow. Only the bit
    ''' for the edited column is touched, through Or to set it and And Not to clear it, so the other
    ''' bits are kept, including bits this form never shows. A column that matches no Case leaves
    ''' the value unchanged.
    ''' </summary>
    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        Dim row As System.Data.DataRow = CType(m_Grid.Rows(e.Row).UserData, System.Data.DataRow) '得到修改的行

        ' BeginEdit and EndEdit wrap the change so the DataRow takes the new value as one edit.
        row.BeginEdit()
        Select Case e.Col
            Case colItemProperty
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    ' For example, with a stored value of 4, checking ItemProperty gives 4 Or 1 =
                    ' 5, and unchecking ManualPrice on 6 gives 6 And Not 2 = 4.
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 1
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 1)
                End If
            Case colManualPrice
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 2
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 2)
                End If
            Case colMaterialDriveFee
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 524288
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 524288)
                End If
            Case colMaterialPrice
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 4
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 4)
                End If
            Case colDfs 'SandUnit
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 2048
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 2048)
                End If
            Case colMachinePrice
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 16
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 16)
                End If
            Case colPrjStoneStep
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 4194304
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 4194304)
                End If
            Case colStone
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 4096
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 4096)
                End If
            Case colAssortPrice
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 8
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 8)
                End If
            Case colSBDrive
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 8192
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 8192)
                End If
            Case colProjPrice
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 256
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 256)
                End If
            Case colFixtureEngineerprice
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 1048576
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 1048576)
                End If
            Case colSemiPrice
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 2097152
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 2097152)
                End If
            Case colAppendRation
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 32
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 32)
                End If
            Case colFetchFee
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 64
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 64)
                End If
            Case colFoundation
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 16384
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 16384)
                End If
            Case colTempFee
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 131072
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 131072)
                End If
            Case colEnvProtectEng
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 268435456
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 268435456)
                End If
            Case colMachineFix
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 32768
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 32768)
                End If
            Case colSteelFix
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 65536
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 65536)
                End If
            Case colConstructAndMove
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 536870912
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 536870912)
                End If
            Case colpeopleMove
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 33554432
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 33554432)
                End If
            Case colOtherFee
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 262144
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 262144)
                End If
            Case colMoneyYear
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 8388608
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 8388608)
                End If
            Case colMoneyMove
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 16777216
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 16777216)
                End If
            Case colAllGYS
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 67108864
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 67108864)
                End If
            Case colReport
                If Convert.ToBoolean(m_Grid.Item(e.Row, e.Col)) Then
                    row.Item(1) = Convert.ToInt32(row.Item(1)) Or 134217728
                Else
                    row.Item(1) = Convert.ToInt32(row.Item(1)) And (Not 134217728)
                End If
        End Select
        ' Ends the edit and commits the new value into the DataRow. Every path through the Select
        ' reaches this line, including columns with no Case.
        row.EndEdit()
    End Sub
    ''' <summary>
    ''' Opens AddItemUser modally with the shared ItemUser data and this form. The Using block
    ''' disposes the dialog once it closes.
    ''' </summary>
    Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        Using aItemUserDlg As New AddItemUser(m_data, Me)

            aItemUserDlg.ShowDialog()
        End Using
    End Sub
    ''' <summary>
    ''' Relies on UpdateButtons having enabled the button only when m_Grid.Row is a data row, so the
    ''' cell and its UserData exist.
    ''' </summary>
    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        Dim UserName As String
        UserName = m_Grid(m_Grid.Row, colName).ToString
        ' When SysUserDlg.UserLoginIn returns False, a message is shown and nothing is deleted.
        If Not SysUserDlg.UserLoginIn(UserName) Then
            Resource.ShowMessage("USER_LOGIN_NOTDELETE", UserName)
            Exit Sub
        End If


        Dim row As System.Data.DataRow = CType(m_Grid.Rows(m_Grid.Row).UserData, System.Data.DataRow) '得到修改的行

        ' Delete only marks the DataRow. If it then reports errors, ErrorUtility handles them and
        ' the grid row stays. Otherwise the grid row is removed to match.
        row.Delete()
        If row.HasErrors Then
            ErrorUtility.ParseError(row, m_data, DataRowAction.Delete, False)
        Else
            m_Grid.Rows.Remove(m_Grid.Row)
        End If
        ' Runs in both branches after the delete attempt, pairing with the successful UserLoginIn
        ' call above.
        SysUserDlg.UserLoginOut(UserName)
    End Sub

 
End Class
