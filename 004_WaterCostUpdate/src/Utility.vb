Imports Microsoft.Win32

''' <summary>
''' The updater's registry and file helpers.
''' </summary>
Public NotInheritable Class Utility

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads a string value under HKEY_LOCAL_MACHINE\subKey. False when the key or the value is not there.
    ''' </summary>
    Public Shared Function ReadReg(ByVal subKey As String, ByVal name As String, ByRef value As String) As Boolean
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(subKey)
                If key Is Nothing Then Return False
                Dim obj As Object = key.GetValue(name)
                If obj Is Nothing Then Return False
                value = obj.ToString()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a string value under HKEY_LOCAL_MACHINE\subKey, creating the key. False when it cannot.
    ''' </summary>
    Public Shared Function WriteReg(ByVal subKey As String, ByVal name As String, ByVal value As String) As Boolean
        Try
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(subKey)
                key.SetValue(name, value)
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves a file, making the target folder. A missing source is left alone. An existing target
    ''' is replaced only when overwrite is True; otherwise the source stays where it is.
    ''' </summary>
    Public Shared Sub MoveFile(ByVal srcFile As String, ByVal dstFile As String, ByVal overwrite As Boolean)
        If Not IO.File.Exists(srcFile) Then Return
        If IO.File.Exists(dstFile) Then
            If Not overwrite Then Return
            IO.File.Delete(dstFile)
        End If
        Dim dir As String = IO.Path.GetDirectoryName(dstFile)
        If dir <> "" Then IO.Directory.CreateDirectory(dir)
        IO.File.Move(srcFile, dstFile)
    End Sub

    ''' <summary>
    ''' Writes the file that the updater carries under the given name to path. A name the updater
    ''' does not carry is left out (nothing written); False only when the write fails.
    ''' </summary>
    Public Shared Function WriteFile(ByVal name As String, ByVal path As String) As Boolean
        Using src As IO.Stream = GetType(Utility).Assembly.GetManifestResourceStream(name)
            If src Is Nothing Then Return True
            Try
                Dim dir As String = IO.Path.GetDirectoryName(path)
                If dir <> "" Then IO.Directory.CreateDirectory(dir)
                Using dst As IO.FileStream = IO.File.Create(path)
                    src.CopyTo(dst)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Using
    End Function

End Class
