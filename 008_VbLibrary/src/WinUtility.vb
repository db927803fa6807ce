' Shared helpers for WinForms screens built on C1FlexGrid. There are event handlers that grids can
' hook, and recursive walks over a form's controls that restyle grids, menus, tab controls and
' labels. The loaders fill a grid from an open SqlDataReader, writing the data from column 1
' onward after the fixed column. The handlers share m_ActiveGrid, which records the grid last
' activated or clicked. The remaining helpers evaluate and round numbers, swap two variables and
' empty a folder.
Option Explicit On 

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports System.Drawing

Public Class WinUtility

    Public Const FixedColWidth As Integer = 16
    Public Const FeePriceLength As Integer = 2
    Public Const FeeAmountLength As Integer = 3
    ''' <summary>
    ''' This is not a true constant: ChangeGrid replaces it with a random value each time its
    ''' counter passes it.
    ''' </summary>
    Private Shared CHECK_STEP As Integer = 20

#Region "method set colors"

    Public Shared Sub SetGridFace(ByVal grid As C1FlexGrid, Optional ByVal hold As Boolean = True)
    End Sub

    ''' <summary>
    ''' Applies the common grid face first, then draws solid tree lines and hides the header sort
    ''' glyphs.
    ''' </summary>
    Public Shared Sub SetTreeFace(ByVal grid As C1FlexGrid)
        SetGridFace(grid)
        grid.Tree.LineStyle = Drawing2D.DashStyle.Solid
        grid.ShowSort = False
    End Sub

    Public Shared Sub SetGridColor(ByVal g As C1FlexGrid)

    End Sub

    ''' <summary>
    ''' When an item is added, this moves the cursor to the last row so the new record is selected.
    ''' The Rows.Fixed check skips grids that hold only header rows.
    ''' </summary>
    Private Shared Sub AfterBindingRefresh(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        If (e.ListChangedType = System.ComponentModel.ListChangedType.ItemAdded) Then
            Dim g As C1FlexGrid = CType(sender, C1FlexGrid)
            If (g.Rows.Count > g.Rows.Fixed) Then
                g.Row = g.Rows.Count - 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds the grid last activated or clicked on. ActiveGrid and MounseOnGrid set it and
    ''' DisActiveGrid clears it. Because it is Shared, only one grid is tracked for the whole
    ''' application.
    ''' </summary>
    Private Shared m_ActiveGrid As C1FlexGrid

    Private Shared Sub ActiveGrid(ByVal sender As Object, ByVal e As EventArgs)
        m_ActiveGrid = CType(sender, C1FlexGrid)
    End Sub

    Private Shared Sub DisActiveGrid(ByVal sender As Object, ByVal e As EventArgs)
        m_ActiveGrid = Nothing
    End Sub

    ''' <summary>
    ''' Commits any pending cell edit before the view scrolls, so the editor is not left over a cell
    ''' that has moved away.
    ''' </summary>
    Public Shared Sub BeforeScroll(ByVal sender As Object, ByVal e As RangeEventArgs)
        Dim g As C1FlexGrid = CType(sender, C1FlexGrid)
        g.FinishEditing()
    End Sub

    ''' <summary>
    ''' Cancels resizing of the last fixed column only; with one fixed column, that is column 0.
    ''' </summary>
    Public Shared Sub BeforeResizeCol(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)
        Dim g As C1FlexGrid = CType(sender, C1FlexGrid)
        If e.Col = g.Cols.Fixed - 1 Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Counts calls in a static counter shared by every grid hooked to this handler. When the count
    ''' passes CHECK_STEP, a new threshold from 10 to 59 is drawn and ADLL.M is called. The counter
    ''' resets if the result is 0 or ErrorUtility.ParseDllError returns True; any other result ends
    ''' the application. Example: with the starting threshold of 20, the 21st call runs the check.
    ''' </summary>
    Public Shared Sub ChangeGrid(ByVal sender As Object, ByVal e As EventArgs)
        Static s_count As Integer = 0
        s_count += 1
        If s_count > CHECK_STEP Then
            Dim ran As New Random(Date.Now.Millisecond)
            CHECK_STEP = ran.Next(10, 60)
            Dim result As Integer = ADLL.M(Nothing)
            If result = 0 OrElse ErrorUtility.ParseDllError(result) Then
                s_count = 0
                Exit Sub
            Else
                Application.Exit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the clicked grid as active. On a right click inside the current selection, the
    ''' selection is kept. On a data row outside the selection, the cursor moves to that row.
    ''' Anywhere else, such as a fixed row, the mouse-down is cancelled.
    ''' </summary>
    Public Shared Sub MounseOnGrid(ByVal sender As Object, ByVal e As BeforeMouseDownEventArgs)
        m_ActiveGrid = CType(sender, C1FlexGrid)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim g As C1FlexGrid = CType(sender, C1FlexGrid)
            Dim rowindex As Integer = g.MouseRow
            If g.Selection.ContainsRow(rowindex) Then Exit Sub
            If rowindex >= g.Rows.Fixed AndAlso rowindex < g.Rows.Count Then
                g.Row = rowindex
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' For an MDI parent, this recurses into each MDI child and skips the parent's own controls.
    ''' For any other form, it walks the form's top-level controls.
    ''' </summary>
    Public Shared Sub SetAllGridColors(ByVal f As Windows.Forms.Form)
        If f.IsMdiContainer Then
            For Each child As Windows.Forms.Form In f.MdiChildren
                SetAllGridColors(child)
            Next
        Else
            For Each c As Windows.Forms.Control In f.Controls
                SetAllGridColor(c)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search. A grid is styled and its child controls are not visited; any other
    ''' control is searched through its children.
    ''' </summary>
    Private Shared Sub SetAllGridColor(ByVal c As Windows.Forms.Control)

        If TypeOf (c) Is C1FlexGrid Then
            SetGridColor(CType(c, C1FlexGrid))

        Else
            For Each sc As Windows.Forms.Control In c.Controls
                SetAllGridColor(sc)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Restyles each MDI child and then the form itself. Unlike SetAllGridColors, it also processes
    ''' the parent's own controls.
    ''' </summary>
    Public Shared Sub ChangeUI(ByVal f As Form)
        If f.IsMdiContainer Then
            For Each child As Windows.Forms.Form In f.MdiChildren
                ChangeSubUI(child)
            Next
        End If
        ChangeSubUI(f)
    End Sub

    ''' <summary>
    ''' Looks only at the form's direct controls, not nested ones. The first C1MainMenu found gets
    ''' the Office 2003 look on its command holder. The first Crownwood tab control and every Label
    ''' get the shared background color.
    ''' </summary>
    Private Shared Sub ChangeSubUI(ByVal f As System.Windows.Forms.Form)
        Dim holder As C1CommandHolder
        Dim TabControl As Crownwood.Magic.Controls.TabControl
        Dim aformcol As Color
        For Each c As Windows.Forms.Control In f.Controls
            If holder Is Nothing AndAlso TypeOf (c) Is C1MainMenu Then
                holder = CType(c, C1MainMenu).CommandHolder
                If holder IsNot Nothing Then holder.LookAndFeel = C1.Win.C1Command.LookAndFeelEnum.Office2003
            ElseIf TabControl Is Nothing AndAlso TypeOf (c) Is Crownwood.Magic.Controls.TabControl Then
                TabControl = CType(c, Crownwood.Magic.Controls.TabControl)
                If TabControl IsNot Nothing Then
                    ' Major*100+Minor packs the OS version into one number, so 5.1 gives 501 and
                    ' 6.0 gives 600. Versions 5.1 and later get the blue tone; older ones get
                    ' grey.
                    If Environment.OSVersion.Version.Major * 100 + Environment.OSVersion.Version.Minor >= 501 Then 'XP
                        aformcol = Color.FromArgb(255, 150, 180, 228)
                    Else
                        aformcol = Color.FromArgb(255, 191, 191, 191)
                    End If
                    TabControl.BackColor = aformcol
                    TabControl.ButtonInactiveColor = aformcol
                End If
            ElseIf TypeOf (c) Is Windows.Forms.Label Then
                If Environment.OSVersion.Version.Major * 100 + Environment.OSVersion.Version.Minor >= 501 Then 'XP
                    aformcol = Color.FromArgb(255, 150, 180, 228)
                Else
                    aformcol = Color.FromArgb(255, 191, 191, 191)
                End If
                c.BackColor = aformcol
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same direct-child walk as ChangeSubUI, but only captures the menu's command holder
    ''' without restyling it, and leaves labels unchanged.
    ''' </summary>
    Public Shared Sub ChangeUserControlUI(ByVal f As System.Windows.Forms.UserControl)
        Dim holder As C1CommandHolder
        Dim TabControl As Crownwood.Magic.Controls.TabControl
        Dim aformcol As Color
        For Each c As Windows.Forms.Control In f.Controls
            If holder Is Nothing AndAlso TypeOf (c) Is C1MainMenu Then
                holder = CType(c, C1MainMenu).CommandHolder
            ElseIf TabControl Is Nothing AndAlso TypeOf (c) Is Crownwood.Magic.Controls.TabControl Then
                TabControl = CType(c, Crownwood.Magic.Controls.TabControl)
                If TabControl IsNot Nothing Then
                    If Environment.OSVersion.Version.Major * 100 + Environment.OSVersion.Version.Minor >= 501 Then 'XP
                        aformcol = Color.FromArgb(255, 150, 180, 228)
                    Else
                        aformcol = Color.FromArgb(255, 191, 191, 191)
                    End If
                    TabControl.BackColor = aformcol
                    TabControl.ButtonInactiveColor = aformcol
                End If
            End If
        Next
    End Sub
#End Region

#Region "Load Grid"

    ''' <summary>
    ''' Rebuilds the grid from the reader's schema. It keeps one column, adds one column per field
    ''' typed from the schema's DataType, keeps only the first row, and then appends the records.
    ''' captions is indexed by grid column starting at Cols.Fixed, so with one fixed column
    ''' captions(0) is unused and the array needs FieldCount+1 entries. The Finally block closes the
    ''' reader and restores redraw even if loading throws.
    ''' </summary>
    Public Shared Sub LoadGridReader(ByVal grid As C1FlexGrid, ByVal captions() As String, ByVal reader As SqlClient.SqlDataReader)
        grid.Redraw = False
        Try
            Dim schemeTable As DataTable = reader.GetSchemaTable
            grid.Cols.Count = 1
            For Each r As DataRow In schemeTable.Rows
                Dim c As C1.Win.C1FlexGrid.Column = grid.Cols.Add
                c.DataType = CType(r("DataType"), Type)
            Next
            grid.Rows.Count = 1
            Dim index As Integer = 1
            Dim rowvalues(reader.FieldCount - 1) As Object
            Dim row As C1.Win.C1FlexGrid.Row
            While reader.Read
                reader.GetValues(rowvalues)
                ' Puts the record's values into row index starting at column 1, so rows 1, 2, 3
                ' follow reader order.
                row = grid.AddItem(rowvalues, index, 1)
                index += 1
            End While
            For i As Integer = grid.Cols.Fixed To grid.Cols.Count - 1
                grid.Cols.Item(i).Caption = captions(i)
            Next
        Finally
            reader.Close()
            grid.Redraw = True
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the existing columns and replaces only the data rows. The buffer has one slot per
    ''' column after the first, so a grid with 6 columns takes 5 values from each record.
    ''' </summary>
    Public Shared Sub ReLoadGridReader(ByVal grid As C1FlexGrid, ByVal reader As SqlClient.SqlDataReader)
        grid.Redraw = False
        Try
            grid.Rows.Count = 1
            Dim index As Integer = 1
            Dim rowvalues(grid.Cols.Count - 1 - 1) As Object
            Dim row As C1.Win.C1FlexGrid.Row
            While reader.Read
                reader.GetValues(rowvalues)
                row = grid.AddItem(rowvalues, index, 1)
                index += 1
            End While
        Finally
            reader.Close()
            grid.Redraw = True
        End Try
    End Sub

    ''' <summary>
    ''' Loads the grid like LoadGridReader but makes every row a tree node. treeCol and levelCol are
    ''' reader field indexes, so the tree sits in grid column treeCol + 1. Exceptions are swallowed,
    ''' which can leave a partly filled grid, and redraw is not toggled here.
    ''' </summary>
    Public Shared Sub LoadTreeGridReader(ByVal grid As C1FlexGrid, ByVal treeCol As Integer, ByVal levelCol As Integer, ByVal reader As SqlClient.SqlDataReader)
        Try
            Dim schemeTable As DataTable = reader.GetSchemaTable
            grid.Cols.Count = 1

            For Each r As DataRow In schemeTable.Rows
                Dim c As C1.Win.C1FlexGrid.Column = grid.Cols.Add
                c.DataType = CType(r("DataType"), Type)
            Next


            grid.Rows.Count = 1
            grid.Tree.Column = treeCol + 1
            Dim index As Integer = 1
            Dim rowvalues(reader.FieldCount - 1) As Object
            Dim row As C1.Win.C1FlexGrid.Row
            While reader.Read
                reader.GetValues(rowvalues)
                row = grid.AddItem(rowvalues, index, 1)
                row.IsNode = True
                ' Every 4 characters of the levelCol text make one level, starting at 0: length 4
                ' gives level 0 and length 12 gives level 2.
                row.Node.Level = reader.GetString(levelCol).Length \ 4 - 1
                index += 1
            End While
        Catch ex As Exception
        Finally
            reader.Close()
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Evaluates formula through ADLL.C and puts the value, rounded to 4 decimals with banker's
    ''' rounding, into result. A negative value returns False and leaves result unchanged unless
    ''' isRation is set. For example, -1.23456 gives False, or -1.2346 when isRation is set.
    ''' </summary>
    Public Shared Function GetResult(ByVal formula As String, ByRef result As Object, Optional ByVal isRation As Boolean = False) As Boolean
        Dim dllresult As Double = ADLL.C(formula)
        If dllresult < 0 Then
            If isRation Then
                result = Decimal.Round(New Decimal(dllresult), 4)
                Return True
            Else
                Return False
            End If
        Else
            result = Decimal.Round(New Decimal(dllresult), 4)
            Return True
        End If
    End Function

#Region "Delete Files"

    ''' <summary>
    ''' Deletes only the files directly inside dir, not subfolders or the folder itself. A missing
    ''' folder is ignored, and any file whose delete throws is skipped silently.
    ''' </summary>
    Public Shared Sub ClearFiles(ByVal dir As String)
        If IO.Directory.Exists(dir) Then
            Dim files() As String
            files = IO.Directory.GetFiles(dir)

            Dim i As Integer
            For i = 0 To files.Length - 1
                Try
                    IO.File.Delete(files(i))
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

#End Region

#Region "ExchangeValues,RoundEx"
    ''' <summary>
    ''' Swaps the caller's two variables in place through ByRef.
    ''' </summary>
    Public Shared Sub ExchangeValues(ByRef o1 As Object, ByRef o2 As Object)
        Dim tempSwap As Object
        tempSwap = o1
        o1 = o2
        o2 = tempSwap
    End Sub

    ''' <summary>
    ''' Rounds by formatting with digNum zero placeholders and parsing the text back. Custom formats
    ''' round halves away from zero, so 2.345 with 2 digits gives 2.35.
    ''' </summary>
    Public Shared Function RoundEx(ByVal d As Decimal, ByVal digNum As Integer) As Decimal
        Dim r As Decimal
        r = Convert.ToDecimal(d.ToString("0." & New String("0"c, digNum)))
        Return r
    End Function
#End Region
End Class
