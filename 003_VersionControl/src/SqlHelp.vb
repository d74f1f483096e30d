Imports System.Data.SqlClient

''' <summary>
''' Runs the upgrade scripts of VerInfo on the transaction's connection, inside the transaction.
''' </summary>
Public NotInheritable Class SqlHelp
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs inside the caller's transaction, so committing or rolling back stays with the caller.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal transaction As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As Integer
        Using cmd As SqlCommand = CreateCommand(transaction, commandType, commandText)
            ' The Using disposes only the command; the connection and the transaction stay open.
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Shared Function ExecuteScalar(ByVal transaction As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As Object
        Using cmd As SqlCommand = CreateCommand(transaction, commandType, commandText)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function CreateCommand(ByVal transaction As SqlTransaction, ByVal commandType As CommandType, ByVal commandText As String) As SqlCommand
        ' Both the connection and the transaction come from the transaction, because SqlClient
        ' refuses to run a command on a connection with a pending local transaction unless the
        ' command is enlisted in it.
        Dim cmd As New SqlCommand(commandText, transaction.Connection, transaction)
        cmd.CommandType = commandType
        Return cmd
    End Function
End Class
