''' <summary>
''' Asks which secondary materials a report prints and stores the choice as SecondMaterialType: 1
''' for used only, 2 for used with a price above zero. loadSet presets both the field and the radio
''' buttons before the dialog is shown.
''' </summary>
Public Class frmReportSecond

    Public SecondMaterialType As Integer

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#Region " 单击按钮 "
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        ' 开始生成报表

        If (Me.RbtnUsed.Checked) Then     ' 仅仅打印已使用
            Me.SecondMaterialType = 1
        ElseIf (Me.RbtnhavePrice.Checked) Then   ' 打印已使用，并且单价大于0
            Me.SecondMaterialType = 2
        Else
            ' With neither button checked, the used-only code 1 is the fallback.
            Me.SecondMaterialType = 1
        End If

        Me.Close()
    End Sub

#End Region
    ''' <summary>
    ''' Cancel keeps SecondMaterialType as loadSet passed it.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '退出
        Me.Close()
    End Sub
    Public Sub loadSet(ByVal _SecondMaterialType As Integer)
        Me.SecondMaterialType = _SecondMaterialType
        Me.RbtnUsed.Checked = (_SecondMaterialType = 1)
        If _SecondMaterialType = 2 Then
            Me.RbtnhavePrice.Checked = True
        End If
    End Sub

End Class
