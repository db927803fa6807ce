' Turns the checked option into a code in type (1, 2, 4 or 8), then closes the dialog.
Partial Public Class frmTableselect

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
    End Sub

    Public type As Integer = 1

    ''' <summary>
    ''' Cancel also runs this handler, so it sets type too. ckbAll is tested last and overrides the
    ''' radios.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click, BtnCancel.Click
        If RbtnFix.Checked = True Then
            type = 2
        End If
        If RbtnOther.Checked = True Then
            type = 4
        End If
        If RbtnFoundation.Checked = True Then
            type = 1
        End If
        If ckbAll.Checked = True Then
            type = 8
        End If
        Me.Close()
    End Sub
End Class
