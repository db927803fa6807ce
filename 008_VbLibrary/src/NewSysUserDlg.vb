' A dialog for creating a system user: the OK handler checks the user name, encrypts the password
' and exposes it through PassWord, then requires a matching confirmation before closing with OK.
' The checkbox handlers keep the audit box exclusive of the change-password and new-item boxes.
Imports VbLibrary.DataLayer
Imports System.ComponentModel


Public Class NewSysUserDlg

    Public Sub New()
        MyBase.New()
        
        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        
        '在 InitializeComponent() 调用之后添加任何初始化
        
    End Sub

    ''' <summary>
    ''' Holds the encrypted password, which stays empty until OK reaches the encryption step.
    ''' </summary>
    Private m_pass As String = ""

    Public ReadOnly Property PassWord() As String
        Get
            Return Me.m_pass
        End Get
    End Property
   
    '' 用来验证所作操作，最后返回
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If Me.TextBoxUserName.Text.Length = 0 Then
            Resource.ShowMessage("USERNAME_CANNOT_NULL")
            Return
        End If
        If Me.TextBoxUserName.Text.Length > 50 Then
            Resource.ShowMessage("USERNAME_TOO_LONG")
            Return
        End If

        ''校验口令
        m_pass = DataLayer.FoundationConnstr.EncyptString(Me.TextBoxPassWord.Text)
        ' The 50-character limit applies to the encrypted text, not to what the user typed.
        If (m_pass.Length > 50) Then
            ' Cleared so PassWord does not return an over-long value.
            m_pass = ""
            Resource.ShowMessage("PASSWORD_TOO_LONG")
            Return
        End If
        ' 验证两次的口令是否一致
        If (String.Compare(Me.TextBoxPassWord.Text, Me.TextBoxAgain.Text, False) <> 0) Then
            Resource.ShowMessage("USER_PASS_DIFF")
            Return
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CheckBoxCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxCheck.CheckedChanged
        ' Audit excludes the other two options. Unchecking them re-enters NewItemCheck_Click,
        ' which acts only when the box that changed is ticked.
        If (Me.CheckBoxCheck.Checked) Then
            Me.CheckBoxChangePass.Checked = False
            Me.CheckBoxNewItem.Checked = False
        End If
    End Sub

    Private Sub NewItemCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxChangePass.CheckStateChanged, CheckBoxNewItem.CheckedChanged
        ' Unticking either box leaves the audit box unchanged.
        If (CType(sender, CheckBox).Checked) Then
            Me.CheckBoxCheck.Checked = False
        End If
    End Sub

    Private Sub NewSysUserDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
