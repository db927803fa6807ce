Imports System.Data.SqlClient

''' <summary>
''' The version steps' own data helper: runs one SQL text on the connection of the given
''' transaction (inside that transaction), or on a new connection made from a connection string.
''' </summary>
Public NotInheritable Class SqlHelp

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The command runs on the transaction's connection and is enlisted in it, as SqlClient
    ''' requires while a transaction is pending there; tr must be non-null, with its connection
    ''' still open.
    ''' </summary>
    Private Shared Function NewCommand(ByVal tr As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As SqlCommand
        Dim cmd As New SqlCommand(commandText, tr.Connection, tr)
        cmd.CommandType = commandType
        ' 0 means no time limit: the command waits as long as the server takes.
        cmd.CommandTimeout = 0
        Return cmd
    End Function

    ''' <summary>
    ''' Returns the affected row count, or -1 for statements that report none.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal tr As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As Integer
        Using cmd As SqlCommand = NewCommand(tr, commandType, commandText)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when no rows come back.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal tr As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As Object
        Using cmd As SqlCommand = NewCommand(tr, commandType, commandText)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Shared Function ExecuteDataset(ByVal tr As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As DataSet
        Using cmd As SqlCommand = NewCommand(tr, commandType, commandText)
            Dim ds As New DataSet()
            ' Fill leaves the already open connection open, so the transaction can continue
            ' afterwards.
            Using da As New SqlDataAdapter(cmd)
                da.Fill(ds)
            End Using
            Return ds
        End Using
    End Function

    ''' <summary>
    ''' Each call opens and disposes its own connection outside any caller's transaction, so its
    ''' work cannot be rolled back together with that transaction.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String) As Integer
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(commandText, cn)
                cmd.CommandType = commandType
                cmd.CommandTimeout = 0
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same pattern as the connection-string ExecuteNonQuery, but returns the first column of the
    ''' first row.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String) As Object
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(commandText, cn)
                cmd.CommandType = commandType
                cmd.CommandTimeout = 0
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Class
