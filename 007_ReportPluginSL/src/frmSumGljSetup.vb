' Edits a setup string that groups items into summary categories for a report. loadSet parses the
' string into the c1Sort grid, one row per category holding a name, a unit and codes joined by
' "*". It also switches on the grid-loading methods. Each time the current category changes,
' loadGlj fills c1Detail from the PR_Report_SelGLj procedure, and selGlj moves that category's
' items from c1Detail into c1Sel. Double-clicks move items between the two grids and rewrite the
' category's code list, btnOK writes every category back into strSetup, and BtnAddModel_Click
' builds a default set of categories from the database.
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer

Public Class frmSumGljSetup
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds the setup string: name|unit|codes rows joined by "&amp;", then "#" and the show-print
    ''' flag. loadSet stores the incoming text here, and btnOK_Click replaces it with the edited
    ''' result.
    ''' </summary>
    Public strSetup As String
    ''' <summary>
    ''' Connection kept by loadSet and reused by every query on the form.
    ''' </summary>
    Dim c As SqlConnection

    ''' <summary>
    ''' Passed as the third procedure argument. In BtnAddModel_Click it also picks the source of the
    ''' default categories: the procedure when it is 1, the PriceMaterial table otherwise.
    ''' </summary>
    Public lx As Int16
    Public txtGlj As String
    Private Sub frmSumGljSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblDetail.Text = txtGlj
        ' A value holding only the flag part, or nothing at all, means no categories were saved,
        ' so a default set is built at once.
        If strSetup.ToUpper = "#FALSE" Or strSetup.ToUpper = "#TRUE" Or strSetup = "" Then
            BtnAddModel_Click(Nothing, Nothing)

        End If

    End Sub
    Private Sub setSelColWith()

    End Sub
    Private Sub setDetailColWith()

    End Sub
    ''' <summary>
    ''' Appends one c1Sort row for each "&amp;"-separated piece that splits into exactly three "|"
    ''' parts, and ignores the other pieces. For example, "Steel|t|A01*A02&amp;Cement|t|B01#True"
    ''' gives two rows and checks ckbShowPrint. Rows are appended rather than replaced.
    ''' </summary>
    Public Function loadSet(ByVal con As SqlConnection, ByVal op As String)
        Try
            Dim sep() As String
            Dim sep1() As String
            Dim i As Int16
            c = con
            strSetup = op
            sep1 = Split(op, "#")
            If sep1.Length > 1 Then
                sep = Split(sep1(0), "&")
                ' The text after "#" is converted to Boolean, so it must read True or False as
                ' btnOK_Click writes it. A failed conversion jumps to the Catch before any row is
                ' added.
                ckbShowPrint.Checked = sep1(1)
            Else
                sep = Split(op, "&")
            End If
            For i = 0 To UBound(sep)
                Dim temp() As String
                temp = sep(i).Split("|"c)
                If UBound(temp) = 2 Then
                    With c1Sort
                        .Rows.Count = .Rows.Count + 1
                        .SetData(.Rows.Count - 1, 0, temp(0) & "")
                        .SetData(.Rows.Count - 1, 1, temp(1) & "")
                        .SetData(.Rows.Count - 1, 2, temp(2) & "")
                    End With
                End If
            Next
        Catch ex As Exception

        End Try
        ' Set even when parsing failed. Until this point loadGlj and selGlj return without doing
        ' anything.
        NotLoad = True
        ' Moving to -1 first makes the move to the last row a real change. AfterRowColChange then
        ' runs and loads the grids for that category, even if that row was already current.
        c1Sort.Row = -1
        c1Sort.Row = c1Sort.Rows.Count - 1
    End Function
    Private NotLoad As Boolean
    Public Function loadGlj()
        If NotLoad = False Then Exit Function
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim sql As String
            Dim dt As DataTable
            Dim i As Int32
            ' The search key goes in as a parameter, then the chkDj flag, lx and the main-material
            ' flag as literals. For example, chkDj checked, lx 1 and main material unchecked give
            ' "exec PR_Report_SelGLj  @key,1,1,0".
            sql = "exec PR_Report_SelGLj  @key"
            If chkDj.Checked Then
                sql = sql & ",1"
            Else
                sql = sql & ",0"
            End If
            sql = sql & "," & lx.ToString
            If ckbMainMaterial.Checked Then
                sql = sql & ",1"
            Else
                sql = sql & ",0"
            End If
            dt = SqlHelper.ExecuteDataset(c, CommandType.Text, sql, New SqlParameter("@key", txtKey.Text)).Tables(0)
            With c1Detail
                .AllowEditing = False
                .DataSource = dt
                ' Column 0 is hidden. Column 1 holds the code that is matched against the codes
                ' stored in c1Sort.
                .Cols(0).Width = 0
                .Cols(1).Width = 100
                .Cols(2).Width = 180
                .Cols(3).Width = 50
                ' c1Sel copies c1Detail's column count, header row and widths, so rows can be
                ' copied cell by cell between the two grids.
                c1Sel.Cols.Count = .Cols.Count
                For i = 0 To .Cols.Count - 1
                    c1Sel.SetData(0, i, .GetData(0, i))
                    c1Sel.Cols(i).Width = .Cols(i).Width
                Next
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        setDetailColWith()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Function

    ''' <summary>
    ''' Changing either filter reloads the pick list and then moves the current category's items out
    ''' of it again.
    ''' </summary>
    Private Sub chkDj_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDj.CheckedChanged, ckbMainMaterial.CheckedChanged

        loadGlj()
        selGlj()
    End Sub

    Private Sub c1Sort_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles c1Sort.AfterRowColChange
        With c1Sort
            If .Row >= 0 Then
                lblGlj.Text = "【" & .GetData(.Row, 0) & "】人材机列表："
            Else
                lblGlj.Text = ""
            End If
        End With

        ' Clearing the key first makes the query run with an empty key. selGlj must run after
        ' loadGlj because it takes its rows from the freshly loaded c1Detail.
        txtKey.Text = ""
        loadGlj()
        selGlj()
    End Sub

    Public Sub selGlj()
        If NotLoad = False Then Exit Sub
        Try
            Dim sep() As String
            Dim i As Int16
            Dim s As String
            Dim b As Int16
            Dim j As Int32
            ' Keeps only c1Sel's header row before refilling it.
            c1Sel.Rows.Count = 1
            With c1Sort
                If .Row >= 0 Then
                    ' Setting combUnit.Text fires setUnit, which writes the same unit back into
                    ' the row.
                    combUnit.Text = .GetData(.Row, 1)
                    ' Column 2 holds the codes joined by "*". For example, "A01*A02" moves the
                    ' first c1Detail row with code A01 and the first with code A02 into c1Sel and
                    ' removes them from c1Detail. Codes that are not in the pick list are skipped.
                    sep = Trim(.GetData(.Row, 2) & "").Split("*"c)
                    For i = 0 To UBound(sep)
                        s = sep(i)
                        With c1Detail
                            For b = 1 To .Rows.Count - 1
                                If .GetData(b, 1) = s Then
                                    c1Sel.Rows.Add()
                                    For j = 0 To .Cols.Count - 1
                                        c1Sel.SetData(c1Sel.Rows.Count - 1, j, .GetData(b, j))
                                    Next
                                    ' Exit For follows the removal, so the loop never reads the
                                    ' shifted rows.
                                    .RemoveItem(b)
                                    Exit For
                                End If
                            Next
                        End With
                    Next
                End If
            End With
        Catch ex As Exception

        End Try
        setSelColWith()
    End Sub

    Private Sub c1Sort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Sort.Click

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub

    Private Sub btnNew_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            c1Sort.Rows.Count = c1Sort.Rows.Count + 1
        Catch ex As Exception

        End Try

    End Sub

    Private Sub c1Detail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles c1Detail.AfterEdit

    End Sub

    ''' <summary>
    ''' Writes every c1Sort row, starting at row 0, as name|unit|codes. The leading "&amp;" is
    ''' removed and "#" plus True or False is appended, so two rows give e.g.
    ''' "Steel|t|A01&amp;Cement|m3|B01#False". With no rows the result is "#False".
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim op As String
        op = ""
        Try
            Dim i As Int16
            With c1Sort
                For i = 0 To .Rows.Count - 1
                    op = op & "&" & .GetData(i, 0) & "|" & .GetData(i, 1) & "|" & .GetData(i, 2)
                Next
                If Not op.Equals("") Then
                    op = Microsoft.VisualBasic.Right(op, op.Length - 1)
                End If
            End With
        Catch ex As Exception

        End Try
        Me.strSetup = op & "#" & Me.ckbShowPrint.Checked.ToString

    End Sub

    Private Sub combUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub combUnit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub
    ''' <summary>
    ''' Copies the combo text into the unit column of the current category. Both combo events call
    ''' it.
    ''' </summary>
    Public Sub setUnit()
        With c1Sort
            If .Row >= 0 Then
                .SetData(.Row, 1, combUnit.Text & "", True)
            End If
        End With

    End Sub
    Private Sub combUnit_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combUnit.SelectedIndexChanged


        setUnit()
    End Sub

    Private Sub combUnit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combUnit.TextChanged
        setUnit()
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        With c1Sort
            If .Row >= 0 Then
                .RemoveItem(.Row)
            End If
        End With
    End Sub

    Private Sub txtKey_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKey.TextChanged
        ' Only the pick list is reloaded here. The rows in c1Sel are left as they are, and their
        ' items are dropped from the reloaded pick list.
        loadGlj()
        Dim b As Int32
        Dim j As Int32
        ' Walking from the bottom keeps row numbers valid after RemoveItem. Row 0 is the header,
        ' so the loops start at 1.
        For b = c1Detail.Rows.Count - 1 To 1 Step -1
            For j = 1 To c1Sel.Rows.Count - 1
                If Trim(c1Detail.GetData(b, 1) & "") = Trim(c1Sel.GetData(j, 1) & "") Then
                    c1Detail.RemoveItem(b)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Moves the current pick-list row into c1Sel, then rebuilds the category's code list from
    ''' every c1Sel row; for example, codes A01 and A02 give "A01*A02".
    ''' </summary>
    Private Sub c1Detail_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Detail.DoubleClick, btnC1Sel.Click
        Dim str As String
        str = ""
        Try
            Dim i As Int32
            Dim b As Int16
            With c1Detail
                ' Row 0 is the header and -1 means no row, so nothing is moved.
                If .Row < 1 Then Exit Sub
                c1Sel.Rows.Add()
                For i = 0 To .Cols.Count - 1
                    c1Sel.SetData(c1Sel.Rows.Count - 1, i, .GetData(.Row, i))
                Next
                .RemoveItem(.Row)
            End With
            With c1Sel
                For b = 1 To .Rows.Count - 1
                    str = str & "*" & Trim(.GetData(b, 1) & "")
                Next
            End With
            If Not str.Equals("") Then
                str = Microsoft.VisualBasic.Right(str, str.Length - 1)
            End If
            With c1Sort
                ' The string goes into column 2 of the current category, which selGlj and
                ' btnOK_Click read.
                .SetData(.Row, 2, str, True)
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnC1Del_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnC1Del.Click

    End Sub

    ''' <summary>
    ''' Removes the current c1Sel row and rewrites the category's code list from the remaining rows.
    ''' The removed item is not put back into c1Detail until the pick list is reloaded. Removing the
    ''' last item stores an empty string.
    ''' </summary>
    Private Sub c1Sel_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Sel.DoubleClick, btnC1Del.Click
        Dim i As Int16
        Try
            Dim str As String
            str = ""
            With c1Sel
                If .Row > 0 Then
                    .RemoveItem(.Row)
                End If
                For i = 1 To .Rows.Count - 1
                    str = str & "*" & Trim(.GetData(i, 1) & "")
                Next
            End With
            If Not str.Equals("") Then
                str = Microsoft.VisualBasic.Right(str, str.Length - 1) & ""
            End If
            With c1Sort
                .SetData(.Row, 2, str, True)
            End With
        Catch ex As Exception

        End Try

    End Sub

    Private Sub c1Sel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Sel.Click

    End Sub

    Private Sub c1Detail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Detail.Click

    End Sub

    ''' <summary>
    ''' Builds default categories. After confirmation it clears c1Sort, then turns each qualifying
    ''' item into a category named after the item, with the item's own code as the only code, and
    ''' passes the result to loadSet.
    ''' </summary>
    Private Sub BtnAddModel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAddModel.Click
        Dim tb As DataTable
        Dim sql As String
        sql = "exec PR_Report_SelGLj  @key"
        If chkDj.Checked Then
            sql = sql & ",1"
        Else
            sql = sql & ",0"
        End If
        sql = sql & "," & lx.ToString
        If ckbMainMaterial.Checked Then
            sql = sql & ",1"
        Else
            sql = sql & ",0"
        End If
        tb = SqlHelper.ExecuteDataset(c, CommandType.Text, sql, New SqlParameter("@key", txtKey.Text)).Tables(0)
        If c1Sort.Rows.Count >= 1 Then
            If DialogResult.OK = MessageBox.Show("已经存在人材机汇总分类,是否重新加载?", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) Then
                Dim i As Int32
                With c1Sort
                    ' Removing from the last row down keeps the indexes valid.
                    For i = .Rows.Count - 1 To 0 Step -1
                        .RemoveItem(i)
                    Next
                End With
            Else
                Exit Sub
            End If
        End If
        Dim op As String
        op = ""
        ' When lx is 1, the procedure result is used, reading its unit, name and code columns.
        ' Items whose unit is one of the three listed units are skipped.
        If lx = 1 Then
            Dim unit As String
            Dim n As Int32
            For n = 0 To tb.Rows.Count - 1
                unit = Trim(tb.Rows(n)("单位") & "")
                If Not (unit.Equals("元") Or unit.Equals("%") Or unit.Equals("元/人.年")) Then
                    ' Any "#" is removed from the name because "#" separates the flag in the setup
                    ' string.
                    op = op & "&" & Trim(tb.Rows(n)("名称") & "").Replace("#", "") & "|" & unit & "|" & Trim(tb.Rows(n)("代号") & "")
                End If
            Next
            If Not op.Equals("") Then
                op = Microsoft.VisualBasic.Right(op, op.Length - 1)
            End If
            ' op has no "#" part, so loadSet leaves ckbShowPrint as it is.
            loadSet(c, op)
        Else
            Dim tb1 As DataTable
            Dim sql1 As String
            ' Any other lx value takes main materials from the PriceMaterial table instead and
            ' skips the two listed units.
            sql1 = "select gljcode  ,name, unit ,price from dbo.PriceMaterial where IsMainMaterial=1"
            tb1 = SqlHelper.ExecuteDataset(c, CommandType.Text, sql1).Tables(0)
            Dim unit As String
            Dim n As Int32
            For n = 0 To tb1.Rows.Count - 1
                unit = Trim(tb1.Rows(n)("unit") & "")
                If Not (unit.Equals("元") Or unit.Equals("%")) Then
                    op = op & "&" & Trim(tb1.Rows(n)("name") & "").Replace("#", "") & "|" & unit & "|" & Trim(tb1.Rows(n)("gljcode") & "")
                End If
            Next
            If Not op.Equals("") Then
                op = Microsoft.VisualBasic.Right(op, op.Length - 1)
            End If
            loadSet(c, op)
        End If
    End Sub
End Class
