Imports System.Data.Sql

''' <summary>
''' The SQL Server instances visible on the network, for the server list of the login dialog.
''' </summary>
Public NotInheritable Class SqlServerList

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Names as a connection string takes them: "SERVER" for a default instance, "SERVER\INSTANCE"
    ''' for a named one; sorted, each once. Searching the network takes a few seconds.
    ''' </summary>
    Public Shared Function GetList() As String()
        Dim table As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources()
        Dim names As New List(Of String)
        For Each row As DataRow In table.Rows
            Dim server As String = row("ServerName").ToString()
            Dim instance As String = row("InstanceName").ToString()
            If instance.Length > 0 Then server = server & "\" & instance
            If server.Length > 0 AndAlso Not names.Contains(server) Then names.Add(server)
        Next
        names.Sort(StringComparer.OrdinalIgnoreCase)
        Return names.ToArray()
    End Function

End Class
