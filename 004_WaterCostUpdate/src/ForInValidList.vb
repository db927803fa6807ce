''' <summary>
''' 升级注册: shows the key's ids and the version to upgrade to, and takes the registration code
''' that lets an older licence upgrade. The key checks the code; CodeRight tells the caller.
''' </summary>
Public Class ForInValidList
    Inherits System.Windows.Forms.Form

    Private m_codeRight As Boolean = False
    Private WithEvents TextIds As New TextBox()
    Private WithEvents TextCode As New TextBox()
    Private TextVersion As New TextBox()
    Private WithEvents ButtonOk As New Button()
    Private WithEvents ButtonCancel As New Button()
    Private LabelIds As New Label()
    Private LabelCode As New Label()
    Private LabelVersion As New Label()

    Public Sub New()
        Text = "升级注册"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(360, 163)
        LabelIds.SetBounds(12, 15, 80, 20)
        LabelIds.Text = "机器码："
        TextIds.SetBounds(95, 12, 250, 21)
        TextIds.ReadOnly = True
        LabelCode.SetBounds(12, 48, 80, 20)
        LabelCode.Text = "注册码："
        TextCode.SetBounds(95, 45, 250, 21)
        LabelVersion.SetBounds(12, 81, 80, 20)
        LabelVersion.Text = "升级版本："
        TextVersion.SetBounds(95, 78, 250, 21)
        TextVersion.ReadOnly = True
        ButtonOk.SetBounds(170, 123, 80, 25)
        ButtonOk.Text = "确定"
        ButtonCancel.SetBounds(265, 123, 80, 25)
        ButtonCancel.Text = "取消"
        ButtonCancel.DialogResult = DialogResult.Cancel
        AcceptButton = ButtonOk
        CancelButton = ButtonCancel
        Controls.AddRange(New Control() {LabelIds, TextIds, LabelCode, TextCode, LabelVersion, TextVersion, ButtonOk, ButtonCancel})
    End Sub

    ''' <summary>
    ''' Hardware id and key user id, joined by "A".
    ''' </summary>
    Public Property Ids() As String
        Get
            Return TextIds.Text
        End Get
        Set(ByVal value As String)
            TextIds.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The version to register for, without the dot (e.g. "201606").
    ''' </summary>
    Public Property Version() As String
        Get
            Return TextVersion.Text
        End Get
        Set(ByVal value As String)
            TextVersion.Text = value
        End Set
    End Property

    ''' <summary>
    ''' True once the key has accepted the registration code.
    ''' </summary>
    Public ReadOnly Property CodeRight() As Boolean
        Get
            Return m_codeRight
        End Get
    End Property

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        Dim code As String = TextCode.Text.Trim()
        m_codeRight = code <> "" AndAlso ADLLList.T(code) >= 0
        If m_codeRight Then
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show("注册码不正确。", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

End Class
