''' <summary>
''' Lets the user pick the unit prices a unit-price analysis prints. The table given is the report's
''' list of prices (priceid, pricecode, name, unit); _selected returns the priceid of every price
''' ticked, and is empty, so that every price is printed, when none is ticked or the dialog is
''' cancelled.
''' </summary>
Public Class frmReportPriceSel

    Private dtPrice As DataTable
    Private arrPriceID As New ArrayList
    Private arrSelected As New ArrayList

    Public Sub New(ByVal dtSource As DataTable)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        dtPrice = dtSource
        LoadPrices()
    End Sub

    '选中的单价ID（Integer），为空时输出全部单价
    Public ReadOnly Property _selected() As ArrayList
        Get
            Return arrSelected
        End Get
    End Property

    ' One line per price: code, name and unit, as the table has them.
    Private Sub LoadPrices()
        clbPrice.Items.Clear()
        arrPriceID.Clear()
        If dtPrice Is Nothing Then Return
        For Each dr As DataRow In dtPrice.Rows
            If dr("priceid") Is DBNull.Value Then Continue For
            Dim id As Integer = CInt(dr("priceid"))
            If arrPriceID.Contains(id) Then Continue For
            arrPriceID.Add(id)
            clbPrice.Items.Add(ColumnText(dr, "pricecode") & "  " & ColumnText(dr, "name") & "  " & ColumnText(dr, "unit"))
        Next
    End Sub

    Private Function ColumnText(ByVal dr As DataRow, ByVal column As String) As String
        If Not dr.Table.Columns.Contains(column) Then Return ""
        Return (dr(column) & "").ToString().Trim()
    End Function

    Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
        For i As Integer = 0 To clbPrice.Items.Count - 1
            clbPrice.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub btnNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNone.Click
        For i As Integer = 0 To clbPrice.Items.Count - 1
            clbPrice.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        arrSelected.Clear()
        For Each i As Integer In clbPrice.CheckedIndices
            arrSelected.Add(arrPriceID(i))
        Next
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        arrSelected.Clear()
        Me.Close()
    End Sub

End Class
