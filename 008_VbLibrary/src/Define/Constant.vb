Imports System.Net

Namespace Define

''' <summary>
''' Shared settings: section names, the compiled product type and version, and mutable shared fields
''' that CheckNetInfo writes.
''' </summary>
Public Class ConstString
    Public Const DBNAME_BASE As String = "SDFoundation" '数据库名称
    Public Const SETIONNAME_LOGIN As String = "LoginConfig" '登录选项页
    Public Const SETIONNAME_UI As String = "UIConfig" '设置站点名称
    Public Const SETIONNAME_EDIT As String = "EditConfig" '修改管理员口令，文件路径。
    Public Const SETIONNAME_WIDTHGROUP_FOUNDATION As String = "WidthGroupFoundation"
    Public Const SETIONNAME_WIDTHGROUP_ITEM As String = "WidthGroupItem"
    Public Const SETIONNAME_ITEM_SETTING As String = "ItemSetting"

    Public Const SETIONNAME_RECENT_ITEMS As String = "RecentItems"
    Public Const SETIONNAME_RECENT_NAMES As String = "RecentItemsName"

    ''' <summary>
    ''' ThisSoftType picks the package name that download builds; unmatched values use the default
    ''' branch.
    ''' </summary>
    Public Const ThisSoftType As Integer = SoftType.Self      '本软件类型

    ''' <summary>
    ''' Compared numerically with the server version in download; a server value of 201607 against
    ''' 201606 triggers the upgrade prompt.
    ''' </summary>
    Public Const softVersion As Integer = 201606

