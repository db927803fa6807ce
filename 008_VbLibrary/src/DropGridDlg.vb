' Shows a borderless drop-down form next to a cell of another grid, holding a read-only FlexGrid
' that lists a table's default view, and reports the user's pick through an AfterSelectedHandler.
' The constructor builds and sizes the grid, preselects the row that matches a key, and places the
' form below or above the cell. A click or the Right key passes the row under the mouse to the
' handler. Closing in any other way, by Escape or by losing focus, passes Nothing instead. Both
' paths share the _finish flag, so the handler is called at most once.
Option Strict Off
Imports C1.Win.C1FlexGrid

''' <summary>
''' DropGridDlg
''' </summary>
Public Class DropGridDlg
    Inherits System.Windows.Forms.Form
    Implements System.ComponentModel.ISupportInitialize

    Private _selectedRow As DataRow
    ''' <summary>
    ''' Receives the picked DataRow, or Nothing when the form closes without a pick.
    ''' </summary>
    Private _handler As AfterSelectedHandler
    ''' <summary>
    ''' Finished return value
    ''' </summary>
    Private _finish As Boolean

    Public ReadOnly Property SelectedRow() As DataRow
        Get
            Return _selectedRow
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal handler As AfterSelectedHandler, ByVal grid As C1FlexGrid, _
                                ByVal cellRc As Rectangle, ByVal table As DataTable, _
                                ByVal keyCol As Integer, ByVal key As Object)
        _handler = handler
        _finish = False
        _flex = New C1FlexGrid()
        ' BeginInit and EndInit forward to the grid, so _flex must be created before this bracket
        ' opens.
        BeginInit()
        _flex.Dock = DockStyle.Fill
        _flex.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        _flex.SelectionMode = SelectionModeEnum.Row
        _flex.FocusRect = FocusRectEnum.None
        _flex.AllowEditing = False
        _flex.AutoSearch = AutoSearchEnum.FromCursor
        _flex.KeyActionTab = KeyActionEnum.MoveDown
        _flex.TabIndex = 0
        _flex.Font = grid.Font
        ' Font and Styles come from the source grid, so the list looks like the grid it drops
        ' from.
        _flex.Styles = grid.Styles
        EndInit()
        Controls.Add(_flex)

        FormBorderStyle = FormBorderStyle.None
        ' A manual start position lets the Location computed below take effect.
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False

        _flex.DataSource = table.DefaultView
        ' With no fixed column, keyCol counts from the table's first column.
        _flex.Cols.Fixed = 0
        _flex.AutoSizeCols()

        Dim row As Integer
        For row = 1 To _flex.Rows.Count - 1
            ' Row 0 is the header, so the search starts at 1. Equals compares type as well as
            ' value, so an Int64 key of 5 does not match an Int32 cell of 5.
            If (_flex(row, keyCol)).Equals(key) Then
                _flex.Row = row
                Exit For
            End If
        Next

        Dim Width As Integer = 0
        Dim col As Column
        For Each col In _flex.Cols
            ' Captions that begin with an upper- or lowercase letter are hidden. Captions that
            ' begin with a digit or a CJK ideograph stay visible and add to the width.
            If Char.IsUpper(col.Caption(0)) Or Char.IsLower(col.Caption(0)) Then
                col.Visible = False
            Else
                Width += col.WidthDisplay
            End If
        Next
        ' Rows.Count includes the header row. For example, 5 data rows 20 pixels high give 6 × 20
        ' = 120, and the client area becomes 122 high.
        Dim Height As Integer = _flex.Rows.Count * (_flex.Rows(0)).HeightDisplay

        Dim cellRc2 As Drawing.Rectangle
        cellRc2 = grid.RectangleToScreen(cellRc)
        ' cellRc is converted from grid to screen coordinates. On a screen 1024 high with Height
        ' 120, a cell ending at 900 gets the list below it (1020 < 1024); a cell ending at 950
        ' gets it above, with its bottom edge meeting the cell's top.
        If (cellRc2.Bottom + Height) < Screen.PrimaryScreen.Bounds.Height Then
            Me.Location = New Point(cellRc2.Left, cellRc2.Bottom)
        Else
            Me.Location = New Point(cellRc2.Left, cellRc2.Top - Height - 2)
        End If

        'Set size
        Me.ClientSize = New Size(Width + 2, Height + 2)
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        _flex.BeginInit()
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        _flex.EndInit()
    End Sub

    ''' <summary>
    ''' Losing focus closes the form as a cancel unless a row was already accepted.
    ''' </summary>
    Private Sub CloseMe(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave, Me.Deactivate
        Me.Close()
    End Sub

    Private Sub _flex_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flex.Click
        Accept()
    End Sub

    Private Sub _flex_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _flex.KeyDown
        Select Case e.KeyCode
            Case Keys.Down
                ' With no current row and at least one data row, the cursor is put on row 0 before
                ' the grid handles the key itself.
                If _flex.Row < 0 And _flex.Rows.Count > 1 Then
                    _flex.Row = 0
                End If

            Case Keys.Right
                e.Handled = True
                Accept()
            Case Keys.Tab
            Case Keys.Enter
            Case Keys.Left
            Case Keys.Escape
                e.Handled = True
                ' Clearing the current row and closing leaves _finish False, so the Closed handler
                ' reports Nothing.
                _flex.Row = -1
                Me.Close()
        End Select
    End Sub

    Private Sub Accept()
        ' Stops a second report, for example a click that arrives after the Right key has already
        ' accepted.
        If _finish Then Exit Sub
        ' The row under the mouse is taken. Over the header or outside the rows nothing is
        ' picked, so the form closes unfinished and Closed reports Nothing.
        Dim row As Integer = _flex.MouseRow
        If row > 0 AndAlso row < _flex.Rows.Count Then
            _flex.Row = row
            ' The grid row's DataSource is its DataRowView, and the view's Row is the DataRow that
            ' the handler receives.
            _handler.Invoke(CType(_flex.Rows(_flex.Row).DataSource, DataRowView).Row)
            _finish = True
        End If
        Me.Close()
    End Sub

    Private Sub _flex_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _flex.MouseMove
        ' The current row follows the pointer, so the highlighted row is the one that a click or
        ' Right picks. The header and the space below the rows are ignored.
        Dim row As Integer = _flex.MouseRow
        If row > 0 AndAlso row < _flex.Rows.Count Then
            _flex.Row = row
        End If
    End Sub

    ''' <summary>
    ''' Only a close without a pick reports Nothing.
    ''' </summary>
    Private Sub DropGridDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Skipped once Accept has reported a row; otherwise the handler learns of the cancel once.
        If _finish Then Exit Sub
        _handler.Invoke(Nothing)
        _finish = True
    End Sub
End Class
