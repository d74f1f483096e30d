Imports VbLibrary
Imports VbLibrary.DataLayer

Public Class ModuleUtilityTests

    <Fact> Public Sub FormatBoolWritesBooleansAsDigits()
        Dim f As New FormatBool()
        Assert.Equal("1,0,abc,2.5", String.Format(f, "{0:I},{1:I},{2},{3}", True, False, "abc", 2.5))
    End Sub

    <Fact> Public Sub InsertAndUpdateTemplatesQuoteByColumnType()
        Dim t As New DataTable("Items")
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("Name", GetType(String))
        t.Columns.Add("Flag", GetType(Boolean))
        Dim ins As String = ModuleUtility.GetInsertFormatStr(t)
        Assert.Equal("INSERT DBO.Items ([Id], [Name], [Flag]) VALUES(7, 'a', 1)", String.Format(New FormatBool(), ins, 7, "a", True))
        Dim upd As String = ModuleUtility.GetUpdateFormatStr(t, 0)
        ' Column 0 is taken out of SET and used as the WHERE key, where it is quoted even though
        ' it is an integer.
        Assert.Equal("UPDATE DBO.Items SET [Name]='a', [Flag]=0 WHERE Id= '7'", String.Format(New FormatBool(), upd, 7, "a", False))
    End Sub

    <Fact> Public Sub UnitsSplitIntoNumberAndBase()
        Assert.Equal("m3", ModuleUtility.GetUnitBase("100m3"))
        Assert.Equal(100D, ModuleUtility.GetPreNumber("100m3"))
        ' A unit with no leading number counts as one of its base unit.
        Assert.Equal(1D, ModuleUtility.GetPreNumber("m3"))
        Assert.Equal("加|减|乘|除|换", ModuleUtility.ChangeSignList)
        Assert.Equal("换", ModuleUtility.ChangeSign(ChangeSignEnum.Change))
        Assert.Equal("人工", ModuleUtility.GljMap(1))
    End Sub
End Class
