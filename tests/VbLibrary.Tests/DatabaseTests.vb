Imports System.Data.SqlClient
Imports System.IO
Imports VbLibrary
Imports VbLibrary.DataLayer

''' <summary>Signs in as admin against the SQL Server stand-in (WATERCOST_SQL_SERVER), attaching GsFoundation as the login dialog does.</summary>
Friend Module Server
    Public ReadOnly Name As String = If(Environment.GetEnvironmentVariable("WATERCOST_SQL_SERVER"), "127.0.0.1")

    Public Sub SignIn()
        Using master As New SqlConnection("Server=" & Name & "; Database=master; User Id=sa; Password=watercost; Pooling=false")
            master.Open()
            If SqlHelper.ExecuteScalar(master, CommandType.Text, "select * from master..sysdatabases where name='GSFoundation'") Is Nothing Then
                Dim dir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataBase")
                SqlHelper.ExecuteNonQuery(master, CommandType.Text, "EXEC sp_attach_db @dbname = 'GSFoundation', @filename1 ='" & Path.Combine(dir, "Gsfoundation.mdf") & "', @filename2 ='" & Path.Combine(dir, "Gsfoundation.ldf") & "'")
            End If
        End Using
        Assert.Equal(FoundationConnstr.DbConnetError.Success, FoundationConnstr.Initial(Name, "sa", "watercost", "GsFoundation"))
        Assert.True(FoundationConnstr.LoginSql("admin", "admin"))
    End Sub

    ''' <summary>A project made by tests/scripts/create-project.sh; its database name.</summary>
    Public Function CreateProject(ByVal itemName As String) As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "WaterCost.sln"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Dim start As New ProcessStartInfo("bash", """" & Path.Combine(dir, "tests", "scripts", "create-project.sh") & """ """ & itemName & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using p As Process = Process.Start(start)
            Dim db As String = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return db
        End Using
    End Function
End Module

Public Class DatabaseTests

    <Fact> Public Sub SignInNeedsTheUsersOwnPassword()
        Server.SignIn()
        Assert.False(FoundationConnstr.LoginSql("admin", "Admin"))
        Assert.False(FoundationConnstr.LoginSql("nobody", "admin"))
        Assert.False(FoundationConnstr.LoginSql("", "admin"))
        Assert.Equal("admin", FoundationConnstr.UserName)
        Assert.Equal(FoundationConnstr.DbConnetError.LoginError, FoundationConnstr.Initial(Server.Name, "sa", "wrong", "GsFoundation"))
        Assert.Equal(FoundationConnstr.DbConnetError.NoFoundation, FoundationConnstr.Initial(Server.Name, "sa", "watercost", "NoSuchFoundation"))
        Server.SignIn()
    End Sub

    <Fact> Public Sub SystemUserRowsAreSavedAndADuplicateNameIsRefused()
        Server.SignIn()
        Dim name As String = "vb" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim users As New SystemUser()
        Dim row As DataRow = users.GetNextEmptyRow()
        row(SystemUser.ColUserName) = name
        row(SystemUser.ColPassW) = FoundationConnstr.EncyptString("p")
        row(SystemUser.ColAbility) = 5
        users.MouduleTable.Rows.Add(row)
        Assert.False(row.HasErrors)
        row(SystemUser.ColMemo) = "备注"
        Assert.Equal("备注", New SystemUser().MouduleTable.Select("UserName = '" & name & "'")(0)(SystemUser.ColMemo))

        Dim twin As DataRow = users.GetNextEmptyRow()
        twin(SystemUser.ColUserName) = name
        users.MouduleTable.Rows.Add(twin)
        Assert.Equal(ErrorString.PrimaryKey, twin.RowError)

        row.Delete()
        Assert.False(row.HasErrors)
        Assert.Empty(New SystemUser().MouduleTable.Select("UserName = '" & name & "'"))
    End Sub

    <Fact> Public Sub BackupRestoresAsANewProjectOfTheCurrentUserOnly()
        Server.SignIn()
        Dim db As String = Server.CreateProject("备份")
        Dim dat As String = Path.Combine(Path.GetTempPath(), db & ".dat")
        Assert.True(DBUtility.BackupDataBase(db, dat))
        Dim copy As String = Nothing
        Assert.True(DBUtility.RestoreDataBase(copy, dat, Path.GetTempPath()))
        Assert.NotEqual(db, copy)
        Assert.True(DBUtility.ExistsDbName(copy))
        Assert.True(DBUtility.ExistsItemName("备份", copy))
        Assert.Equal(Integer.MaxValue, SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT Ability FROM [" & copy & "]..ItemUser WHERE UserName = 'admin'"))
        Assert.Throws(Of SqlException)(Function() DBUtility.RestoreDataBase(copy, dat & ".missing", Path.GetTempPath()))
        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "DROP DATABASE [" & copy & "]")
        File.Delete(dat)
    End Sub
End Class
