' Runs a setup dialog for a summary report. The setup is a list of named categories, each with a
' unit and a "*"-joined list of item codes, plus a print flag. loadSet parses the stored setup
' string into the c1Sort grid, and choosing a row fills c1Detail with items from the database and
' moves that row's codes into c1Sel. Double-clicks move items between c1Detail and c1Sel and
' rewrite the row's code list. btnOK writes the grid back into strSetup in the same format that
' loadSet reads.
Imports VbLibrary.DataLayer
Imports LordaTor
Imports VbLibrary
Imports System.Data.SqlClient

Public Class frmSumGljSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the setup string: it is set from the op argument of loadSet and rebuilt by btnOK in
    ''' the form "name|unit|codes&amp;name|unit|codes#True".
    ''' </summary>
    Public strSetup As String

    Dim c As SqlConnection

    ''' <summary>
    ''' Picks the query in loadGlj: 4 uses resource queries, 8 and 16 use direct selects, and any
    ''' other value is passed to the stored procedure. A value of 4 also enables the "其他材料" checks.
    ''' </summary>
    Public lx As Short
    Public txtGlj As String
    ''' <summary>
    ''' Stays False until loadSet finishes, so loadGlj and selGlj do nothing on events raised before
    ''' the connection and rows are in place.
    ''' </summary>
    Dim NotLoad As Boolean

    Private Sub frmSumGljSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblDetail.Text = txtGlj
    End Sub

    Private Sub setSelColWith()
    End Sub

    Private Sub setDetailColWith()
    End Sub

    ''' <summary>
    ''' Example: "A|t|c1*c2&amp;B|kg|#True" gives row A with codes c1*c2, row B with no codes, and
    ''' checks ckbShowPrint. Without "#", the whole string is treated as rows.
    ''' </summary>
    Public Function loadSet(ByVal con As SqlConnection, ByVal op As String)
        Try
            c = con
            strSetup = op
            Dim st2() As String = Split(op, "#")
            Dim st() As String
            If st2.Length > 1 Then
                st = Split(st2(0), "&")
                ckbShowPrint.Checked = CBool(st2(1))
            Else
                st = Split(op, "&")
            End If
            Dim i As Short
            Dim f() As String
            For i = 0 To UBound(st)
                f = st(i).Split("|")
                ' Only entries with exactly three "|" fields become rows, so an empty op or a
                ' malformed entry adds nothing.
                If UBound(f) = 2 Then
                    With c1Sort
                        .Rows.Count += 1
                        .SetData(.Rows.Count - 1, 0, f(0) & "")
                        .SetData(.Rows.Count - 1, 1, f(1) & "")
                        .SetData(.Rows.Count - 1, 2, f(2) & "")
                    End With
                End If
            Next
        Catch ex As Exception
        End Try
        NotLoad = True
        ' Setting Row to -1 first means the row really changes, so AfterRowColChange fires for the
        ' last row and loads its detail and selection lists.
        c1Sort.Row = -1
        c1Sort.Row = c1Sort.Rows.Count - 1
    End Function

    Public Function loadGlj()
        If Not NotLoad Then Exit Function

        Cursor.Current = Cursors.WaitCursor

        Try
            Dim da As DataTable

            Dim st As String = ""
            ' Single quotes are doubled because the key is placed inside quoted SQL literals
            ' below.
            Dim key As String = txtKey.Text.Replace("'", "''")
            If lx = 4 Then
                If chkDj.Checked Then
                    st = Resource.Items("20110507_ReportSumgljAllGratethenZero", key)
                Else
                    st = Resource.Items("20110507_ReportSumgljAll", key)
                End If
            ElseIf lx = 8 Then '主要材料

                If (chkDj.Checked) Then
                    st = String.Format("select 0 as 选中, gljcode 代号,name 名称,unit 单位,price 单价 from dbo.PriceMaterial  where  isMainMaterial=1   and Price>0 and  (gljcode  like '%{0}%' or name  like     '%{0}%'   or spell     like '%{0}%' ) or gljcode in('c110010','c110020','c110030')  ", key)

                Else
                    st = String.Format("select 0 as 选中, gljcode 代号,name 名称,unit 单位,price 单价 from dbo.PriceMaterial  where  isMainMaterial=1    and  (gljcode  like '%{0}%' or name  like     '%{0}%'   or spell     like '%{0}%' ) or gljcode in('c110010','c110020','c110030') ", key)
                End If
            ElseIf lx = 16 Then
                If (chkDj.Checked) Then
                    st = String.Format("select 0 as 选中, gljcode 代号,name 名称,unit 单位,price 单价 from dbo.PriceMaterial  where  isMainMaterial=0   and Price>0 and  (gljcode  like '%{0}%' or name  like     '%{0}%'   or spell     like '%{0}%' )", key)

                Else
                    st = String.Format("select 0 as 选中, gljcode 代号,name 名称,unit 单位,price 单价 from dbo.PriceMaterial  where  isMainMaterial=0    and  (gljcode  like '%{0}%' or name  like     '%{0}%'   or spell     like '%{0}%' )", key)
                End If
            Else
                ' Builds a call such as exec PR_Report_SelGLj 'key',1,2, where the middle argument
                ' is 1 when chkDj is checked and 0 otherwise.
                st = "exec PR_Report_SelGLj  '" & key & "'"
                If chkDj.Checked Then
                    st = st & ",1"
                Else
                    st = st & ",0"
                End If
                st = st & "," & lx.ToString
            End If

            da = SqlHelper.ExecuteDataset(c, CommandType.Text, st).Tables(0)
            With c1Detail
                .AllowEditing = False
                .DataSource = da
                ' Column 0 is hidden; in the lx 8 and 16 queries it is the constant 0 column.
                .Cols(0).Width = 0
                .Cols(1).Width = 100
                .Cols(2).Width = 180
                .Cols(3).Width = 50

                ' c1Sel is given the same columns and header as c1Detail, because rows are later
                ' copied across cell by cell by index.
                c1Sel.Cols.Count = .Cols.Count
                Dim i As Integer
                For i = 0 To .Cols.Count - 1
                    c1Sel.SetData(0, i, .GetData(0, i))
                    c1Sel.Cols(i).Width = .Cols(i).Width
                Next
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        setDetailColWith()
        Cursor.Current = Cursors.Default
    End Function

    Private Sub chkDj_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDj.CheckedChanged
        loadGlj()
        selGlj()
    End Sub

    Private Sub c1Sort_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles c1Sort.AfterRowColChange
        With c1Sort
            If .Row >= 0 Then
                lblGlj.Text = "【" & .GetData(.Row, 0) & "】人材机列表："
                If lx = 4 Then
                    If .GetData(.Row, 0) & "" = "其他材料" Then
                        lblGlj.Text = "【其他材料】 不需要添加明细！"
                        lblGlj.BackColor = Color.Red
                    Else
                        lblGlj.BackColor = System.Windows.Forms.Control.DefaultBackColor
                    End If
                End If
            End If
        End With

        ' Clearing the key resets the filter. If the text actually changes, txtKey_TextChanged
        ' reloads as well.
        txtKey.Text = ""
        loadGlj()
        selGlj()
    End Sub

    ''' <summary>
    ''' Rebuilds c1Sel for the current c1Sort row from its "*" code list. Each matched code is moved
    ''' out of c1Detail, so it appears in only one of the two lists. Codes not present in the
    ''' freshly loaded c1Detail, for example because the key or price filter excluded them, do not
    ''' appear in c1Sel.
    ''' </summary>
    Sub selGlj()
        If Not NotLoad Then Exit Sub

        Try

            ' Keeps only the header row.
            c1Sel.Rows.Count = 1
            Dim i As Short


            With c1Sort
                If .Row >= 0 Then
                    ' Setting the combo text fires its TextChanged, which writes the same unit
                    ' back through setUnit.
                    combUnit.Text = .GetData(.Row, 1)

                    ' An empty code cell splits into one empty string, which matches only a detail
                    ' row whose code is empty.
                    Dim st() As String = Trim(.GetData(.Row, 2) & "").Split("*")
                    Dim j As Short

                    With c1Detail
                        For i = 0 To UBound(st)
                            For j = 1 To .Rows.Count - 1
                                If .GetData(j, 1) = st(i) Then
                                    c1Sel.Rows.Add()
                                    Dim x As Integer
                                    For x = 0 To .Cols.Count - 1
                                        c1Sel.SetData(c1Sel.Rows.Count - 1, x, .GetData(j, x))
                                    Next
                                    .RemoveItem(j)

                                    ' Only the first matching row is moved per code. Leaving the
                                    ' loop right after RemoveItem avoids stepping over shifted
                                    ' rows.
                                    Exit For
                                End If
                            Next
                        Next
                    End With
                End If
            End With
        Catch ex As Exception
        End Try
        setSelColWith()
    End Sub

    Private Sub c1Sort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Sort.Click

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub

    Private Sub btnNew_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            c1Sort.Rows.Count += 1
        Catch ex As Exception

        End Try
    End Sub

    Private Sub c1Detail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles c1Detail.AfterEdit

    End Sub

    ''' <summary>
    ''' Serializes every c1Sort row from index 0 into "&amp;"-joined triples, then appends "#" and
    ''' the print flag.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim st As String = ""

        Dim hasNotSubItem As Boolean = False
        Try
            Dim i As Short
            With c1Sort
                For i = 0 To .Rows.Count - 1
                    st = st & "&" & .GetData(i, 0) & "|" & .GetData(i, 1) & "|" & .GetData(i, 2)
                    If CStr(.GetData(i, 0)) & "" = "其他材料" Then
                        hasNotSubItem = True
                    End If

                Next
                If Not st.Equals("") Then
                    ' Drops the leading "&", for example "&A|t|c1" (7 characters) becomes the
                    ' right 6, "A|t|c1".
                    st = Microsoft.VisualBasic.Right(st, st.Length - 1)
                End If
            End With
        Catch ex As Exception
        End Try
        Me.strSetup = st & "#" & ckbShowPrint.Checked.ToString()

        ' With lx = 4 the dialog stays open until some row's name is "其他材料"; strSetup is already
        ' updated either way.
        If Me.lx = 4 Then
            If Not hasNotSubItem Then
                MessageBox.Show("该报表需要在类型中增加【其他材料】项！")
            Else
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub combUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub combUnit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub

    Sub setUnit()
        With c1Sort
            If .Row >= 0 Then
                ' Writes the combo text into the current row's unit column. It is called from both
                ' SelectedIndexChanged and TextChanged, so typing also updates it.
                .SetData(.Row, 1, combUnit.Text & "", True)
            End If
        End With
    End Sub

    Private Sub combUnit_SelectedIndexChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles combUnit.SelectedIndexChanged
        setUnit()
    End Sub

    Private Sub combUnit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles combUnit.TextChanged
        setUnit()
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        With c1Sort
            If .Row >= 0 Then
                .RemoveItem(.Row)
            End If
        End With
    End Sub

    Private Sub txtKey_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKey.TextChanged
        loadGlj()
        ' Items already in c1Sel are taken out of the reloaded list, so they cannot be picked twice.
        For b As Integer = c1Detail.Rows.Count - 1 To 1 Step -1
            For j As Integer = 1 To c1Sel.Rows.Count - 1
                If Trim(c1Detail.GetData(b, 1) & "") = Trim(c1Sel.GetData(j, 1) & "") Then
                    c1Detail.RemoveItem(b)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Also handles btnC1Sel. It moves the current c1Detail row into c1Sel and then rewrites the
    ''' current c1Sort row's code list from every c1Sel row.
    ''' </summary>
    Private Sub c1Detail_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Detail.DoubleClick, btnC1Sel.Click
        Dim st As String = ""
        Try
            Dim i As Integer
            Dim j As Short
            With c1Detail
                ' Does nothing when the cursor is on a fixed header row.
                If .Row < .Rows.Fixed Then Exit Sub
                c1Sel.Rows.Add()
                For i = 0 To .Cols.Count - 1
                    c1Sel.SetData(c1Sel.Rows.Count - 1, i, .GetData(.Row, i))
                Next
                .RemoveItem(.Row)
            End With
            With c1Sel
                For j = 1 To .Rows.Count - 1
                    st = st & "*" & Trim(.GetData(j, 1) & "")
                Next
            End With
            If Not st.Equals("") Then
                st = Microsoft.VisualBasic.Right(st, st.Length - 1)
            End If

            ' The stored list is rebuilt only from what c1Sel holds, for example rows c1 and c2
            ' give "c1*c2".
            With c1Sort
                .SetData(.Row, 2, st, True)
            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnC1Del_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnC1Del.Click

    End Sub

    ''' <summary>
    ''' Also handles btnC1Del. It removes the current c1Sel row (Row 0 is the header and is skipped)
    ''' and rewrites the code list. The removed item returns to c1Detail only on the next reload.
    ''' </summary>
    Private Sub c1Sel_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnC1Del.Click, c1Sel.DoubleClick
        Try
            Dim st As String = ""
            With c1Sel
                If .Row > 0 Then
                    .RemoveItem(.Row)
                End If
                Dim i As Short
                For i = 1 To .Rows.Count - 1
                    st = st & "*" & Trim(.GetData(i, 1) & "")
                Next
            End With
            If Not st.Equals("") Then
                st = Microsoft.VisualBasic.Right(st, st.Length - 1) & ""
            End If
            With c1Sort
                .SetData(.Row, 2, st, True)
            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub c1Sel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Sel.Click

    End Sub

    Private Sub c1Detail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1Detail.Click

    End Sub

    Private Sub BtnAddModel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddModel.Click
        For i As Integer = 1 To c1Sort.Rows.Count - 1
        Next
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        With c1Sort
            ' Requires Row > 1, so row 1 is the highest a row can be moved to.
            If .Row > 1 Then
                .Rows(.Row).Move(.Row - 1)
            End If
        End With
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        With c1Sort
            ' Stops at the last row, since there is nothing below it to swap with.
            If .Row >= 0 AndAlso .Row < .Rows.Count - 1 Then
                .Rows(.Row).Move(.Row + 1)
            End If
        End With
    End Sub
End Class
