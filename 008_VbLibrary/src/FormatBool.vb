' Formats Boolean values as "1" or "0". GetFormat returns this object when String.Format or a
' similar caller asks for an ICustomFormatter. Format then decides for each argument whether to
' pass the format on to the value or map the value to a digit.
Option Explicit On

Public Class FormatBool
    Implements IFormatProvider, ICustomFormatter

    Function GetFormat(ByVal service As Type) As Object Implements IFormatProvider.GetFormat
        If service.ToString = GetType(ICustomFormatter).ToString Then
            Return Me
        End If
        Return Nothing
    End Function

    Public Function Format(ByVal theformat As String, ByVal arg As Object, ByVal provider As System.IFormatProvider) As String Implements System.ICustomFormatter.Format
        Dim result As String
        ' With no format string, the argument gets default composite formatting, so Nothing
        ' becomes an empty string.
        If theformat Is Nothing Then
            result = String.Format("{0}", arg)
            Return result
        End If

        Dim l As Integer = theformat.Length
        ' A format starting with "I" sends every non-null value through the Boolean conversion
        ' below, so 5 gives "1". Other formats convert only Booleans and Nothing, and Nothing
        ' converts to False and gives "0".
        If theformat.StartsWith("I") Then 'head only
            If arg Is Nothing Then
                Return String.Format("{0}", arg)
            End If
        Else
            If TypeOf arg Is IFormattable Then
                ' The requested format is passed on to the value.
                Return CType(arg, IFormattable).ToString(theformat, provider)
            ElseIf arg IsNot Nothing AndAlso Not TypeOf arg Is Boolean Then
                Return arg.ToString
            End If
        End If
        If CType(arg, Boolean) Then 'True
            result = "1"
        Else 'False
            result = "0"
        End If
        Return result
    End Function

End Class
