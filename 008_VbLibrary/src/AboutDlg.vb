Imports VbLibrary.Define.SoftType
Imports System.Windows.Forms
Imports VbLibrary.DataLayer
Imports VbLibrary.Define

''' <summary>
''' Fills the about dialog at construction time. Once the designer controls exist, special reads a
''' version string from the registry and sets the caption, product label and rights label. The
''' numeric compile-time version appears in a separate label. On load the user id from ADLL.U is
''' shown only when it is nonzero. The web link handler opens a page and ignores any launch failure.
''' </summary>
Public Class AboutDlg

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' special must run after InitializeComponent, because it writes to labels that only exist
        ' once the designer code has created them.
        special()
    End Sub
    Private Sub special()
        Dim ItemVer As String = ""
        Dim OldPath As String = "SOFTWARE\WaterGSGansu" '甘肃
        Dim OldValue As String = "Version"

        Dim GuiZhouPath As String = "SOFTWARE\WaterGSQingHai"
        Dim QinghaiPath As String = "SOFTWARE\WaterGSGUIZHDJ" '贵州
        Dim XBDJ As String = "SOFTWARE\WaterGSXBDJNew" '西北院单机
        Dim TalreliaSelfSLSDDJ As String = "SOFTWARE\WaterGSSLSDTalreliaDJ" '凯云水利水电工程造价管理系统(概估算版)
        Dim XBNetPath As String = "SOFTWARE\WaterGSXBNet" '西北院网络版
        Dim GUIZHNetPath As String = "SOFTWARE\WaterGSGUIZHNet" '贵州网络版
        Dim TalreliaSelfSDNetPath As String = "SOFTWARE\WaterGSTalreliaSDNet" '水利水电工程造价管理系统(概估算网络版)
        Dim TalreliaSelfSDDJPath As String = "SOFTWARE\WaterGSTalreliaSDDJ" '水利水电工程造价管理系统(概估算版)
        Dim TalreliaSelfPath As String = "SOFTWARE\WaterGSTalreliaDJ" '自己的产品单机版
        Dim TalreliaSelfNetPath As String = "SOFTWARE\WaterGSTalreliaNet" '自己产品网络版

        ' The Version value under this single-user key is appended to the product label below,
        ' after a space.
        DBUtility.ReadReg(TalreliaSelfPath, OldValue, ItemVer) '单机
        Me.Text = "关于 凯云水利水电工程造价管理系统(水利概估算版)"
        Me.LabelRight.Text = "北京凯云创智软件技术有限公司"
        Me.Labeltype.Text = "凯云水利水电工程造价管理系统(水利概估算版) " & ItemVer
        ' This label shows the integer constant softVersion (for example 201606), independent of
        ' the registry string read above.
        Me.lblItemVerInfo.Text = CStr(ConstString.softVersion)
    End Sub
    Private Sub LinkLabelWeb_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Any exception from starting the shell handler is swallowed, so a failed launch shows no
        ' error.
        Try
            Process.Start("http://www.talrelia.com")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) '邮件
        Try
            Process.Start("mailto:talrelia@talrelia.com")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AboutDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A zero id leaves the label with its designer text.
        Dim Userid As Integer = ADLL.U()
        If Userid <> 0 Then
            Me.LabelUserId.Text = Userid.ToString
        End If
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

    End Sub
End Class