#Region "加密狗连接次数读取及修改"
    Public Shared RockeyConstR As Integer = softVersion
    ''' <summary>
    ''' Last count written to the dongle on the clamped 120 to 180 path.
    ''' </summary>
    Public Shared WTime As Integer = 0
    ''' <summary>
    ''' Set by CheckNetInfo to 0, 1 or 2, either from the server verdict or, offline, from the
    ''' dongle count.
    ''' </summary>
    Public Shared WState As Integer = 0
    ''' <summary>
    ''' Once a request fails this becomes False, and later CheckNetInfo calls skip the network.
    ''' Nothing in this class sets it back to True.
    ''' </summary>
    Public Shared ResultB As Boolean = True '服务器连接正常
    ''' <summary>
    ''' Sent as the KeyType query parameter.
    ''' </summary>
    Public Shared RockeType As Integer = 1


    '相互通讯，判断版本是否是最新的
    Public Shared Sub download(ByVal VersionNet As String)
        Dim request2 As WebClient = New WebClient()
        Dim urlDownload As String
        urlDownload = "http://www.talrelia.com/AutoUpdate/"
        Dim Dr As DialogResult
        Dim ItemName As String
        ' Maps the product type to a package name prefix; the file requested is prefix, then
        ' VersionNet, then .rar.
        Dim i As Integer = ThisSoftType
        If i = SoftType.GuiZhou Then
            ItemName = "talrelia_GUIZHOU"
        ElseIf i = SoftType.SelfQinghai Then
            ItemName = "talrelia_Qinghai"
        ElseIf i = SoftType.SelfGansu Then
            ItemName = "talrelia_Gansu"
        ElseIf i = SoftType.Self Then
            ItemName = "talrelia_self"
        ElseIf i = SoftType.SelfSD Then
            ItemName = "talrelia_selfSD"
        ElseIf i = SoftType.SelfSLSD Then
            ItemName = "talrelia_selfSLSD"
        ElseIf i = SoftType.SelfSLSD Then
            ItemName = "talrelia_selfSLSDNet"
        Else
            ItemName = "talrelia_self"
        End If

        ' CInt throws on a non-numeric version; when called from CheckNetInfo, that exception
        ' reaches its Catch and sets ResultB to False. Only a strictly newer version prompts. The
        ' default button is No, and Yes opens the archive address through the shell and exits the
        ' application.
        If CInt(VersionNet) > softVersion Then
            Dr = MessageBox.Show("服务器上发现版本号为【" & VersionNet & "】的升级程序,当前版本为〖" & softVersion.ToString & "〗" & Environment.NewLine + Environment.NewLine + "是否下载新的升级程序?", "升级信息", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
            If Dr = DialogResult.Yes Then
                Process.Start(urlDownload & ItemName & VersionNet & ".rar")
                Application.Exit()
            End If
        End If
    End Sub

    '连接网络判断锁信息
    Public Shared Sub CheckNetInfo(ByVal RockeyID As UInt32, ByVal UserID As Integer, ByVal softtype As Integer, ByVal MinTimes As Integer, ByRef NetMes As String, ByRef NetTimes As Integer, ByVal RockeyTimes As Integer, ByVal RegTimes As Integer, ByVal EditUnit As String)

        ' Every path restores the default cursor at the end, including the early exit below.
        Cursor.Current = Cursors.WaitCursor
        Try
            ' After an earlier failure the request is skipped, and the offline branch below
            ' decides WState.
            If ResultB = False Then
                Cursor.Current = Cursors.Default
                Exit Try
            End If

            Dim request As WebClient = New WebClient()
            Dim urlVisit As String
            urlVisit = "http://www.talrelia.com"
            Dim url As String
            Dim resultByte As Byte()
            url = urlVisit + "/admin/UserVisitLog.aspx?HardwareId={0}&UserId={1}&KeyType={2}&softtype={3}&MinTimes={4}&MachineName={5}&UserName={6}"


            ' Placeholders are filled in order: hardware id, user id, RockeType, softtype,
            ' MinTimes, then EditUnit as the machine name and a literal user name.
            url = String.Format(url, RockeyID, UserID, RockeType, softtype, MinTimes, EditUnit, "UserName")
            resultByte = (request.DownloadData(url))
            Dim VisitResultstr As String = System.Text.Encoding.UTF8.GetString(resultByte)
            ' The reply is pipe-separated as verdict, count, then an optional version. With three
            ' fields, the third is passed to download. With fewer than two fields, nothing is set
            ' and WState keeps its previous value.
            Dim resultMes As String() = VisitResultstr.Split("|"c)
            If resultMes.Length >= 2 Then
                NetMes = resultMes(0)
                ' A non-numeric count throws here, is caught below and falls through to offline
                ' handling.
                NetTimes = CInt(resultMes(1))
                If resultMes.Length >= 3 Then
                    Dim netVersion As String = resultMes(2)
                    download(netVersion)
                End If
                ' For this verdict, the dongle count is written as 225 unless it already holds
                ' that value, and WState becomes 1.
                If NetMes = "盗版" Then
                    If RockeyTimes <> 225 Then
                        ADLL.WriteCount(225)
                    End If
                    WState = 1
                ElseIf NetMes = "未验证" Then
                    ' The smaller of the server and dongle counts is clamped into 120 to 180. For
                    ' example, NetTimes 200 with RockeyTimes 150 gives 150, and a minimum of 90
                    ' gives 120.
                    WTime = Math.Min(NetTimes, RockeyTimes)
                    If WTime <= 120 Then
                        WTime = 120
                    End If
                    If WTime >= 180 Then
                        WTime = 180
                    End If
                    ADLL.WriteCount(WTime)
                    WState = 2
                ElseIf NetMes = "正版" Then
                    ' For this verdict, 100 is written unless already present, and WState becomes
                    ' 0.
                    If RockeyTimes <> 100 Then
                        ADLL.WriteCount(100)
                    End If
                    WState = 0
                End If
            End If
        Catch ex As Exception
            ' Any failure, including one raised inside download or ADLL.WriteCount, marks the
            ' server unreachable for this call and for later calls.
            ResultB = False
        End Try
        ' Offline, WState comes from the dongle count alone: 100 gives 0, 225 gives 1, and 120 to
        ' 180 gives 2. In the last case the count is lowered by one and clamped, so 150 writes 149
        ' and 120 writes 120. Other counts leave WState unchanged.
        If ResultB = False Then
            If RockeyTimes = 100 Then
                WState = 0
            ElseIf RockeyTimes = 225 Then
                WState = 1
            ElseIf RockeyTimes <= 180 And RockeyTimes >= 120 Then
                WState = 2
                WTime = RockeyTimes - 1
                If WTime <= 120 Then
                    WTime = 120
                End If
                If WTime >= 180 Then
                    WTime = 180
                End If
                ADLL.WriteCount(WTime)
            End If
        End If

        Cursor.Current = Cursors.Default
    End Sub

#End Region

End Class

''' <summary>
''' Product types are distinct powers of two; the shown code only compares them for equality.
''' </summary>
Public Class SoftType
    Public Const XB As Integer = 1
    Public Const GuiZhou As Integer = 2
    Public Const Self As Integer = 4
    Public Const SelfSLSD As Integer = 8
    Public Const SelfSD As Integer = 16
    Public Const SelfQinghai As Integer = 32
    Public Const SelfGansu As Integer = 64
    Public Const SelfWind As Integer = 128
End Class

''' <summary>
''' Display strings per product: plain names, captions prefixed for about boxes, ration platform
''' titles, rights holders, and Net variants for networked editions.
''' </summary>
Public Class SoftTypetext
    Public Const XB As String = "symeren水利水电工程造价管理系统"
    Public Const GuiZhou As String = "贵州省水利水电工程造价管理系统(投资估算、设计概算版)"
    Public Const Self As String = "凯云水利水电工程造价管理系统(水利概估算版)"
    Public Const SelfSLSD As String = "凯云水利水电工程造价管理系统(概估算版)"
    Public Const SelfSD As String = "水利水电工程造价管理系统(概估算版)"
    Public Const qinghai As String = "青海省水利水电概算软件"
    Public Const Gansu As String = "甘肃省水利水电工程造价管理系统(投资估算、设计概算版)"
    Public Const Wind As String = "凯云水利水电工程造价管理系统(风电场工程概估算版)"
    Public Const GuiZhouabout As String = "关于 贵州省水利水电工程造价管理系统(投资估算、设计概算版)"
    Public Const Selfabout As String = "关于 凯云水利水电工程造价管理系统(水利概估算版)"
    Public Const SelfSLSDabout As String = "关于 凯云水利水电工程造价管理系统(概估算版)"
    Public Const XBabout As String = "关于 symeren水利水电工程造价管理系统"
    Public Const SelfSDabout As String = "关于 水利水电工程造价管理系统(概估算版)"
    Public Const qinghaiabout As String = "关于 青海省水利水电概算软件"
    Public Const GansuAbout As String = "关于甘肃省水利水电工程造价管理系统(投资估算、设计概算版)"
    Public Const WindAbout As String = "凯云水利水电工程造价管理系统(风电场工程概估算版)"
    Public Const XBRation As String = "定额管理平台(normezo)"
    Public Const GuiZhouRation As String = "定额管理平台(贵州)"
    Public Const SelfRation As String = "定额管理平台"
    Public Const SelfSLSDRation As String = "定额管理平台"
    Public Const SelfSDRation As String = "定额管理平台"
    Public Const GuiZhouaboutRation As String = "关于 定额管理平台(贵州)"
    Public Const SelfaboutRation As String = "关于 定额管理平台"
    Public Const SelfSLSDaboutRation As String = "关于 定额管理平台"
    Public Const XBaboutRation As String = "关于 定额管理平台(normezo)"
    Public Const SelfSDaboutRation As String = "关于 定额管理平台"
    Public Const qinghaiRation As String = "关于 定额管理平台(贵州)"
    Public Const XBRight As String = "symeren"
    Public Const GuizhouRight As String = "北京凯云创智软件技术有限公司"
    Public Const SelfRight As String = "北京凯云创智软件技术有限公司"
    Public Const SelfSLSDRight As String = "北京凯云创智软件技术有限公司"
    Public Const SelfSDRight As String = "北京凯云创智软件技术有限公司"
    Public Const qinghaiRight As String = "北京凯云创智软件技术有限公司"
    Public Const GansuRight As String = "北京凯云创智软件技术有限公司"
    Public Const XBNet As String = "symeren水利水电工程造价管理系统"
    Public Const GuiZhouNet As String = "贵州省水利工程概(估)算软件(网络版)"
    Public Const SelfNet As String = "凯云水利水电工程造价管理系统(水利概估算网络版)"
    Public Const SelfSLSDNet As String = "凯云水利水电工程造价管理系统(概估算网络版)"
    Public Const SelfSDNet As String = "水利水电工程造价管理系统(概估算网络版)"
    Public Const GuiZhouaboutNet As String = "关于 贵州省水利工程概(估)算软件(网络版)"
    Public Const SelfaboutNet As String = "关于 凯云水利水电工程造价管理系统(水利概估算网络版)"
    Public Const SelfSLSDaboutNet As String = "关于 凯云水利水电工程造价管理系统(概估算网络版)"
    Public Const XBaboutNet As String = "关于 symeren水利水电工程造价管理系统(网络版)"
    Public Const SelfSDaboutNet As String = "关于 水利水电工程造价管理系统(概估算网络版)"
    Public Const XBRightNet As String = "symeren"
    Public Const GuizhouRightNet As String = "北京凯云创智软件技术有限公司"
    Public Const SelfRightNet As String = "北京凯云创智软件技术有限公司"
    Public Const SelfSLSDRightNet As String = "北京凯云创智软件技术有限公司"
    Public Const SelfSDRightNet As String = "北京凯云创智软件技术有限公司"
End Class
End Namespace
