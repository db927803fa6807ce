' Asks whether a chart shows percentages or amounts. OK copies the radio button state into
' blnPercent, which otherwise stays True.
Partial Public Class frmTablePercent

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    '返回显示图形类型给打印程序，TRUE表示是百分比，False表示是金额 
    Public blnPercent As Boolean = True

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        blnPercent = RbtnP.Checked

        '选择后关闭窗体
        Me.Close()
    End Sub

End Class
