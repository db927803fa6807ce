' This form lets the user link each price-difference fee to a set of material codes, and it stores
' the result as a setup string. loadSet parses the string into rows of c1FeeDiffItem. Each fee row
' is "name|middle field|codes", rows are joined by "&", and codes are joined by "*". When the
' current fee row changes, loadGlj rebinds c1Detail to every material whose price differs from its
' limit price, and selGlj moves that row's codes into c1Sel. Double-clicks move codes between
' c1Detail and c1Sel and rewrite the codes column; btnOK joins every fee row back into strSetup.
Imports VbLibrary.DataLayer
Imports System.Data.SqlClient

Public Class frmPriceDiffSet
    Inherits System.Windows.Forms.Form

    Public _hsTable As Collections.Hashtable

    Private PriceFeeDiffTable As DataTable
    Private feeDataTable As DataTable
    ''' <summary>
    ''' Fee names whose calculation base is the price-difference marker; these are the only names
    ''' loadSet keeps or adds as rows.
    ''' </summary>
    Private sqlfee As String = "select distinct [Name] from dbo.ItemFetchFee where CalBase='{价差}'"
    ''' <summary>
    ''' Manual and material prices that differ from a nonzero limit price; the UNION also removes
    ''' rows that are identical in both tables.
    ''' </summary>
    Private sqlPriceFeeDiff As String = "select GljCode,Name,unit,price,limitprice from dbo.PriceManual where price-limitprice <>0 and limitprice<>0 union select GljCode,Name,unit,price,limitprice from dbo.PriceMaterial where price-limitprice <>0 and limitprice<>0"

    Public strSetup As String

    Dim c As SqlConnection
    ''' <summary>
    ''' Set only once loadSet has filled the fee grid, so that the row-change handling does nothing
    ''' during that fill.
    ''' </summary>
    Dim NotLoad As Boolean

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    '外置用
    Public Function GetfeeDataTableStr(ByVal conn As SqlConnection) As String
        feeDataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, sqlfee).Tables(0)
        Dim feeListName As String = ""
        For i As Integer = 0 To feeDataTable.Rows.Count - 1
            ' For fee names A and B, this builds "&A||&B||", which becomes "A||&B||" once the
            ' leading "&" is cut off; each entry then splits into three parts with empty middle
            ' and codes fields.
            feeListName &= "&" & Trim(feeDataTable.Rows(i)("Name") & "") & "||"
        Next

        If Not feeListName.Equals("") Then
            feeListName = Microsoft.VisualBasic.Right(feeListName, feeListName.Length - 1)
        End If

        GetfeeDataTableStr = feeListName
    End Function

    ''' <summary>
    ''' Fills the grids from a table keyed by fee name whose values are lists of codes; codes not
    ''' found in the price-difference query are skipped.
    ''' </summary>
    Public Sub LoadGrids(ByVal hs As Hashtable, ByVal conn As SqlConnection)
        feeDataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, sqlfee).Tables(0)
        PriceFeeDiffTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, sqlPriceFeeDiff).Tables(0)

        Dim ie As IDictionaryEnumerator = hs.GetEnumerator
        Dim i As Integer = 0, j As Integer
        While ie.MoveNext
            c1FeeDiffItem.Rows.Add()
            c1FeeDiffItem.SetData(i, 0, ie.Key)
            Dim al As ArrayList = ie.Value
            j = 1
            For abc As Integer = 0 To al.Count - 1
                Dim rs() As DataRow = PriceFeeDiffTable.Select("gljcode = '" & al(abc) & "'")
                If rs.Length >= 1 Then
                    c1Sel.Rows.Add()
                    c1Sel.SetData(j, "gljcode", rs(0)("gljcode"))
                    c1Sel.SetData(j, "unit", rs(0)("unit"))
                    c1Sel.SetData(j, "Name", rs(0)("Name"))
                    c1Sel.SetData(j, "price", rs(0)("price"))
                    c1Sel.SetData(j, "limitprice", rs(0)("limitprice"))
                    j += 1
                End If
            Next
            i += 1
        End While
    End Sub


    Private Sub setSelColWith()

    End Sub
    Private Sub setDetailColWith()

    End Sub
    ''' <summary>
    ''' An empty op falls back to the fee-name string, so every fee starts with no codes. Any
    ''' exception is swallowed, which leaves the grid partly filled.
    ''' </summary>
    Public Function loadSet(ByVal con As SqlConnection, ByVal op As String)
        Try
            c = con
            '外置用
            If op = "" Then
                op = GetfeeDataTableStr(con)
            End If

            Me.strSetup = op
            Dim constr() As String = Split(op, "&")
            Dim dt As DataTable = SqlHelper.ExecuteDataset(con, CommandType.Text, sqlfee).Tables(0)
            For j As Int16 = 0 To UBound(constr)
                Dim exists As Boolean = False
                Dim Str() As String = constr(j).Split("|")
                For i As Integer = 0 To dt.Rows.Count - 1

                    ' Only a fee name that still exists in the fee table, and whose entry has
                    ' exactly three "|" parts, is restored.
                    If Str(0).Equals(dt.Rows(i)(0)) Then
                        exists = True
                    End If
                Next
                If (UBound(Str) = 2) Then
                    If exists Then
                        With c1FeeDiffItem
                            .Rows.Count = .Rows.Count + 1
                            .SetData(.Rows.Count - 1, 0, Str(0) & "")
                            .SetData(.Rows.Count - 1, 1, Str(1) & "")
                            .SetData(.Rows.Count - 1, 2, Str(2) & "")
                        End With
                    End If
                End If
            Next

            ' Second pass: each fee name in the database that had no valid entry in op is appended
            ' with empty fields, so each current fee shows up exactly once.
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim exists As Boolean = False
                For j As Int16 = 0 To UBound(constr)
                    Dim Str() As String = constr(j).Split("|")
                    If (UBound(Str) = 2) Then
                        If Str(0).Equals(dt.Rows(i)(0)) Then
                            exists = True
                        End If
                    End If
                Next
                If Not exists Then
                    With c1FeeDiffItem
                        .Rows.Count = .Rows.Count + 1
                        .SetData(.Rows.Count - 1, 0, dt.Rows(i)(0) & "")
                        .SetData(.Rows.Count - 1, 1, "")
                        .SetData(.Rows.Count - 1, 2, "")
                    End With
                End If
            Next
        Catch ex As Exception
        End Try

        NotLoad = True
        ' The row is reset to -1 first, so selecting the last row always counts as a row change
        ' and fires AfterRowColChange, even if that row was already current.
        c1FeeDiffItem.Row = -1
        c1FeeDiffItem.Row = c1FeeDiffItem.Rows.Count - 1
    End Function

    ''' <summary>
    ''' Does nothing until loadSet has run, because it needs the connection that loadSet stores in
    ''' c.
    ''' </summary>
    Public Function loadGlj()
        If Not NotLoad Then Exit Function
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            ' Rebinding on every call brings back the rows that an earlier selGlj removed from
            ' c1Detail.
            Dim table As DataTable = SqlHelper.ExecuteDataset(c, CommandType.Text, sqlPriceFeeDiff).Tables(0)
            With c1Detail
                .AllowEditing = False
                .DataSource = table
                .Cols(0).Width = 60
                .Cols(1).Width = 120
                .Cols(2).Width = 40
                .Cols(3).Width = 70
                .Cols(4).Width = 70
                ' c1Sel gets the same column count, header row 0, widths and captions as c1Detail,
                ' so rows can be copied across column by column.
                c1Sel.Cols.Count = .Cols.Count
                .Cols(0).Caption = "代号"
                .Cols(1).Caption = "名称"
                .Cols(2).Caption = "单位"
                .Cols(3).Caption = "价格"
                .Cols(4).Caption = "基价"
                Dim i As Integer
                For i = 0 To .Cols.Count - 1
                    c1Sel.SetData(0, i, .GetData(0, i))
                    c1Sel.Cols(i).Width = .Cols(i).Width
                    c1Sel.Cols(i).Caption = .Cols(i).Caption
                Next
            End With
        Catch ex As Exception
        End Try

        Call setDetailColWith()

        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Function


    ''' <summary>
    ''' Reloads the available materials and then pulls out the codes of the newly current fee row;
    ''' the order matters because selGlj removes rows from the fresh c1Detail.
    ''' </summary>
    Private Sub c1Sort_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles c1FeeDiffItem.AfterRowColChange

        loadGlj()
        selGlj()
    End Sub

    Public Sub selGlj()
        If Not NotLoad Then Exit Sub

        Try
            ' Clears c1Sel down to its header row before it is refilled.
            c1Sel.Rows.Count = 1
            With c1FeeDiffItem
                If .Row >= 0 Then
                    Dim glj As String = Trim(.GetData(.Row, 2) & "")
                    ' For example, "A01*B02" gives two codes; each is searched for in column 0 of
                    ' c1Detail, starting below the header row.
                    Dim Str() As String = glj.Split("*")
                    Dim Code As String, i As Int16
                    For j As Int16 = 0 To UBound(Str)
                        Code = Str(j)
                        With c1Detail
                            For i = 1 To .Rows.Count - 1
                                If .GetData(i, 0) = Code Then
                                    c1Sel.Rows.Add()
                                    Dim index As Int32
                                    For index = 0 To .Cols.Count - 1
                                        c1Sel.SetData(c1Sel.Rows.Count - 1, index, .GetData(i, index))
                                    Next
                                    ' Removing the row shifts the indices below it, so the loop
                                    ' stops at the first match; each code therefore moves only one
                                    ' row.
                                    .RemoveItem(i)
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


    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    End Sub

    Private Sub c1Detail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles c1Detail.AfterEdit

    End Sub

    ''' <summary>
    ''' Rows are read from index 0, so every row of c1FeeDiffItem is joined as "name|middle
    ''' field|codes" with "&amp;" and the first separator is cut off. The result only goes into
    ''' strSetup.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim op As String = ""

        Try

            With c1FeeDiffItem
                For i As Int16 = 0 To .Rows.Count - 1
                    op &= "&" & .GetData(i, 0) & "|" & .GetData(i, 1) & "|" & .GetData(i, 2)
                Next

                If Not op.Equals("") Then
                    op = Microsoft.VisualBasic.Right(op, op.Length - 1)
                End If
            End With

        Catch ex As Exception
        End Try

        Me.strSetup = op
    End Sub

    ''' <summary>
    ''' Moves the current available row into c1Sel and then rebuilds the current fee's codes column
    ''' from all selected rows.
    ''' </summary>
    Private Sub c1Detail_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Detail.DoubleClick
        Dim op As String = ""
        Try
            With c1Detail
                c1Sel.Rows.Add()
                For i As Int32 = 0 To .Cols.Count - 1
                    c1Sel.SetData(c1Sel.Rows.Count - 1, i, .GetData(.Row, i))
                Next
                .RemoveItem(.Row)
            End With

            With c1Sel
                ' With codes A01 and B02 in c1Sel, this builds "*A01*B02" and then "A01*B02".
                For i As Int16 = 1 To .Rows.Count - 1
                    op &= "*" & Trim(.GetData(i, 0) & "")
                Next
                If Not op.Equals("") Then
                    op = Microsoft.VisualBasic.Right(op, op.Length - 1)
                End If
            End With

            With c1FeeDiffItem
                .SetData(.Row, 2, op, True)
            End With

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Removes the current selected row and rewrites the fee's code list; the removed material
    ''' returns to c1Detail only on the next loadGlj.
    ''' </summary>
    Private Sub c1Sel_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Sel.DoubleClick
        Try
            Dim op As String = ""
            With c1Sel
                ' Row 0 is the copied header, so it is never removed.
                If .Row > 0 Then
                    .RemoveItem(.Row)
                End If

                For i As Int16 = 1 To .Rows.Count - 1
                    op &= "*" & Trim(.GetData(i, 0) & "")
                Next

                If op.Equals("") Then
                Else '去掉第一个分隔符
                    op = Microsoft.VisualBasic.Right(op, op.Length - 1) & ""
                End If
            End With

            With c1FeeDiffItem
                .SetData(.Row, 2, op, True)
            End With

        Catch ex As Exception
        End Try
    End Sub
End Class
