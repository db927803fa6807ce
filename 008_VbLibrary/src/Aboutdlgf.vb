' Shows the about box: its constructor builds the designer controls and then calls special, which
' fills the title and labels, and Load adds the user number. The product label joins a fixed name
' to whatever ReadReg leaves in strRegValue for the Version value under the first key. The two
' link handlers start the shell on a fixed target and silently ignore any failure.
Option Explicit On

Partial Public Class AboutDlgF
    Inherits System.Windows.Forms.Form


    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        ' Must run after InitializeComponent, because it writes to labels that only exist once the
        ' designer code has created them.
        special()

    End Sub

    Private Sub special()
        Dim strRegValue As String
        Dim strReturningValue As String = ""
        Dim strRegName As String = "Version"
        Dim strRegKeyTalrelia As String = "SOFTWARE\WaterGSTalreliaDJ"
        Dim strRegKeyGuizhou As String = "SOFTWARE\WaterGSGUIZHDJ"
        Dim strRegKeyXibei As String = "SOFTWARE\WaterGSXBDJ"
        Dim strRegKeyHSJS As String = "SOFTWARE\WaterGSTalreliaDJ"
        Dim strRegKeySLSDTalrelia As String = "SOFTWARE\WaterGSSLSDTalreliaDJ"
        Dim strRegKeyTalreliaNet As String = "SOFTWARE\WaterGSTalreliaNet"
        Dim strRegKeyXibeiNet As String = "SOFTWARE\WaterGSXBNet"
        Dim strRegKeyTalreliaGuizhou As String = "SOFTWARE\WaterGSGUIZHNet"

        ' Starting empty means the label still reads cleanly, ending in a space, if ReadReg writes
        ' nothing back.
        strRegValue = ""
        DataLayer.DBUtility.ReadReg(strRegKeyTalrelia, strRegName, strRegValue)
        Text = "关于 定额管理平台"
        LabelRight.Text = "示例软件技术有限公司"
        Labeltype.Text = "定额管理平台 " + strRegValue
    End Sub

    Private Sub LinkLabelWeb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Process.Start("http://www.vendor.example")
        Catch exception As System.Exception
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Process.Start("mailto:support@vendor.example")
        Catch exception As System.Exception
        End Try
    End Sub

    Private Sub AboutDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim nUserId As Integer
        nUserId = ADLL.U()
        ' Zero leaves LabelUserId with its designer text; any other value is shown as a decimal
        ' string.
        If nUserId <> 0 Then
            LabelUserId.Text = nUserId.ToString()
        End If
    End Sub
End Class
