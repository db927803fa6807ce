''' <summary>
''' 帮助窗口 of the project window: a tool window that follows the active page. PageName and
''' RationId are set by the project window; SetRbox02 (and showing the window) fills the text box
''' with the page and the name of the project's ration standard (ADLL.GetHSRationsort). The help
''' texts themselves are not part of this code.
''' </summary>
Public Class dlgHelp
    Inherits System.Windows.Forms.Form

    Private m_PageName As String = ""
    Private m_RationId As Integer

    Friend WithEvents Rbox02 As System.Windows.Forms.RichTextBox

    Public Sub New()
        MyBase.New()
        Rbox02 = New System.Windows.Forms.RichTextBox()
        SuspendLayout()
        Rbox02.Dock = DockStyle.Fill
        Rbox02.ReadOnly = True
        Rbox02.BackColor = SystemColors.Info
        Rbox02.Name = "Rbox02"
        ClientSize = New Size(360, 240)
        Controls.Add(Rbox02)
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Name = "dlgHelp"
        Text = "帮助"
        ResumeLayout(False)
    End Sub

    Public Property PageName() As String
        Get
            Return m_PageName
        End Get
        Set(ByVal Value As String)
            m_PageName = Value
        End Set
    End Property

    Public Property RationId() As Integer
        Get
            Return m_RationId
        End Get
        Set(ByVal Value As Integer)
            m_RationId = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the help of page pageName for the ration standard rationId.
    ''' </summary>
    Public Sub SetRbox02(ByVal pageName As String, ByVal rationId As Integer)
        Dim rationName As Object = ADLL.GetHSRationsort(True)(rationId)
        Rbox02.Text = "页面：" & pageName & Environment.NewLine & _
            "定额标准：" & If(rationName Is Nothing, rationId.ToString(), rationName.ToString())
    End Sub

    Private Sub dlgHelp_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        SetRbox02(m_PageName, m_RationId)
    End Sub

    ''' <summary>
    ''' Closing only hides the window, so the project window can show it again.
    ''' </summary>
    Private Sub dlgHelp_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

End Class
