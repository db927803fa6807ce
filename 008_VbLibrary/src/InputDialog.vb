''' <summary>
''' Provides a modal prompt form plus GetInput helpers that ask the user for a string or a number.
''' Both helpers reuse one lazily created dialog and set its caption, label and default text before
''' each modal show. A blank string or an unparsable number re-prompts by calling the same method
''' again. Cancel returns "" for text or NaN for numbers.
''' </summary>
Public Class InputDialog

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    Private Sub InputDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Focuses the input box on every activation, so the reused dialog is ready for typing each
        ' time it reappears.
        TextBoxInput.Focus()
    End Sub

    Private Sub InputDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
Public Class GetInput
    ''' <summary>
    ''' Created on the first call and shared by both methods, so each call must overwrite the title,
    ''' label and text it depends on.
    ''' </summary>
    Private Shared m_dlg As InputDialog
    ''' <summary>
    ''' 请求用户输入一个字符串
    ''' </summary>
    ''' <param name="caption">窗体标题</param>
    ''' <param name="description">提示标签</param>
    ''' <param name="defaultValue">默认值</param>
    ''' <returns>字符串或者空字符串(用户按取消)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetInputString(ByVal caption As String, ByVal description As String, _
        Optional ByVal defaultValue As String = "") As String
        If m_dlg Is Nothing Then
            m_dlg = New InputDialog
        End If
        m_dlg.Text = caption
        m_dlg.LabelDescription.Text = description
        m_dlg.TextBoxInput.Text = defaultValue
        If m_dlg.ShowDialog() = DialogResult.OK Then
            ' An OK with blank or whitespace-only input reopens the dialog with an empty default.
            ' Only Cancel leaves this loop with "".
            If m_dlg.TextBoxInput.Text.Trim.Length = 0 Then
                Return GetInputString(caption, description, "")
            Else
                Return m_dlg.TextBoxInput.Text.Trim
            End If
        Else
            Return ""
        End If

    End Function
    Public Shared Function GetInputDouble(ByVal caption As String, ByVal description As String, _
        Optional ByVal defaultValue As Double = Double.NaN) As Double
        If m_dlg Is Nothing Then
            m_dlg = New InputDialog
        End If
        m_dlg.Text = caption
        m_dlg.LabelDescription.Text = description
        If Double.IsNaN(defaultValue) Then
            m_dlg.TextBoxInput.Text = ""
        Else
            ' Strips trailing zeros for display. For example, 2.5 becomes "2.50000000" and then
            ' "2.5", while 3 becomes "3.00000000", then "3.", then "3".
            Dim str As String = defaultValue.ToString("0.00000000")
            m_dlg.TextBoxInput.Text = str.TrimEnd("0"c).TrimEnd("."c)
        End If
        Dim v As Double = Double.NaN
        If m_dlg.ShowDialog() = DialogResult.OK Then
            Try
                ' Any parse failure is caught and becomes NaN, which shows an error and
                ' re-prompts.
                v = Double.Parse(m_dlg.TextBoxInput.Text)
            Catch
                v = Double.NaN
            End Try
            If Double.IsNaN(v) Then
                Resource.ShowError("INPUT_NUN_VALUE")
                Return GetInputDouble(caption, description, Double.NaN)
            Else
                Return v
            End If
        Else
            ' NaN tells the caller the user cancelled; the same value also means "no default" on
            ' input.
            Return Double.NaN
        End If

    End Function
End Class
