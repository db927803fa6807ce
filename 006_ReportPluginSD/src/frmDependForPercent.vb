''' <summary>
''' Option of 1.10 独立费用概算表: print the rows given as a percentage with their amount, and the
''' level of items to print. The report keeps both in option_report.frm_Table_Pars.
''' </summary>
Partial Public Class frmDependForPercent

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        CmbLevel.SelectedIndex = 0
    End Sub

    '百分比费用是否转化为金额打印
    Public blnPrintSon As Boolean = False
    '输出项目级别，0 为所有项目
    Public Level As Integer = 0

    Public Sub loadSet(ByVal blnPercent As Boolean, ByVal intLevel As Integer)
        ' Presets the dialog and the answers, which OK replaces with the dialog's values.
        blnPrintSon = blnPercent
        Level = intLevel
        ckbPercent.Checked = blnPercent
        If intLevel >= 0 AndAlso intLevel < CmbLevel.Items.Count Then
            CmbLevel.SelectedIndex = intLevel
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        blnPrintSon = ckbPercent.Checked
        Level = CmbLevel.SelectedIndex
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
