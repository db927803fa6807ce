''' <summary>
''' Option of 3.03 混凝土及砂浆配合比计算表: print every mix with its detail, or only the mixes in
''' use. The choice goes to option_report.frm_Assort.ShowAll through the report.
''' </summary>
Partial Public Class frmAssort

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
    End Sub

    '返回是否打印全部配合比明细给打印窗体
    Public PrintAllAssort As Boolean

    '设置是否打印全部配合比明细
    Public Sub loadSet(ByVal blnShowAll As Boolean)
        ' Presets the checkbox and the answer, which OK replaces with the checkbox.
        PrintAllAssort = blnShowAll
        ckbShowAll.Checked = blnShowAll
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        PrintAllAssort = ckbShowAll.Checked
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
