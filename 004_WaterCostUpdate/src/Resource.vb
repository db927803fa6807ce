''' <summary>
''' The updater's messages: the "WaterCost.Update.strings" table and its message boxes.
''' </summary>
Public Class Resource
    ''' <summary>
    ''' One shared instance, built when the class is first used, owns the ResourceManager, and the
    ''' default Item property looks keys up in the current culture. The Show helpers take both the
    ''' message text and the caption through that property, so every caption key must also be in the
    ''' table.
    ''' </summary>
    Private Shared m_resource As Resource = New Resource()
    Private m_resourcemanger As Resources.ResourceManager = Nothing

    Private Sub New()
        m_resourcemanger = New Resources.ResourceManager("WaterCost.Update.strings", Me.GetType.Assembly)
    End Sub

    Public Shared ReadOnly Property Items() As Resource
        Get
            Return m_resource
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String, ByVal ParamArray par() As Object) As String
        Get
            Dim str As String = m_resourcemanger.GetString(key, System.Globalization.CultureInfo.CurrentCulture)
            ' A key missing from the table gives an empty string, so callers never get Nothing.
            If str Is Nothing Then Return ""
            ' Placeholders such as {0} take the par values in order; a placeholder beyond par
            ' throws FormatException.
            Return String.Format(System.Globalization.CultureInfo.CurrentCulture, str, par)
        End Get
    End Property

    Public Shared Sub ShowMessage(ByVal messageKey As String)
        MessageBox.Show(Items(messageKey), Items("KEY_CAPTION_MESSAGE"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub ShowError(ByVal messageKey As String)
        MessageBox.Show(Items(messageKey), Items("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Shared Function ShowOkCancel(ByVal messageKey As String) As Boolean
        ' True only when OK is pressed; Cancel or closing the box gives False.
        Return MessageBox.Show(Items(messageKey), Items("KEY_CAPTION_OKCANCLE"), _
          MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK
    End Function

End Class
