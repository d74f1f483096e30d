Imports System.Data.SqlClient

Namespace DataLayer

    ''' <summary>
    ''' Shared data-access helpers: each Execute* takes a connection string (a connection of its own,
    ''' closed afterwards) or an open/closed SqlConnection (left as it was found), then either a
    ''' command type, text and parameters, or a stored procedure name and its values by position.
    ''' </summary>
    Public NotInheritable Class SqlHelper

        ''' <summary>
        ''' Parameter templates of stored procedures, keyed by connection string, a colon and the
        ''' procedure name, so one procedure name on two databases gets two entries. Every caller
        ''' shares it for the life of the process, nothing removes entries, and each read and write
        ''' locks on it.
        ''' </summary>
        Private Shared ReadOnly m_ParamCache As New Hashtable()

        Private Sub New()
        End Sub

#Region "ExecuteNonQuery"
        ''' <summary>
        ''' The Using disposes the new connection once the inner overload returns; because the
        ''' connection starts closed, the inner call opens it and closes it again in its Finally.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
            Using conn As New SqlConnection(connectionString)
                Return ExecuteNonQuery(conn, commandType, commandText, commandParameters)
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
            Dim mustClose As Boolean
            ' mustClose comes back True only when PrepareCommand had to open the connection, so a
            ' connection the caller opened is never closed here.
            Dim cmd As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters, mustClose)
            Try
                Return cmd.ExecuteNonQuery()
            Finally
                ' Clearing detaches the caller's SqlParameter objects from this command, since
                ' SqlClient lets a parameter belong to only one collection; without it, passing
                ' the same parameters to a second call would throw.
                cmd.Parameters.Clear()
                If mustClose Then connection.Close()
            End Try
        End Function

        Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues() As Object) As Integer
            Using conn As New SqlConnection(connectionString)
                Return ExecuteNonQuery(conn, spName, parameterValues)
            End Using
        End Function

        ''' <summary>
        ''' Values are matched by position to the procedure's parameters as GetSpParameters finds
        ''' them; with no values the procedure is called with no parameters at all.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(ByVal connection As SqlConnection, ByVal spName As String, ByVal ParamArray parameterValues() As Object) As Integer
            Return ExecuteNonQuery(connection, CommandType.StoredProcedure, spName, GetSpParameters(connection, spName, parameterValues))
        End Function
#End Region

#Region "ExecuteDataset"
        Public Shared Function ExecuteDataset(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As DataSet
            Using conn As New SqlConnection(connectionString)
                Return ExecuteDataset(conn, commandType, commandText, commandParameters)
            End Using
        End Function

        Public Shared Function ExecuteDataset(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As DataSet
            Dim mustClose As Boolean
            Dim cmd As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters, mustClose)
            Try
                Dim ds As New DataSet()
                ' Fill finds the connection already open and leaves it open, so closing stays with
                ' the Finally below; each result set of the command becomes one table in ds.
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(ds)
                End Using
                Return ds
            Finally
                cmd.Parameters.Clear()
                If mustClose Then connection.Close()
            End Try
        End Function

        Public Shared Function ExecuteDataset(ByVal connection As SqlConnection, ByVal spName As String, ByVal ParamArray parameterValues() As Object) As DataSet
            Return ExecuteDataset(connection, CommandType.StoredProcedure, spName, GetSpParameters(connection, spName, parameterValues))
        End Function
#End Region

#Region "ExecuteReader"
        ''' <summary>
        ''' The reader owns its own connection: closing the reader closes it.
        ''' </summary>
        Public Shared Function ExecuteReader(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As SqlDataReader
            ' No Using here: disposing the connection on return would close it under the reader,
            ' so the CloseConnection behaviour of the next overload is what releases it.
            Return ExecuteReader(New SqlConnection(connectionString), commandType, commandText, commandParameters)
        End Function

        ''' <summary>
        ''' A connection that was closed is opened here and closed again when the reader closes; an
        ''' open one stays open.
        ''' </summary>
        Public Shared Function ExecuteReader(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As SqlDataReader
            Dim mustClose As Boolean
            Dim cmd As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters, mustClose)
            Try
                Dim reader As SqlDataReader
                If mustClose Then
                    reader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                Else
                    reader = cmd.ExecuteReader()
                End If
                ' Output parameters are filled when the reader closes, so they stay attached.
                Dim canClear As Boolean = True
                ' One Output, InputOutput or ReturnValue parameter keeps the whole collection
                ' attached, input parameters included, so all of those objects stay in this
                ' command's collection.
                For Each p As SqlParameter In cmd.Parameters
                    If p.Direction <> ParameterDirection.Input Then canClear = False
                Next
                If canClear Then cmd.Parameters.Clear()
                Return reader
            Catch
                ' On failure no reader exists to close the connection, so a connection opened here
                ' is closed before the exception goes on; on success the reader takes over that
                ' duty.
                If mustClose Then connection.Close()
                Throw
            End Try
        End Function

        Public Shared Function ExecuteReader(ByVal connection As SqlConnection, ByVal spName As String, ByVal ParamArray parameterValues() As Object) As SqlDataReader
            Return ExecuteReader(connection, CommandType.StoredProcedure, spName, GetSpParameters(connection, spName, parameterValues))
        End Function
#End Region

#Region "ExecuteScalar"
        Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
            Using conn As New SqlConnection(connectionString)
                Return ExecuteScalar(conn, commandType, commandText, commandParameters)
            End Using
        End Function

        Public Shared Function ExecuteScalar(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
            Dim mustClose As Boolean
            Dim cmd As SqlCommand = PrepareCommand(connection, commandType, commandText, commandParameters, mustClose)
            Try
                ' ExecuteScalar gives the first column of the first row, Nothing when there are no
                ' rows and DBNull.Value when that cell is NULL.
                Return cmd.ExecuteScalar()
            Finally
                cmd.Parameters.Clear()
                If mustClose Then connection.Close()
            End Try
        End Function

        Public Shared Function ExecuteScalar(ByVal connection As SqlConnection, ByVal spName As String, ByVal ParamArray parameterValues() As Object) As Object
            Return ExecuteScalar(connection, CommandType.StoredProcedure, spName, GetSpParameters(connection, spName, parameterValues))
        End Function
#End Region

        Private Shared Function PrepareCommand(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter, ByRef mustClose As Boolean) As SqlCommand
            ' The flag is taken before opening, so it records whether this call did the opening;
            ' each Execute method passes it on to its Finally or Catch.
            mustClose = connection.State <> ConnectionState.Open
            If mustClose Then connection.Open()
            Dim cmd As New SqlCommand(commandText, connection)
            cmd.CommandType = commandType
            If commandParameters IsNot Nothing Then
                For Each p As SqlParameter In commandParameters
                    If p Is Nothing Then Continue For
                    ' SqlClient does not send a parameter whose Value is Nothing, so the procedure
                    ' would use its default or fail for a missing argument; DBNull.Value sends an
                    ' explicit NULL instead. Output parameters are left as they are.
                    If (p.Direction = ParameterDirection.Input OrElse p.Direction = ParameterDirection.InputOutput) AndAlso p.Value Is Nothing Then p.Value = DBNull.Value
                    ' Mono refuses a decimal declared with precision 0 and a scale once its value is padded to that scale.
                    If p.SqlDbType = SqlDbType.Decimal AndAlso p.Precision = 0 AndAlso p.Scale > 0 Then p.Precision = 38
                    cmd.Parameters.Add(p)
                Next
            End If
            Return cmd
        End Function

        ''' <summary>
        ''' Parameters of spName as the server declares them (without @RETURN_VALUE), discovered once
        ''' per connection string and procedure, given the values in declared order. A value that is
        ''' itself a SqlParameter gives its Value.
        ''' </summary>
        Private Shared Function GetSpParameters(ByVal connection As SqlConnection, ByVal spName As String, ByVal values() As Object) As SqlParameter()
            ' No values means no lookup, no server round trip and no change to the cache.
            If values Is Nothing OrElse values.Length = 0 Then Return New SqlParameter() {}
            Dim key As String = connection.ConnectionString & ":" & spName
            Dim cached() As SqlParameter
            SyncLock m_ParamCache
                cached = CType(m_ParamCache(key), SqlParameter())
            End SyncLock
            ' The lock covers only the lookup and the store, so discovery against the server runs
            ' unlocked; two threads missing the same key may both discover, and the later store
            ' replaces the earlier.
            If cached Is Nothing Then
                cached = DiscoverParameters(connection, spName)
                SyncLock m_ParamCache
                    m_ParamCache(key) = cached
                End SyncLock
            End If
            Dim result(cached.Length - 1) As SqlParameter
            For i As Integer = 0 To cached.Length - 1
                ' Each call works on clones, so the values set here and the one-collection rule of
                ' SqlParameter never touch the cached templates; SqlParameter implements Clone
                ' explicitly, hence the cast to ICloneable.
                result(i) = CType(CType(cached(i), ICloneable).Clone(), SqlParameter)
                Dim v As Object = values(i)
                If TypeOf v Is IDataParameter Then v = CType(v, IDataParameter).Value
                ' Example: for a procedure declaring @a and @b, values (5, Nothing) give @a = 5
                ' and @b = DBNull.Value; a SqlParameter passed as a value contributes only its
                ' Value, and its name and direction are ignored.
                result(i).Value = If(v, DBNull.Value)
            Next
            Return result
        End Function

        Private Shared Function DiscoverParameters(ByVal connection As SqlConnection, ByVal spName As String) As SqlParameter()
            Dim mustClose As Boolean = connection.State <> ConnectionState.Open
            If mustClose Then connection.Open()
            Try
                Dim cmd As New SqlCommand(spName, connection)
                cmd.CommandType = CommandType.StoredProcedure
                ' DeriveParameters asks the server for the procedure's declared parameters and
                ' needs an open connection, hence the opening above.
                SqlCommandBuilder.DeriveParameters(cmd)
                Dim list As New List(Of SqlParameter)
                For Each p As SqlParameter In cmd.Parameters
                    ' The return value is dropped so that the remaining parameters line up one to
                    ' one with the caller's positional values.
                    If p.Direction <> ParameterDirection.ReturnValue Then list.Add(p)
                Next
                cmd.Parameters.Clear()
                Return list.ToArray()
            Finally
                ' A connection opened only for discovery is closed again, also when
                ' DeriveParameters throws, for example on an unknown procedure name.
                If mustClose Then connection.Close()
            End Try
        End Function

    End Class

End Namespace
