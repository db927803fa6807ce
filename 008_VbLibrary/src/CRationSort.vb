''' <summary>
''' Pairs a display name with an integer id; ToString returns the name, so list controls show it
''' while ID gives back the key.
''' </summary>
Public Class CRationSort
    Private _Name As String
    Private _Id As Integer
    Public Sub New(ByVal name As String, ByVal id As Integer)
        _Name = name
        _Id = id
    End Sub
    Public Overrides Function ToString() As String
        Return _Name
    End Function
    Public ReadOnly Property ID() As Integer
        Get
            Return _Id
        End Get
    End Property
End Class
