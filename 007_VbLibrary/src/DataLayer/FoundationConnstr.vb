Imports System.Data.SqlClient
Imports System.ServiceProcess

Namespace DataLayer

    ''' <summary>
    ''' Holds process-wide connection and login state in shared fields. Initial sets the server
    ''' fields and ConnStr after a test connection succeeds, and LoginSql sets the user fields after
    ''' a password check, so Initial must run first.
    ''' </summary>
    Public NotInheritable Class FoundationConnstr

        Private Shared m_SqlSerName As String
        Private Shared m_SqlPassWord As String
        Private Shared m_BaseName As String
        Private Shared m_BasicConnstr As String
        Private Shared m_UserName As String
        Private Shared m_UserAbility As Integer
        Private Shared m_UserPassWord As String
        ''' <summary>
        ''' Set by Initial when it is given a name for this machine; DBUtility.IsLocal returns at
        ''' once when this is True.
        ''' </summary>
        Private Shared m_IsLocal As Boolean
        ''' <summary>
        ''' Filled by GetDataDir on its first call and never reset.
        ''' </summary>
        Private Shared m_DataDir As String
        Private Shared m_SqlUserName As String = ""

        ''' <summary>
        ''' Initial sets Ok, NoFoundation, LoginError and OtherError; the callers read the same values
        ''' as Success, JudgeConnectError and JudgeSerialError.
        ''' </summary>
        Public Enum DbConnetError
            Ok = 0
            NoFoundation = 1
            LoginError = 2
            OtherError = 3
            Success = Ok
            JudgeConnectError = LoginError
            JudgeSerialError = OtherError
        End Enum

        Public Shared ReadOnly Property IsLocal() As Boolean
            Get
                Return m_IsLocal
            End Get
        End Property

        Public Shared Property UserPassWord() As String
            Get
                Return m_UserPassWord
            End Get
            Set(ByVal value As String)
                m_UserPassWord = value
            End Set
        End Property

        Public Shared ReadOnly Property SqlUserName() As String
            Get
                Return m_SqlUserName
            End Get
        End Property

        Public Shared ReadOnly Property SqlPassWord() As String
            Get
                Return m_SqlPassWord
            End Get
        End Property

        Public Shared ReadOnly Property SqlServName() As String
            Get
                ' Initial stores "." for every local alias, so the display name maps it back to
                ' "(local)".
                If m_SqlSerName = "." Then
                    Return "(local)"
                Else
                    Return m_SqlSerName
                End If
            End Get
        End Property

        ''' <summary>
        ''' This is Nothing until Initial succeeds, and LoginSql returns False while it is empty.
        ''' </summary>
        Public Shared ReadOnly Property ConnStr() As String
            Get
                Return m_BasicConnstr
            End Get
        End Property

        Public Shared ReadOnly Property UserAbility() As Integer
            Get
                Return m_UserAbility
            End Get
        End Property

        Public Shared ReadOnly Property UserName() As String
            Get
                Return m_UserName
            End Get
        End Property

        Private Sub New()
        End Sub

        Public Shared Function GetDataDir() As String
            If m_DataDir Is Nothing Then
                ' Takes GsFoundation's primary file path from master and keeps what comes before
                ' the last backslash, so C:\Data\GsFoundation.mdf gives C:\Data. A path without a
                ' backslash is kept whole. The cache is checked only for Nothing, so a later
                ' Initial against another server does not refresh it.
                m_DataDir = SqlHelper.ExecuteScalar(m_BasicConnstr, CommandType.Text, "SELECT FILENAME FROM master..sysdatabases WHERE NAME='GsFoundation'").ToString()
                For i As Integer = m_DataDir.Length - 1 To 0 Step -1
                    If m_DataDir.Chars(i) = "\"c Then
                        m_DataDir = m_DataDir.Substring(0, i)
                        Exit For
                    End If
                Next
            End If
            Return m_DataDir
        End Function

        ''' <summary>
        ''' Applies the same MD5 engine transform that LoginSql applies before comparing, so its
        ''' output is in the form the SOFTUSER PassW column is compared against.
        ''' </summary>
        Public Shared Function EncyptString(ByVal s As String) As String
            Dim engine As New XCrypt.XCryptEngine
            engine.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.MD5)
            Dim sResult As String = engine.Encrypt(s)
            Return sResult
        End Function

        ''' <summary>
        ''' The input is a fixed literal, so every call returns the same SHA256 output.
        ''' </summary>
        Public Shared Function GetEncyptString() As String
            Dim engine As New XCrypt.XCryptEngine
            engine.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.SHA256)
            Return engine.Encrypt("PLACEHOLDER_SECRET")
        End Function

        Public Shared Function LoginSql(ByVal userName As String, ByVal passWord As String) As Boolean
            Dim ability As Integer
            ' Blank user names and a missing connection string fail at once without touching the
            ' server.
            If userName Is Nothing OrElse userName.Length = 0 OrElse m_BasicConnstr Is Nothing OrElse m_BasicConnstr.Length = 0 Then
                Return False
            End If

            Dim bOk As Boolean = False
            Dim cmd As SqlCommand
            Dim conn As SqlConnection
            Dim engine As New XCrypt.XCryptEngine
            engine.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.MD5)
            ' The comparison uses the transformed password, so SOFTUSER holds the transformed
            ' form. That form, not the typed text, ends up in m_UserPassWord.
            passWord = engine.Encrypt(passWord)

            conn = New SqlConnection(m_BasicConnstr)
            cmd = New SqlCommand
            ' The stored password and ability come back in output parameters. When no row matches,
            ' both stay DBNull and the check below leaves bOk False.
            cmd.CommandText = "SELECT @PASSWORD=PassW, @ABILITY=ABILITY FROM DBO.SOFTUSER WHERE USERNAME=@USERNAME"
            cmd.Connection = conn
            Try
                cmd.Parameters.Add("@USERNAME", CObj(userName))
                Dim param As SqlParameter = cmd.Parameters.Add("@PASSWORD", SqlDbType.VarChar, 50)
                param.Direction = ParameterDirection.Output
                param = cmd.Parameters.Add("@ABILITY", SqlDbType.Int)
                param.Direction = ParameterDirection.Output
                conn.Open()
                cmd.ExecuteNonQuery()
                If cmd.Parameters("@ABILITY").Value IsNot DBNull.Value AndAlso cmd.Parameters("@PASSWORD").Value IsNot DBNull.Value Then
                    ability = CInt(cmd.Parameters("@ABILITY").Value)
                    ' The comparison is ordinal, so case and culture both matter.
                    If String.CompareOrdinal(passWord, cmd.Parameters("@PASSWORD").Value.ToString()) = 0 Then bOk = True
                End If
            Catch ex As Exception
                ' Connection or query failures count as a failed login.
                Debug.WriteLine(ex.Message)
            Finally
                conn.Close()
            End Try

            ' The shared user fields change only on success, so a failed attempt keeps any earlier
            ' logged-in user.
            If bOk Then
                m_UserName = userName
                m_UserPassWord = passWord
                m_UserAbility = ability
            End If
            Return bOk
        End Function

        ''' <summary>
        ''' Sets only the server credentials, with no test connection; ConnStr, m_BaseName and
        ''' m_IsLocal keep their earlier values.
        ''' </summary>
        Public Shared Sub InitialDbInfo(ByVal sqlServerName As String, ByVal sqlUser As String, ByVal sqlPW As String)
            m_SqlSerName = sqlServerName
            m_SqlUserName = sqlUser
            m_SqlPassWord = sqlPW
        End Sub

        Public Shared Function Initial(ByVal sqlServerName As String, ByVal sqlUser As String, ByVal sqlPW As String, ByVal dbBaseName As String) As DbConnetError
            Dim bOk As Boolean
            Dim conn As SqlConnection
            Dim result As DbConnetError = DbConnetError.Ok
            Dim isLocal As Boolean = False
            bOk = True

            ' An empty name, 本机, (local), localhost in any case and "." all become "." and mark
            ' the server as local.
            If sqlServerName Is Nothing OrElse sqlServerName.Length = 0 OrElse sqlServerName.Equals("本机") OrElse sqlServerName.ToUpper() = "(LOCAL)" OrElse sqlServerName.ToUpper() = "LOCALHOST" OrElse sqlServerName = "." Then
                sqlServerName = "."
                isLocal = True
            End If

            Dim connStr As String
            Dim sc As ServiceController = Nothing
            Try
                ' Tries to start the default SQL Server service on the target machine and waits 3
                ' seconds. Any failure, such as missing rights or no service of that name, is only
                ' logged and the connection attempt goes ahead.
                sc = New ServiceController("MSSQLSERVER", sqlServerName)
                If sc.Status <> ServiceControllerStatus.Running Then
                    sc.Start()
                    System.Threading.Thread.Sleep(3000)
                End If
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
            Finally
                If sc IsNot Nothing Then sc.Dispose()
            End Try

            ' Mono's SqlClient refuses the keyword Connection Reset, so the pool's default applies.
            If sqlUser Is Nothing OrElse sqlUser.Length = 0 Then
                ' No SQL user means Windows authentication; both forms cap the pool at 5
                ' connections.
                connStr = String.Format("Server={0}; Database={1}; Integrated Security=SSPI; Max Pool Size=5", sqlServerName, dbBaseName)
            Else
                connStr = String.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Max Pool Size=5", sqlServerName, dbBaseName, sqlUser, sqlPW)
            End If

            conn = New SqlConnection(connStr)
            Try
                ' The connection is opened only as a test and closed in Finally.
                conn.Open()
            Catch sqlEx As SqlException
                bOk = False
                ' Only the first error in the collection decides the result: 18456 maps to
                ' LoginError, 4060 to NoFoundation, and any other number to OtherError.
                Select Case sqlEx.Errors(0).Number
                    Case 18456
                        result = DbConnetError.LoginError
                    Case 4060
                        result = DbConnetError.NoFoundation
                    Case Else
                        result = DbConnetError.OtherError
                End Select
                Debug.WriteLine(sqlEx.Message)
            Catch ex As Exception
                bOk = False
                result = DbConnetError.OtherError
                Debug.WriteLine(ex.Message)
            Finally
                conn.Close()
            End Try

            ' State changes only after a successful open, so a failed call leaves the previous
            ' server and ConnStr in place.
            If bOk Then
                m_SqlSerName = sqlServerName
                m_SqlUserName = sqlUser
                m_SqlPassWord = sqlPW
                m_BaseName = dbBaseName
                m_BasicConnstr = connStr
                m_IsLocal = isLocal
            End If
            Return result
        End Function

    End Class

End Namespace
