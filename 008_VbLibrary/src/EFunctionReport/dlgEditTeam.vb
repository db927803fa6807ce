Namespace EFunctionReport

    ''' <summary>
    ''' 设置组 of the selected detail lines of a norm entry in the ration library. _Ok is True only
    ''' after 确定; _TeamName is the trimmed text.
    ''' </summary>
    Public Class dlgEditTeam
        Inherits System.Windows.Forms.Form

        Private m_Ok As Boolean = False
        ''' <summary>
        ''' Stays "" until 确定, even though the box starts with oldTeam, so read it only when _Ok is
        ''' True.
        ''' </summary>
        Private m_TeamName As String = ""

        Friend WithEvents LabelTeam As System.Windows.Forms.Label
        Friend WithEvents TextBoxTeam As System.Windows.Forms.TextBox
        Friend WithEvents ButtonOk As System.Windows.Forms.Button
        Friend WithEvents ButtonCancel As System.Windows.Forms.Button

        ''' <param name="oldTeam">the group name shown at first</param>
        Public Sub New(ByVal oldTeam As String)
            MyBase.New()
            InitializeComponent()
            ' Prefilled, so 确定 without edits returns the old name.
            TextBoxTeam.Text = oldTeam
        End Sub

        Public ReadOnly Property _Ok() As Boolean
            Get
                Return m_Ok
            End Get
        End Property

        Public ReadOnly Property _TeamName() As String
            Get
                Return m_TeamName
            End Get
        End Property

        Private Sub InitializeComponent()
            LabelTeam = New System.Windows.Forms.Label()
            TextBoxTeam = New System.Windows.Forms.TextBox()
            ButtonOk = New System.Windows.Forms.Button()
            ButtonCancel = New System.Windows.Forms.Button()
            SuspendLayout()
            LabelTeam.Location = New Point(12, 15)
            LabelTeam.Size = New Size(50, 20)
            LabelTeam.Text = "组名:"
            TextBoxTeam.Location = New Point(68, 12)
            TextBoxTeam.Size = New Size(200, 21)
            TextBoxTeam.Name = "TextBoxTeam"
            TextBoxTeam.TabIndex = 0
            ButtonOk.Location = New Point(112, 48)
            ButtonOk.Size = New Size(75, 23)
            ButtonOk.Name = "ButtonOk"
            ButtonOk.TabIndex = 1
            ButtonOk.Text = "确定(&O)"
            ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            ButtonCancel.Location = New Point(193, 48)
            ButtonCancel.Size = New Size(75, 23)
            ButtonCancel.Name = "ButtonCancel"
            ButtonCancel.TabIndex = 2
            ButtonCancel.Text = "取消(&C)"
            AcceptButton = ButtonOk
            CancelButton = ButtonCancel
            ClientSize = New Size(282, 83)
            Controls.AddRange(New Control() {LabelTeam, TextBoxTeam, ButtonOk, ButtonCancel})
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            Name = "dlgEditTeam"
            Text = "设置组"
            ResumeLayout(False)
            PerformLayout()
        End Sub

        Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
            ' No check is made: a blank or all-space entry is returned as "".
            m_TeamName = TextBoxTeam.Text.Trim()
            ' This is the only place _Ok becomes True.
            m_Ok = True
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End Sub

    End Class

End Namespace
