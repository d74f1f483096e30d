Imports System.Data.SqlClient

Namespace DataLayer

    ''' <summary>
    ''' Shared helpers that run server-level queries through SqlHelper on FoundationConnstr.ConnStr,
    ''' so FoundationConnstr.Initial must have succeeded before any of them is called.
    ''' </summary>
    Public Class DBUtility

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Returns True at once when Initial was given a local server name. Otherwise, for each
        ''' database that PR_OPEN_ITEMS lists in its first column, it checks whether the .mdf path
        ''' the server reports exists on this machine. An empty list yields True; one missing file
        ''' or any error yields False.
        ''' </summary>
        Public Shared Function IsLocal() As Boolean
            If FoundationConnstr.IsLocal Then
                Return True
            Else
                Dim bLocal As Boolean = True
                Dim reader As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_OPEN_ITEMS]")
                Try
                    While reader.Read()
                        ' The name is bracketed with each "]" doubled, so a]b becomes [a]]b] and
                        ' stays one identifier; only the file whose name ends in .mdf is read.
                        Dim fileName As String = Convert.ToString(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("select rtrim(filename) from {0}..sysfiles where right(rtrim(filename),4)='.mdf'", "[" & reader.GetString(0).Replace("]", "]]") & "]")))
                        If Not System.IO.File.Exists(fileName) Then
                            bLocal = False
                            Exit While
                        End If
                    End While
                Catch ex As Exception
                    bLocal = False
                Finally
                    reader.Close()
                End Try
                Return bLocal
            End If
        End Function

        ''' <summary>
        ''' Runs the statement stored under the resource key "BACKUP_DATABSE" with the database and
        ''' target file. On any error it writes the message to debug output and returns False
        ''' instead of throwing.
        ''' </summary>
        Public Shared Function BackupDataBase(ByVal dbName As String, ByVal fileName As String) As Boolean
            Dim bOk As Boolean
            Try
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("BACKUP_DATABSE", dbName, fileName))
                bOk = True
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
            End Try
            Return bOk
        End Function

        Public Shared Function RestoreDataBase(ByRef dbName As String, ByVal fromFileName As String, ByVal toDir As String) As Boolean
            ' dbName is ByRef: when it is Nothing or empty, "GS" plus the 32 hex digits of a new
            ' GUID is used and handed back to the caller.
            If dbName Is Nothing OrElse dbName.Length = 0 Then dbName = "GS" & Guid.NewGuid().ToString("N")
            Dim logicalData, logicalLog As String
            Dim reader As SqlDataReader = Nothing
            Dim bOk As Boolean
            Try
                ' The first row supplies the logical data name and the second the logical log
                ' name, so the resource query must return them in that order. Errors here are not
                ' caught and reach the caller, though the reader is still closed.
                reader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("GET_LOGICALNAME", fromFileName))
                reader.Read()
                logicalData = reader.GetString(0)
                reader.Read()
                logicalLog = reader.GetString(0)
            Finally
                If Not reader Is Nothing Then reader.Close()
            End Try

            Try
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("RESTORE_DATABASE", dbName, fromFileName, toDir, Convert.ToInt32(Integer.MaxValue), FoundationConnstr.UserName, logicalData, logicalLog))
                bOk = True
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
            End Try
            Return bOk
        End Function

        Public Shared Function GetFileSize() As Integer
            ' sysaltfiles counts size in 8 KB pages, so *8 gives KB and /1024 gives MB over all
            ' server files; 1280 pages give 10240 KB, which is 10 MB. Integer division drops any
            ' remainder.
            Return Convert.ToInt32(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT SUM(SIZE)*8/1024  FROM MASTER..SYSALTFILES"))
        End Function

        ''' <summary>
        ''' With dbName Nothing, a match in any listed database counts. Otherwise a match inside
        ''' dbName itself is ignored, so a database is not reported as clashing with its own item
        ''' name.
        ''' </summary>
        Public Shared Function ExistsProjectName(ByVal itemName As String, ByVal dbName As String) As Boolean
            Dim reader As SqlDataReader
            Dim names As New System.Collections.Specialized.StringCollection
            reader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_OPEN_ITEMS]")
            While reader.Read()
                names.Add(reader.GetString(0))
            End While
            reader.Close()

            Dim i As Integer
            For i = 0 To names.Count - 1
                Try
                    ' The comparison is case-sensitive. A database without ITEMSETUP, or with an
                    ' empty one whose Nothing result makes Equals throw, is caught below and
                    ' skipped.
                    If SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", "[" & names(i).Replace("]", "]]") & "]")).Equals(itemName) Then
                        If dbName Is Nothing Then Return True
                        If Not names(i).Equals(dbName) Then Return True
                    End If
                Catch ex As Exception
                    Debug.WriteLine(ex.Message)
                End Try
            Next
            Return False
        End Function

        Public Shared Function ExistsDbName(ByVal dbName As String) As Boolean
            ' COUNT(*) comes back as a boxed Integer, so Equals(1) is True only for exactly one
            ' row; doubling quotes keeps the name inside the literal.
            If SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT COUNT(*) FROM MASTER..sysdatabases WHERE NAME='{0}'", Replace(dbName, "'", "''"))).Equals(1) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Sub RestoreOneDb(ByVal dbName As String, ByVal fileName As String)
            ' Attaches a database from its single data file through the system procedure, with
            ' quotes doubled in both names; errors reach the caller.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("EXEC sp_attach_single_file_db @dbname = '{0}', @physname = '{1}'", Replace(dbName, "'", "''"), Replace(fileName, "'", "''")))
        End Sub

        Public Shared Sub ClearUsers(ByVal dbName As String)
            Try
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("CLEAR_USERS", dbName, FoundationConnstr.UserName, Convert.ToInt32(Integer.MaxValue)))
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same search and matching rules as ExistsProjectName.
        ''' </summary>
        Public Shared Function ExistsItemName(ByVal itemName As String, ByVal dbName As String) As Boolean
            Dim reader As SqlDataReader
            Dim names As New System.Collections.Specialized.StringCollection
            reader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_OPEN_ITEMS]")
            While reader.Read()
                names.Add(reader.GetString(0))
            End While
            reader.Close()

            Dim i As Integer
            For i = 0 To names.Count - 1
                Try
                    If SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", "[" & names(i).Replace("]", "]]") & "]")).Equals(itemName) Then
                        If dbName Is Nothing Then Return True
                        If Not names(i).Equals(dbName) Then Return True
                    End If
                Catch ex As Exception
                    Debug.WriteLine(ex.Message)
                End Try
            Next
            Return False
        End Function

    End Class

End Namespace
