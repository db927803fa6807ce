' Looks up localized strings in the "VersionControl.strings" resource table and shows them in
' Windows Forms message boxes. One shared instance owns the ResourceManager. The default Item
' properties read text for CurrentCulture. The shared Show methods take message text straight from
' that manager and get their captions through Item.
Option Strict On
Imports System.Windows.Forms

Public Class Resource
    ''' <summary>
    ''' Built the first time the class is touched, so Items and every Show method share this one
    ''' ResourceManager.
    ''' </summary>
    Private Shared m_resource As Resource = New Resource()
    Private m_resourcemanger As Resources.ResourceManager = Nothing

    Private Sub New()
        ' The table is found by base name inside the assembly that defines this class.
        m_resourcemanger = New Resources.ResourceManager("VersionControl.strings", Me.GetType.Assembly)
    End Sub

    Public Shared ReadOnly Property Items() As Resource

        Get
            Return m_resource
        End Get
    End Property

    ''' <summary>
    ''' GetString returns Nothing for an absent key; this overload maps that to "", so callers never
    ''' receive Nothing.
    ''' </summary>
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
    ''' The stored text acts as the format pattern: text "Found {0} in {1}" with par {3, "x"} gives
    ''' "Found 3 in x". An absent key returns "" and skips formatting.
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

    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            Dim strs As String = m_resourcemanger.GetString(key, _
              System.Globalization.CultureInfo.CurrentCulture)
            If strs Is Nothing Then
                strs = ""
            End If
            ' Empty entries are kept: "a;b;;c" split on ';' gives {"a", "b", "", "c"}. An absent
            ' key splits "" into a one-element array holding "".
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

    ''' <summary>
    ''' Reads a manifest resource of the executing assembly rather than going through the
    ''' culture-aware manager. It yields Nothing when no resource has that name, and the caller owns
    ''' the stream.
    ''' </summary>
    Public Shared Function GetStream(ByVal name As String) As IO.Stream
        Return Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(name)
    End Function

#Region "static methods"
    ' Public Shared 'handy' methods to get the MessageBox
    Public Shared Sub ShowMessage(ByVal messageKey As String)
        ' No culture is passed here, so the manager picks the text by its default UI culture,
        ' while the caption goes through Item with CurrentCulture.
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_MESSAGE"), _
          MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowMessage(ByVal messageKey As String, ByVal ParamArray par() As Object)
        Dim ms As String = m_resource.m_resourcemanger.GetString(messageKey)
        MessageBox.Show(If(ms Is Nothing, "", String.Format(ms, par)), Items("KEY_CAPTION_MESSAGE"), _
          MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowWarning(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_WARNING"), _
          MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Shared Sub ShowError(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_ERROR"), _
          MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' With True, Yes stays the default button; with False, No becomes the default, so Enter
    ''' declines. Only Yes returns True.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As Boolean
        If dFirstButton Then
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_YESNO"), _
              MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        Else
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_YESNO"), _
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
        End If
    End Function

    ''' <summary>
    ''' The text is formatted through Item, and No is always the default button.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal key As String, ByVal ParamArray par() As Object) As Boolean
        Return MessageBox.Show(m_resource.Item(key, par), Resource.Items("KEY_CAPTION_YESNO"), _
          MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function


    ''' <summary>
    ''' Closing the box counts as Cancel, so only OK returns True.
    ''' </summary>
    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), Items("KEY_CAPTION_OKCANCLE"), _
          MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK
    End Function

#End Region

End Class
