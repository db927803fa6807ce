' Lets the logged-in user change their own password. The OK handler encrypts the old-password
' entry and compares it with the cached encrypted password. It then encrypts the new entry, checks
' its encrypted length, and checks that the confirmation matches. Only after UpdatePassWord's
' stored procedure reports a changed row is the cached password replaced, so the cache and the
' database stay in step.
Imports System.Data.SqlClient

Public Class ChangePassDlg

	Public Sub New()
		MyBase.New()

		'该调用是 Windows 窗体设计器所必需的。
		InitializeComponent()

        Me.Text = "修改当前用户【" & DataLayer.FoundationConnstr.UserName & "】口令"
		'在 InitializeComponent() 调用之后添加任何初始化
	End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' The check compares encrypted forms, because the cached UserPassWord holds EncyptString
        ' output.
        Dim strOldPass As String = DataLayer.FoundationConnstr.EncyptString(TextBoxOldPass.Text)
        If String.Compare(strOldPass, DataLayer.FoundationConnstr.UserPassWord) <> 0 Then
            Resource.ShowMessage("OLD_PASSWORD_WRONG")
            Return
        End If
        Dim strPass As String = DataLayer.FoundationConnstr.EncyptString(TextBoxPassWord.Text)
        ' The limit applies to the encrypted text, matching the 50-character VarChar @NewPass
        ' parameter below.
        If strPass.Length > 50 Then
            Resource.ShowMessage("PASSWORD_TOO_LONG")
            Return
        End If
        ' The confirmation is compared as plain text and is case-sensitive, since ignoreCase is
        ' False.
        If String.Compare(TextBoxPassWord.Text, TextBoxAgain.Text, False) <> 0 Then
            Resource.ShowMessage("USER_PASS_DIFF")
            Return
        End If
        If UpdatePassWord(strPass) Then
            DataLayer.FoundationConnstr.UserPassWord = strPass
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            Resource.ShowMessage("FAILED_EDIT_PASS")
        End If
    End Sub
    Public Shared Function UpdatePassWord(ByVal passWord As String) As Boolean
        Dim parameters() As SqlParameter = { _
            New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, DataLayer.FoundationConnstr.UserName), _
            New SqlParameter("@NewPass", SqlDbType.VarChar, 50, ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Proposed, passWord)}


        ' Returns True when one or more rows are affected; zero rows means nothing changed.
        Return VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(DataLayer.FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_UpdatePassWord]", parameters) >= 1
    End Function


    Private Sub NewSysUserDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
