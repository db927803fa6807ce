''' <summary>
''' Bits of a software user's ABILITY (SOFTUSER, FoundationConnstr.UserAbility) that the project
''' lists test. CheckTalreliaPassWord is the 审核 (review) right, DataLayer.SystemUser.UserModuleCheck:
''' a reviewer sees every project.
''' </summary>
Public Enum TalreliaDetailAbility As Integer
    CheckTalreliaPassWord = 8
End Enum
