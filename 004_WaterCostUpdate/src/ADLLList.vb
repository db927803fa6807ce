Imports System.Runtime.InteropServices

''' <summary>
''' The updater's calls into the dongle (加密锁) driver A.dll: key user id, registered version,
''' hardware id, and writing the new version into the key.
''' </summary>
Public NotInheritable Class ADLLList

    Private Sub New()
    End Sub

    <DllImport("A", EntryPoint:="U", ExactSpelling:=True, CharSet:=CharSet.Ansi)> _
    Public Shared Function U() As Integer
    End Function

    <DllImport("A", EntryPoint:="R", ExactSpelling:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function ReadVersion() As Integer
    End Function

    <DllImport("A", EntryPoint:="H", ExactSpelling:=True, CharSet:=CharSet.Ansi)> _
    Public Shared Function H() As UInt32
    End Function

    <DllImport("A", EntryPoint:="W", ExactSpelling:=True, CharSet:=CharSet.Ansi)> _
    Public Shared Function W(ByVal Version As String) As Boolean
    End Function

    <DllImport("A", EntryPoint:="T", ExactSpelling:=True, CharSet:=CharSet.Ansi)> _
    Public Shared Function T(ByVal code As String) As Integer
    End Function

    ''' <summary>
    ''' The version registered in the key, e.g. 201603.
    ''' </summary>
    Public Shared ReadOnly Property R() As Integer
        Get
            Return ReadVersion()
        End Get
    End Property

End Class
