Namespace DataLayer

    Partial Public Class SystemUser
        ''' <summary>
        ''' Bits of SOFTUSER.ABILITY as SysUserDlg sets them: every user gets UserModuleLogin (bit 0,
        ''' which DlgLogin also asks of a login to the ration library); 允许修改口令, 允许新建项目 and
        ''' 审核 add one bit each. 审核 excludes the other two; a reviewer sees every project
        ''' (TalreliaDetailAbility.CheckTalreliaPassWord) and the project property page is read-only
        ''' for him.
        ''' </summary>
        Public Const UserModuleLogin As Integer = 1
        Public Const UserModuleChangePass As Integer = 2
        Public Const UserModuleNewItem As Integer = 4
        Public Const UserModuleCheck As Integer = 8
    End Class

End Namespace
