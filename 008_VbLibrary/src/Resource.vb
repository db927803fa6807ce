Option Strict On
Option Explicit On

Imports System.Resources
Imports System.Reflection
Imports System.Globalization
Imports System.IO

''' <summary>
''' Singleton over the "VbLibrary.strings" resources of this assembly. The indexers look up with
''' CurrentCulture, not CurrentUICulture.
''' </summary>
Public Class Resource

    ''' <summary>
    ''' Created once by the shared constructor before any shared member runs, so Items and every
    ''' Show helper read the same instance.
    ''' </summary>
    Private Shared m_resource As Resource
    ''' <summary>
    ''' Exists on the single instance only, so the shared helpers reach it through m_resource.
    ''' </summary>
    Private m_resourcemanger As ResourceManager = Nothing

    Shared Sub New()
        m_resource = New Resource()
    End Sub

    Private Sub New()
        ' The resources are looked up in the assembly that defines this class. The base name must
        ' match the embedded resources, or the later GetString calls throw
        ' MissingManifestResourceException instead of returning Nothing.
        m_resourcemanger = New ResourceManager("VbLibrary.strings", Me.GetType().Assembly)
    End Sub

    Public Shared ReadOnly Property Items() As Resource
        Get
            Return m_resource
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As String
        Get
            Dim value As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            ' A missing key yields "" rather than Nothing.
            If value Is Nothing Then
                Return ""
            Else
                Return value
            End If
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            Dim value As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            If value Is Nothing Then
                Return ""
            Else
                ' Placeholders in the resource are filled from par, e.g. "Saved {0} rows" with 3
                ' gives "Saved 3 rows". A missing key returns before formatting, so a mismatch
                ' between placeholders and par can only throw for keys that exist.
                Return String.Format(System.Globalization.CultureInfo.CurrentCulture, value, par)
            End If
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String, ByVal separator As Char) As String()
        Get
            ' Appending "" turns a missing key's Nothing into "", so Split still runs and yields a
            ' one-element array holding "". Empty entries are kept: "a;;b" split on ';' gives
            ' {"a", "", "b"}.
            Dim a As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture) & ""
            Dim b() As String = CType(a.Split(New Char() {separator}), String())
            If b Is Nothing Then
                Return New String() {""}
            Else
                Return b
            End If
        End Get
    End Property

    ''' <summary>
    ''' name is the full manifest resource name; an unknown name returns Nothing.
    ''' </summary>
    Public Shared Function GetStream(ByVal name As String) As Stream
        ' This is the same assembly the ResourceManager reads, since this code runs in it.
        Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(name)
    End Function

#Region "MessageBox"

    ''' <summary>
    ''' The message body uses GetString without a culture and can be Nothing for a missing key.
    ''' Captions go through Item, so a missing caption becomes "".
    ''' </summary>
    Public Shared Sub ShowMessage(ByVal messageKey As String)
        ' GetString without a culture uses CurrentUICulture. The body and caption can therefore
        ' come from different cultures when the two culture settings differ.
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), _
            Resource.Items.Item("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowMessage(ByVal messageKey As String, ByVal ParamArray par() As Object)
        Dim ms As String = m_resource.m_resourcemanger.GetString(messageKey)
        ' Unlike the single-key overload, a missing key shows "" here. String.Format without a
        ' provider still formats par with CurrentCulture.
        MessageBox.Show(If(ms Is Nothing, "", String.Format(ms, par)), _
            Resource.Items.Item("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowWarning(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), _
            Resource.Items.Item("KEY_CAPTION_WARNING"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Shared Sub ShowError(ByVal messageKey As String)
        MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), _
            Resource.Items.Item("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' With dFirstButton False, No is the default button, so Enter answers No. Returns True only
    ''' for Yes.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal messageKey As String, Optional ByVal dFirstButton As Boolean = True) As Boolean
        ' The default first button makes Yes answer Enter.
        If dFirstButton Then
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), _
                Resource.Items.Item("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        Else
            Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), _
                Resource.Items.Item("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
        End If

    End Function

    ''' <summary>
    ''' Always defaults to No.
    ''' </summary>
    Public Shared Function ShowYesNo(ByVal key As String, ByVal ParamArray par() As Object) As Boolean
        ' Item(key, par) already turns a missing key into "" and formats with CurrentCulture.
        Return MessageBox.Show(m_resource.Item(key, par), _
            Resource.Items.Item("KEY_CAPTION_YESNO"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        ' Only OK returns True. Cancel, Esc or closing the box gives Cancel and so False. The
        ' caption comes from the resource key exactly as spelled here.
        Return MessageBox.Show(m_resource.m_resourcemanger.GetString(messageKey), _
            Resource.Items.Item("KEY_CAPTION_OKCANCLE"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK
    End Function
#End Region

End Class
