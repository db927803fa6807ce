Partial Public Class frmFbGS

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    '设置是否打印末级项目编号
    Public Sub loadSet(ByVal Notprint As Boolean)
        ' Presets the checkbox and NotPrintSonCode; OK overwrites NotPrintSonCode.
        ckbObtain.Checked = Notprint
        NotPrintSonCode = Notprint
    End Sub

    '返回是否打印末级子项编号给打印窗体
    Public NotPrintSonCode As Boolean
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        '设置是否打印末级子项编号
        NotPrintSonCode = ckbObtain.Checked

        '关闭参数设置窗体
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel keeps NotPrintSonCode as loadSet passed it, False on a new form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

End Class
