Namespace EFunctionReport

    ''' <summary>
    ''' 设置规格 of the selected norm entries in the ration library: a spec name, the spec value of the
    ''' first selected row and the step added for each further row (start 10, step 5 over three rows
    ''' gives 10, 15, 20). _Ok is True only after 确定 with valid numbers.
    ''' </summary>
    Public Class dlgEditGG
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Set True only when both numbers parse; 取消 or the close box leave it False and the
        ''' results at their defaults.
        ''' </summary>
        Private m_Ok As Boolean = False
        Private m_GGName As String = ""
        ''' <summary>
        ''' Value for the first selected row; the caller derives the values of the other rows from
        ''' it and m_GGStep.
        ''' </summary>
        Private m_GGNumber As Double = 0
        Private m_GGStep As Double = 0

        Friend WithEvents LabelName As System.Windows.Forms.Label
        Friend WithEvents LabelNumber As System.Windows.Forms.Label
        Friend WithEvents LabelStep As System.Windows.Forms.Label
        Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
        Friend WithEvents TextBoxNumber As System.Windows.Forms.TextBox
        Friend WithEvents TextBoxStep As System.Windows.Forms.TextBox
        Friend WithEvents ButtonOk As System.Windows.Forms.Button
        Friend WithEvents ButtonCancel As System.Windows.Forms.Button

        ''' <param name="oldGG">the spec name shown at first</param>
        Public Sub New(ByVal oldGG As String)
            MyBase.New()
            InitializeComponent()
            ' Only the name is prefilled; the start and step boxes begin at "0".
            TextBoxName.Text = oldGG
        End Sub

        Public ReadOnly Property _Ok() As Boolean
            Get
                Return m_Ok
            End Get
        End Property

        Public ReadOnly Property _GGname() As String
            Get
                Return m_GGName
            End Get
        End Property

        Public ReadOnly Property _GGNumber() As Double
            Get
                Return m_GGNumber
            End Get
        End Property

        Public ReadOnly Property _GGStep() As Double
            Get
                Return m_GGStep
            End Get
        End Property

        Private Sub InitializeComponent()
            LabelName = New System.Windows.Forms.Label()
            LabelNumber = New System.Windows.Forms.Label()
            LabelStep = New System.Windows.Forms.Label()
            TextBoxName = New System.Windows.Forms.TextBox()
            TextBoxNumber = New System.Windows.Forms.TextBox()
            TextBoxStep = New System.Windows.Forms.TextBox()
            ButtonOk = New System.Windows.Forms.Button()
            ButtonCancel = New System.Windows.Forms.Button()
            SuspendLayout()
            LabelName.Location = New Point(12, 15)
            LabelName.Size = New Size(70, 20)
            LabelName.Text = "规格名称:"
            TextBoxName.Location = New Point(88, 12)
            TextBoxName.Size = New Size(180, 21)
            TextBoxName.Name = "TextBoxName"
            TextBoxName.TabIndex = 0
            LabelNumber.Location = New Point(12, 45)
            LabelNumber.Size = New Size(70, 20)
            LabelNumber.Text = "起始规格:"
            TextBoxNumber.Location = New Point(88, 42)
            TextBoxNumber.Size = New Size(180, 21)
            TextBoxNumber.Name = "TextBoxNumber"
            TextBoxNumber.TabIndex = 1
            TextBoxNumber.Text = "0"
            LabelStep.Location = New Point(12, 75)
            LabelStep.Size = New Size(70, 20)
            LabelStep.Text = "步长:"
            TextBoxStep.Location = New Point(88, 72)
            TextBoxStep.Size = New Size(180, 21)
            TextBoxStep.Name = "TextBoxStep"
            TextBoxStep.TabIndex = 2
            TextBoxStep.Text = "0"
            ButtonOk.Location = New Point(112, 108)
            ButtonOk.Size = New Size(75, 23)
            ButtonOk.Name = "ButtonOk"
            ButtonOk.TabIndex = 3
            ButtonOk.Text = "确定(&O)"
            ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            ButtonCancel.Location = New Point(193, 108)
            ButtonCancel.Size = New Size(75, 23)
            ButtonCancel.Name = "ButtonCancel"
            ButtonCancel.TabIndex = 4
            ButtonCancel.Text = "取消(&C)"
            AcceptButton = ButtonOk
            CancelButton = ButtonCancel
            ClientSize = New Size(282, 143)
            Controls.AddRange(New Control() {LabelName, TextBoxName, LabelNumber, TextBoxNumber, LabelStep, TextBoxStep, ButtonOk, ButtonCancel})
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            Name = "dlgEditGG"
            Text = "设置规格"
            ResumeLayout(False)
            PerformLayout()
        End Sub

        Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
            Dim number, stepValue As Double
            ' Unlike 插入定额, a blank box is rejected here, since TryParse fails on an empty string;
            ' parsing follows the current culture.
            If Not Double.TryParse(TextBoxNumber.Text.Trim(), number) Then
                Resource.ShowWarning("INPUT_NUN_VALUE")
                TextBoxNumber.Focus()
                Return
            End If
            ' Checked only after the start value has passed, so the focus lands on the first bad
            ' box.
            If Not Double.TryParse(TextBoxStep.Text.Trim(), stepValue) Then
                Resource.ShowWarning("INPUT_NUN_VALUE")
                TextBoxStep.Focus()
                Return
            End If
            ' The name is not checked and may be empty.
            m_GGName = TextBoxName.Text.Trim()
            m_GGNumber = number
            m_GGStep = stepValue
            m_Ok = True
            ' Setting DialogResult ends a modal ShowDialog; Close also closes a window that was
            ' opened with Show.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End Sub

    End Class

End Namespace
