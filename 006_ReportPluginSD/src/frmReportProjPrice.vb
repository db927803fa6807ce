''' <summary>
''' Settings dialog that keeps two report flags and a price-difference setup string. The caller
''' assigns blnReport and blnDEunit and calls loadSet to show them in the check boxes, and btnConfig
''' copies the check boxes back into those fields. The price-difference button opens frmPriceDiffSet
''' with the shared connection and the current string, then keeps its strSetup.
''' </summary>
Public Class frmReportProjPrice
    Inherits ZalbeRex.BaseForm

    Public blnReport As Boolean
    Public blnDEunit As Boolean '是否含附带定额单位
    Public sql As SqlClient.SqlConnection
    Private strPriceDiffFee As String
    Public blnisShowDiff As Boolean = False

    Private Sub frmReportProjPrice_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The button is shown or hidden only here, so blnisShowDiff must be set before the form
        ' first loads.
        btnPriceDiffSet.Visible = blnisShowDiff
    End Sub

    Public Sub loadSet()
        Me.CheckBox1.Checked = blnReport
        Me.CheckBox2.Checked = blnDEunit
    End Sub

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        blnReport = Me.CheckBox1.Checked
        blnDEunit = Me.CheckBox2.Checked
    End Sub

    Private Sub btnPriceDiffSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPriceDiffSet.Click
        Dim fPrice As New frmPriceDiffSet
        fPrice.loadSet(Me.sql, Me.strPriceDiffFee)
        Me.strPriceDiffFee = fPrice.strSetup
        fPrice.ShowDialog()
        ' strSetup is read again after the dialog closes, because edits made in the dialog replace
        ' the value copied in before it opened.
        Me.strPriceDiffFee = fPrice.strSetup
        fPrice.Dispose()
    End Sub

    Public Property _strPriceDiffFee() As String
        Get
            Return Me.strPriceDiffFee
        End Get
        Set(ByVal Value As String)
            Me.strPriceDiffFee = Value
        End Set
    End Property
End Class
