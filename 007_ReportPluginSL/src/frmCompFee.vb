''' <summary>
''' Option of 2.9 社会保障及企业计提费汇总表: the share of the indirect fee (间接费), in per cent,
''' counted as social security and enterprise provisions. The report keeps it in
''' option_report.frm_CompFee.num.
''' </summary>
Public Class frmCompFee

    '社会保障及企业计提费占间接费的百分比
    Public num As Double

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Public Sub loadSet(ByVal dblNum As Double)
        ' Presets the dialog and the answer, which OK replaces with the dialog's value.
        num = dblNum
        nudNum.Value = CDec(Math.Min(Math.Max(dblNum, CDbl(nudNum.Minimum)), CDbl(nudNum.Maximum)))
    End Sub

    Private Sub frmCompFee_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A value set before the dialog opens (without loadSet) is shown too.
        nudNum.Value = CDec(Math.Min(Math.Max(num, CDbl(nudNum.Minimum)), CDbl(nudNum.Maximum)))
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        num = CDbl(nudNum.Value)
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
