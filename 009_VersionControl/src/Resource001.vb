' Reads message text from the separate "VersionControl.strings001" table, but every dialog caption
' still comes from Resource. The Show methods therefore rely on two shared instances, and the
' caption keys must exist in the first table, not in this one. The Item overloads read only
' strings001 and turn missing keys into "".
Option Strict On
Imports System.Windows.Forms

Public Class Resource001
    ''' <summary>
    ''' Created once on first use of the class; Items hands out this same instance.
    ''' </summary>
    Private Shared m_resource As Resource001 = New Resource001()
    Private m_resourcemanger As Resources.ResourceManager = Nothing

    Private Sub New()
        ' Same assembly as Resource but a different base name, so a key with the same name can
        ' hold different text in each table.
        m_resourcemanger = New Resources.ResourceManager("VersionControl.strings001", Me.GetType.Assembly)
    End Sub

    Public Shared ReadOnly Property Items() As Resource001

        Get
            Return m_resource
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Dim str As String
            str = m_resourcemanger.GetString(key, _
              System.Globalization.CultureInfo.CurrentCulture)
            If str Is Nothing Then
                Return ""
            Else
                Return str
            End If
        End Get
    End Property

    ''' <summary>
    ''' Formatting follows CurrentCulture: a "{0:N2}" pattern with 1234.5 gives "1,234.50" under
    ''' en-US.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            Dim str As String
            str = m_resourcemanger.GetString(key, _
              System.Globalization.CultureInfo.CurrentCulture)
            If str Is Nothing Then
                Return ""
            Else
                Return String.Format(System.Globalization.CultureInfo.CurrentCulture, str, par)
            End If
        End Get
    End Property

    ''' <summary>
    ''' "x,,y" split on ',' gives three items with "" in the middle; a missing key gives a single
    ''' "".
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim strs As String = m_resourcemanger.GetString(key, _
              System.Globalization.CultureInfo.CurrentCulture)
            If strs Is Nothing Then
                strs = ""
            End If
            Dim strsArray As String() = strs.Split(New Char() {separator})
            If strsArray Is Nothing Then
                Dim returnBlank(0) As String
                returnBlank(0) = ""
                Return returnBlank
            Else
                Return strsArray
            End If
        End Get
    End Property

    Public Shared Function GetStream(ByVal name As String) As IO.Stream
        Return Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(name)
    End Function

#Region "static methods"
    ' Public Shared 'handy' methods to get the MessageBox
    Public Shared Sub ShowMessage(ByVal messageKey As String)
        ' Reading Resource.Items here runs Resource's shared initializer if it has not run yet.
        ' The caption comes from that table.
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_MESSAGE"), _
          MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowMessage(ByVal messageKey As String, ByVal ParamArray par() As Object)
        ' String.Format without a provider formats numbers and dates in the current culture. A
        ' missing key shows "" and ignores par.
        Dim ms As String = m_resource.m_resourcemanger.GetString(messageKey)
        MessageBox.Show(If(ms Is Nothing, "", String.Format(ms, par)), Resource.Items("KEY_CAPTION_MESSAGE"), _
          MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowWarning(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_WARNING"), _
          MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Shared Sub ShowError(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_ERROR"), _
          MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' With False, the default moves to No, so pressing Enter answers No. Only Yes returns True.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As Boolean
        If dFirstButton Then
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_YESNO"), _
              MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        Else
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_YESNO"), _
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
        End If
    End Function

    Public Shared Function ShowYesNo(ByVal key As String, ByVal ParamArray par() As Object) As Boolean
        ' The text is formatted from this class's own table through Item, the caption comes from
        ' Resource, and No is the default button.
        Return MessageBox.Show(m_resource.Item(key, par), Resource.Items("KEY_CAPTION_YESNO"), _
          MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function


    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        ' Dismissing the box returns Cancel, so True means the user chose OK.
        Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Resource.Items("KEY_CAPTION_OKCANCLE"), _
          MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK
    End Function

#End Region

End Class
