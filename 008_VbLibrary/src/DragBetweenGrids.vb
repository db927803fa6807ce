' Lets the user drag a block of selected rows from one C1FlexGrid onto a row of another, then
' passes the result to a callback supplied by the caller; no data is moved here. The constructor
' wires mouse and selection events on the source grid and drag events on the target grid. A
' left-button press on the row header of a selected row arms a drag; MouseDown then records the
' selected row range and runs DoDragDrop. While the pointer is over the target, DragOver
' highlights the hovered row and picks Copy or Move, and on drop the filled DragInfo goes to the
' AfterDragDrop delegate. The shared flags are reset after each drag, mouse-up or drag-leave.
Imports C1.Win.C1FlexGrid
Public Class DragBetweenGrids
    Private Const DragStyle As String = "DragTo"

    Public Delegate Sub AfterDragDrop(ByVal dragInfo As DragInfo)
    ''' <summary>
    ''' Shared across all instances, so each instance gets its own data-format key. A target accepts
    ''' only data stored under its own instance's key, so separate grid pairs on one form do not
    ''' accept each other's drags.
    ''' </summary>
    Private Shared m_iKey As Integer = 0
    Private m_Key As String

    ''' <summary>
    ''' Set by DragOver when both the payload and the hovered row are acceptable; DragDrop ignores
    ''' the drop unless it is True.
    ''' </summary>
    Private m_CandDrop As Boolean
    Private m_AfterDragDrop As AfterDragDrop
    Private m_DragInfo As DragInfo
    Private m_From, m_To As C1FlexGrid
    ''' <summary>
    ''' These four flags track a single left-button press. CanDrag arms a drag, and BeginDrag keeps
    ''' MouseDown from starting a second DoDragDrop while one is running.
    ''' </summary>
    Private HaveBeforeChange As Boolean
    Private HaveMouseDown As Boolean
    Private CanDrag As Boolean
    Private BeginDrag As Boolean
    ''' <summary>
    ''' The first and last visible scrollable columns of the source grid, captured once in the
    ''' constructor. They decide whether a cell-range selection covers whole rows, and columns shown
    ''' or hidden later are not picked up.
    ''' </summary>
    Private m_VisualLeft As Integer
    Private m_VisualRight As Integer

    ''' <summary>
    ''' A value of -1, or any value below Rows.Fixed, means no row is highlighted.
    ''' </summary>
    Private RowStyle As Integer = -1  '记录属性已设置风格的行

    ''' <summary>
    ''' RowFirst and RowLast are the top and bottom rows of the source selection, and RowTarget is
    ''' the target row under the pointer at drop. DropStyle is Copy or Move, and Grid is the source
    ''' grid.
    ''' </summary>
    Public Structure DragInfo
        Public RowFirst As Integer
        Public RowLast As Integer
        Public RowTarget As Integer
        Public DropStyle As DragDropEffects
        Public Grid As C1FlexGrid
    End Structure


    Public Sub New(ByVal fromGrid As C1FlexGrid, ByVal toGrid As C1FlexGrid, ByVal dragDrop As AfterDragDrop)
        m_Key = "GridParentSub" + m_iKey.ToString()
        m_iKey = m_iKey + 1
        m_From = fromGrid
        m_To = toGrid
        ' Grid is set once to the source grid, so every callback receives the same grid.
        m_DragInfo.Grid = m_From

        ' The "DragTo" style paints the hovered target row blue while a drag is in progress.
        Dim newStyle As CellStyle = m_To.Styles.Add(DragStyle)
        newStyle.BackColor = Color.Blue

        '调整两个Grid的属性
        m_From.DropMode = DropModeEnum.Manual
        m_To.DropMode = DropModeEnum.Manual

        ' Example: with one fixed column, five columns in all and column 1 hidden, the left scan
        ' stops at 2 and the right scan at 4. If no scrollable column is visible, both values stay
        ' 0.
        For m_Left As Integer = m_From.Cols.Fixed To m_From.Cols.Count - 1
            If m_From.Cols(m_Left).Visible Then
                m_VisualLeft = m_Left
                Exit For
            End If
        Next
        For m_Right As Integer = m_From.Cols.Count - 1 To m_From.Cols.Fixed Step -1
            If m_From.Cols(m_Right).Visible Then
                m_VisualRight = m_Right
                Exit For
            End If
        Next

        AddHandler m_From.MouseDown, AddressOf m_From_MouseDown
        AddHandler m_From.MouseUp, AddressOf m_From_MouseUp
        AddHandler m_From.DragLeave, AddressOf m_From_DragLeave
        AddHandler m_From.BeforeSelChange, AddressOf m_From_BeforeSelChange
        AddHandler m_To.DragOver, AddressOf m_To_DragOver
        AddHandler m_To.DragDrop, AddressOf m_To_DragDrop
        AddHandler m_To.DragLeave, AddressOf m_To_DragLeave
        m_AfterDragDrop = dragDrop
    End Sub

    ''' <summary>
    ''' True only when the pointer is over the last fixed column (for example column 0 when one
    ''' column is fixed) of a row inside a valid selection. Row and RowRange modes accept any such
    ''' row. Default and CellRange modes also require the selection to span both outermost visible
    ''' columns, which means full visible rows. All other modes refuse.
    ''' </summary>
    Private Function InDragRange() As Boolean
        If m_From.Selection.IsValid Then
            If m_From.MouseCol = m_From.Cols.Fixed - 1 Then
                If m_From.Selection.ContainsRow(m_From.MouseRow) Then
                    Select Case m_From.SelectionMode
                        Case SelectionModeEnum.Row, SelectionModeEnum.RowRange
                            Return True
                        Case SelectionModeEnum.Default, SelectionModeEnum.CellRange
                            Return m_From.Selection.ContainsCol(m_VisualRight) AndAlso m_From.Selection.ContainsCol(m_VisualLeft)
                        Case Else
                            Return False
                    End Select
                End If
            End If
        End If
        Return False
    End Function

    Private Sub ClearDragInfo()
        HaveMouseDown = False
        CanDrag = False
        HaveBeforeChange = False
        BeginDrag = False
    End Sub

    Private Sub m_From_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            HaveMouseDown = True
            ' When BeforeSelChange has already run for this press it has made the decision, so the
            ' range test is repeated only when it has not.
            If Not HaveBeforeChange Then
                If InDragRange() Then CanDrag = True
            End If
            If CanDrag And Not BeginDrag Then
                BeginDrag = True

                m_DragInfo.RowFirst = m_From.Selection.TopRow
                m_DragInfo.RowLast = m_From.Selection.BottomRow

                ' The payload is this instance, stored under its unique key; the target checks
                ' only whether the key is present.
                Dim m_data As New DataObject(m_Key, Me)

                ' DoDragDrop blocks until the drop or cancel completes, so the flags are cleared
                ' afterwards, ready for the next press.
                m_From.DoDragDrop(m_data, DragDropEffects.Copy Or DragDropEffects.Move)
                ClearDragInfo()
            End If
        End If
    End Sub


    Private Sub m_From_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ClearDragInfo()
    End Sub

    ''' <summary>
    ''' When a left-button press lands on the header of an already selected block, the selection
    ''' change is cancelled so the block stays selected and MouseDown can start the drag. Once
    ''' CanDrag is set, every further selection change during that press is cancelled.
    ''' </summary>
    Private Sub m_From_BeforeSelChange(ByVal sender As Object, ByVal e As RangeEventArgs)
        If Control.MouseButtons = MouseButtons.Left Then
            HaveBeforeChange = True
            If CanDrag Then
                e.Cancel = True
            Else
                If Not HaveMouseDown Then
                    If InDragRange() Then e.Cancel = True : CanDrag = True
                End If
            End If
        End If
    End Sub

    Private Sub m_From_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        ClearDragInfo()
    End Sub

    Private Sub m_To_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim tempMouseRow As Integer = m_To.MouseRow
        If e.Data.GetDataPresent(m_Key, True) AndAlso tempMouseRow >= m_To.Rows.Fixed Then
            m_CandDrop = True
            ' Bit 8 of KeyState is the Ctrl key: holding Ctrl gives Copy, otherwise Move.
            If (e.KeyState And 8) <> 0 Then
                e.Effect = DragDropEffects.Copy
                m_DragInfo.DropStyle = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move
                m_DragInfo.DropStyle = DragDropEffects.Move
            End If
            ' The grid repaints only when the hovered row changes. The previous highlight is
            ' cleared first, so at most one row carries the drag style.
            If tempMouseRow <> RowStyle Then
                If RowStyle >= m_To.Rows.Fixed Then
                    m_To.Rows(RowStyle).Style = Nothing
                End If
                RowStyle = tempMouseRow
                m_To.Rows(tempMouseRow).Style = m_To.Styles.Item(DragStyle)
                m_To.Invalidate()
            End If
        Else
            ' The payload is unknown or the pointer is over a fixed row, so the drop is refused
            ' and any highlight is removed.
            m_CandDrop = False
            e.Effect = DragDropEffects.None
            If RowStyle >= m_To.Rows.Fixed Then
                m_To.Rows(RowStyle).Style = Nothing
                RowStyle = -1
                m_To.Invalidate()
            End If
        End If

    End Sub

    Private Sub m_To_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If Not m_CandDrop Then Return

        m_CandDrop = False

        ' The target row is read again from the pointer rather than taken from RowStyle.
        Dim tempMouseRow As Integer = m_To.MouseRow
        If tempMouseRow >= m_To.Rows.Fixed Then
            '移除DragOver中产生的相关行风格
            If RowStyle >= m_To.Rows.Fixed Then
                m_To.Rows(RowStyle).Style = Nothing
                RowStyle = -1
            End If
            m_To.Invalidate()
            m_To.Cursor = Cursors.Default
            m_DragInfo.RowTarget = tempMouseRow
            ' The callback runs synchronously, and the wait cursor stays on the active form until
            ' it returns.
            Form.ActiveForm.Cursor = Cursors.WaitCursor
            m_AfterDragDrop(m_DragInfo)
            Form.ActiveForm.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub m_To_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        m_CandDrop = False
        If RowStyle >= m_To.Rows.Fixed Then
            m_To.Rows(RowStyle).Style = Nothing
            RowStyle = -1
            m_To.Invalidate()
        End If
    End Sub
End Class
