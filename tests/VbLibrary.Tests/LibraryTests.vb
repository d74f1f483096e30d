Imports VbLibrary
Imports VbLibrary.DataLayer

Public Class RightsTests

    <Fact> Public Sub UserRightsMatchWhatSysUserDlgStores()
        ' SysUserDlg: 2 = 允许修改口令, 4 = 允许新建项目; FormMain tests them as MUserAdmin and AppendItem.
        Assert.Equal(2, CInt(CanDoEnum.MUserAdmin))
        Assert.Equal(4, CInt(CanDoEnum.AppendItem))
    End Sub

    <Fact> Public Sub EveryRightIsOneBitOfItsOwnAndSAAllDoHoldsThemAll()
        Dim seen As Integer = 0
        For Each v As CanDoEnum In [Enum].GetValues(GetType(CanDoEnum))
            If v = CanDoEnum.SAAllDo Then Continue For
            Dim n As Integer = CInt(v)
            Assert.True(n > 0 AndAlso (n And (n - 1)) = 0, v.ToString() & " is not a single bit")
            Assert.Equal(0, seen And n)
            seen = seen Or n
            Assert.Equal(n, CInt(CanDoEnum.SAAllDo) And n)
            ' The name builds the page's ## lock table, so it must come back as itself.
            Assert.Equal([Enum].GetName(GetType(CanDoEnum), v), v.ToString())
        Next
        Assert.Equal(30, [Enum].GetValues(GetType(CanDoEnum)).Length - 1)
        Assert.Equal("SAAllDo", CanDoEnum.SAAllDo.ToString())
    End Sub

    <Fact> Public Sub ConnectErrorNamesOfTheCallersAreTheValuesInitialSets()
        Assert.Equal(FoundationConnstr.DbConnetError.Ok, FoundationConnstr.DbConnetError.Success)
        Assert.Equal(FoundationConnstr.DbConnetError.LoginError, FoundationConnstr.DbConnetError.JudgeConnectError)
        Assert.Equal(FoundationConnstr.DbConnetError.OtherError, FoundationConnstr.DbConnetError.JudgeSerialError)
        Assert.Equal(4, New HashSet(Of Integer)({0, 1, 2, 3}.Where(Function(i) [Enum].IsDefined(GetType(FoundationConnstr.DbConnetError), i))).Count)
    End Sub

    <Fact> Public Sub ItemsListCanDoIsAPlainPropertyForCSharp()
        Dim p = GetType(ItemsList).GetProperty("CanDo")
        Assert.NotNull(p.GetGetMethod())
        Assert.Empty(GetType(ItemsList).GetCustomAttributes(GetType(Reflection.DefaultMemberAttribute), True))
    End Sub
End Class

Public Class ModuleUtilityTests

    <Fact> Public Sub RationSortShowsItsNameAndKeepsItsId()
        Dim r As New CRationSort("水利建筑工程概算定额", 3)
        Assert.Equal("水利建筑工程概算定额", r.ToString())
        Assert.Equal(3, r.ID)
        Dim list As New Windows.Forms.ComboBox()
        list.Items.Add(r)
        Assert.Equal("水利建筑工程概算定额", list.GetItemText(list.Items(0)))
    End Sub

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
        Assert.Equal("UPDATE DBO.Items SET [Name]='a', [Flag]=0 WHERE Id= '7'", String.Format(New FormatBool(), upd, 7, "a", False))
    End Sub

    <Fact> Public Sub UnitsSplitIntoNumberAndBase()
        Assert.Equal("m3", ModuleUtility.GetUnitBase("100m3"))
        Assert.Equal(100D, ModuleUtility.GetPreNumber("100m3"))
        Assert.Equal(1D, ModuleUtility.GetPreNumber("m3"))
        Assert.Equal("加|减|乘|除|换", ModuleUtility.ChangeSignList)
        Assert.Equal("换", ModuleUtility.ChangeSign(ChangeSignEnum.Change))
        Assert.Equal("人工", ModuleUtility.GljMap(1))
    End Sub
End Class
