Imports System.IO
Imports VbLibrary
Imports VbLibrary.DataLayer

''' <summary>A table whose saves succeed or fail as the test says.</summary>
Friend Class FakeTable
    Inherits TableBase
    ''' <summary>
    ''' Read by all three save overrides, so setting it to False makes every update, insert and
    ''' delete report failure.
    ''' </summary>
    Public SaveOk As Boolean = True
    Public Sub New()
        Dim t As New DataTable("SoftUser")
        t.Columns.Add("UserName", GetType(String))
        t.Columns.Add("Memo", GetType(String))
        SetTable(t)
    End Sub
    Public Overrides Sub ReLoad()
    End Sub
    Public Overrides ReadOnly Property ModuleSet() As DataSet
        Get
            Return Nothing
        End Get
    End Property
    Public Overrides Function GetNextEmptyRow() As DataRow
        ' Returns a detached row with the table's schema, so each test must add it to MouduleTable
        ' itself.
        Return m_dataTable.NewRow()
    End Function
    Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
        ' The key text is the first column wrapped in quotes after a label; for example, "admin"
        ' gives 用户名:"admin", the prefix that DuplicateKeyNamesTheKey expects.
        Return "用户名:""" & row(0).ToString() & """"
    End Function
    Protected Overrides Function UpdateRow(ByVal row As DataRow) As Boolean
        Return SaveOk
    End Function
    Protected Overrides Function InsertRow(ByVal row As DataRow) As Boolean
        Return SaveOk
    End Function
    Protected Overrides Function DeleteRow(ByVal row As DataRow) As Boolean
        Return SaveOk
    End Function
End Class

Public Class ErrorUtilityTests

    <Fact> Public Sub FailedUpdateIsReportedAndRolledBack()
        Dim table As New FakeTable()
        Dim row As DataRow = table.GetNextEmptyRow()
        row(0) = "admin" : row(1) = "旧"
        table.MouduleTable.Rows.Add(row)
        ' The test expects a row added directly to MouduleTable to end up Unchanged, so the later
        ' edit is the only change to save.
        Assert.Equal(DataRowState.Unchanged, row.RowState)

        Dim raised As Integer = 0
        AddHandler table.RowErrorHandler, Sub(s, e) raised += 1
        table.SaveOk = False
        ' With saves failing, this single column edit is expected to raise RowErrorHandler exactly
        ' once and to set RowError to ErrorString.Synchron.
        row(1) = "新"
        Assert.Equal(1, raised)
        Assert.Equal(ErrorString.Synchron, row.RowError)

        ' GetErrorTip is expected to do more than return the resource text: the next two asserts
        ' require the error to be cleared and the old value "旧" to be restored.
        Assert.Equal(Resource.Items("EER_SYNCHRONIZATION"), ErrorUtility.GetErrorTip(row, table))
        Assert.False(row.HasErrors)
        Assert.Equal("旧", row(1))
    End Sub

    <Fact> Public Sub DuplicateKeyNamesTheKey()
        Dim table As New FakeTable()
        Dim row As DataRow = table.GetNextEmptyRow()
        row(0) = "admin"
        table.MouduleTable.Rows.Add(row)
        row.RowError = ErrorString.PrimaryKey
        Assert.Equal("用户名:""admin""" & Resource.Items("ERR_PRIMARYKEY"), ErrorUtility.GetErrorTip(row, table))
    End Sub

    <Fact> Public Sub IgnoredDuplicateKeyIsDroppedSilently()
        Dim table As New FakeTable()
        table.SaveOk = False
        Dim row As DataRow = table.GetNextEmptyRow()
        row(0) = "admin"
        table.MouduleTable.Rows.Add(row)
        row.RowError = ErrorString.PrimaryKey
        ' The True argument asks ParseError to ignore the duplicate key; the asserts require the
        ' error to be cleared and the row to be removed from the table.
        ErrorUtility.ParseError(row, table, DataRowAction.Add, True)
        Assert.False(row.HasErrors)
        Assert.Empty(table.MouduleTable.Rows)
    End Sub

    <Fact> Public Sub DllResultOkPassesAndUnknownCodesFail()
        Assert.True(ErrorUtility.ParseDllError(ADLL.RUN_OK))
        ' An arbitrary code other than ADLL.RUN_OK is expected to make ParseDllError return False.
        Assert.False(ErrorUtility.ParseDllError(12345))
    End Sub
End Class

Public Class SampleConfig
    Public Name As String
    Public Count As Integer
    Public Servers As String()
End Class

Public Class ConfigManagerTests

    <Fact> Public Sub SectionsRoundTripPlainAndEncrypted()
        Dim file As String = Windows.Forms.Application.StartupPath & "\" & "ApplicationConfig.xml"
        ' The real config file is snapshotted so that Finally can restore it; Nothing records that
        ' no file existed before the test.
        Dim saved As Byte() = If(IO.File.Exists(file), IO.File.ReadAllBytes(file), Nothing)
        Try
            Dim plain As New SampleConfig With {.Name = "本机", .Count = 3, .Servers = {"127.0.0.1", "(local)"}}
            Dim secret As New SampleConfig With {.Name = "口令", .Count = 5}
            ConfigManager.Write("PlainSection", plain)
            ConfigManager.Write("SecretSection", secret, True)
            ' Writing the same section again must replace it, so the later Read returns "第二次" and
            ' 4, not the first values.
            ConfigManager.Write("PlainSection", New SampleConfig With {.Name = "第二次", .Count = 4})

            Dim text As String = IO.File.ReadAllText(file)
            ' The section written with the encrypt flag must not leave its Name readable in the
            ' file text.
            Assert.DoesNotContain("口令", text)
            Dim p = CType(ConfigManager.Read("PlainSection"), SampleConfig)
            Assert.Equal("第二次", p.Name)
            Assert.Equal(4, p.Count)
            Dim s = CType(ConfigManager.Read("SecretSection"), SampleConfig)
            Assert.Equal("口令", s.Name)
            Assert.Equal(5, s.Count)
            ' Reading a section that was never written returns Nothing rather than throwing.
            Assert.Null(ConfigManager.Read("NoSuchSection"))
        Finally
            ' The file is deleted if it did not exist before the test, or its original bytes are
            ' written back.
            If saved Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllBytes(file, saved)
        End Try
    End Sub
End Class
