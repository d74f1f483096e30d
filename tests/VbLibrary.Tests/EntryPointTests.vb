Imports System.Windows.Forms
Imports VbLibrary
Imports VbLibrary.DataLayer
Imports WaterCost.Tests

''' <summary>The library's entry points for other programs: the licence answers they pass on, its dialogs and controls.</summary>
Public Class EntryPointTests

    <Fact> Public Sub LicenceAnswersBecomeMessagesRetriesAndAnEnd()
        Dim result As Boolean
        ' Answer returns the messages shown while the call ran. RUM_ERROR gives one message and a
        ' True result.
        Dim told = TheProgram.Answer(DialogResult.OK, Sub() result = ErrorUtility.ParseDllError(ADLL.RUM_ERROR))
        Assert.True(result)
        Assert.Equal({Resource.Items("RUNDLL_ERROR")}, told)
        ' No key: OK retries through M, which refuses again, so it asks again; Cancel ends the program.
        Dim answers As New Queue(Of DialogResult)({DialogResult.OK, DialogResult.Cancel})
        ' The first shown form gets OK and the second Cancel, taken from the queue in order; the
        ' call ends False after the same message twice.
        told = TheProgram.Answer(Sub(f) f.DialogResult = answers.Dequeue(), Sub() result = ErrorUtility.ParseDllError(ADLL.NO_RUCKEY))
        Assert.False(result)
        Assert.Equal({Resource.Items("ERR_NOROCKEY"), Resource.Items("ERR_NOROCKEY")}, told)
        Application.DoEvents() ' takes the quit that Application.Exit posted
        ' TIME_OUNT shows its message once and returns False, with no retry.
        told = TheProgram.Answer(DialogResult.OK, Sub() result = ErrorUtility.ParseDllError(ADLL.TIME_OUNT))
        Assert.False(result)
        Assert.Equal({Resource.Items("ERR_TIMEOUT")}, told)
        Application.DoEvents()
    End Sub

    <Fact> Public Sub InputIsAskedForAgainUntilItIsGivenAndCancelGivesNothing()
        ' The first answer is empty and the second has spaces around it; the handler records what
        ' each form showed before typing.
        Dim typed As New Queue(Of String)({"", "  甲  "})
        Dim shown As New List(Of String)
        Dim answer = Function(f As Form)
                         Dim box = f.Controls.Find("TextBoxInput", True)(0)
                         shown.Add(box.Text) : box.Text = typed.Dequeue()
                         f.DialogResult = DialogResult.OK
                         Return True
                     End Function
        Dim text As String = Nothing
        TheProgram.Answer(Sub() text = GetInput.GetInputString("名称", "请输入名称", "默认"), answer)
        ' The result is trimmed. The second form opens empty rather than with the default, since
        ' the empty answer was refused.
        Assert.Equal("甲", text)
        Assert.Equal({"默认", ""}, shown)
        ' Cancel gives an empty string, not Nothing.
        TheProgram.Answer(DialogResult.Cancel, Sub() text = GetInput.GetInputString("名称", "请输入名称"))
        Assert.Equal("", text)

        ' A number: the default shows without trailing zeros; text that is no number is refused and asked again.
        typed = New Queue(Of String)({"abc", "3.25"})
        shown.Clear()
        Dim value As Double
        ' "abc" is refused with one message and the form is shown again, where 3.25 is accepted.
        Dim told = TheProgram.Answer(Sub() value = GetInput.GetInputDouble("系数", "请输入系数", 2.5), answer)
        Assert.Equal(3.25, value)
        Assert.Equal({"2.5", ""}, shown)
        Assert.Equal({Resource.Items("INPUT_NUN_VALUE")}, told)
        TheProgram.Answer(DialogResult.Cancel, Sub() value = GetInput.GetInputDouble("系数", "请输入系数"))
        ' Cancel gives NaN, so callers have to test with Double.IsNaN, because NaN = NaN is False.
        Assert.True(Double.IsNaN(value))
    End Sub

    <Fact> Public Sub APickListOpensOnTheKeyRowShowsNoCodeColumnsAndEscapeReportsNothingOnce()
        Dim t As New DataTable()
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("名称", GetType(String))
        t.Rows.Add(1, "甲")
        t.Rows.Add(2, "乙")
        Dim host As New C1.Win.C1FlexGrid.C1FlexGrid()
        Dim picked As New List(Of DataRow)
        Dim dlg As New DropGridDlg(Sub(r) picked.Add(r), host, New Drawing.Rectangle(0, 0, 60, 20), t, 0, 2)
        Dim flex = dlg.Controls.OfType(Of C1.Win.C1FlexGrid.C1FlexGrid)().First()
        ' The grid opens on row 2, the row holding the second data row (ID 2) when row 0 is the
        ' header.
        Assert.Equal(2, flex.Row)
        Assert.False(flex.Cols(0).Visible)
        Assert.True(flex.Cols(1).Visible)
        dlg.Show()
        TheProgram.Key(flex, Keys.Escape)
        dlg.Close()
        ' Escape reports Nothing exactly once, and closing the dialog afterwards adds no second
        ' report.
        Assert.Equal(New DataRow() {Nothing}, picked)
        Assert.False(dlg.Visible)
    End Sub

    <Fact> Public Sub FieldBoxesCheckTypeAndEmptinessBeforeTheyWriteTheRow()
        Dim t As New DataTable()
        t.Columns.Add("Price", GetType(Decimal))
        t.Columns.Add("Code", GetType(String))
        t.Columns.Add("Unit", GetType(String))
        Dim row = t.NewRow()
        Dim tip As String = Nothing
        Dim price As New VEditBox With {.XDataType = VEditBox.DataTypeEnum.numeric, .XKey = "单价", .XRowIndex = 0, .XDecimalDigits = 2}
        price.Text = ""
        ' Empty text is refused with a tip quoting XKey. Text that is not a decimal gets the
        ' second tip, and spaces around a number are trimmed before it is written to column
        ' XRowIndex.
        Assert.False(price.ValidateGetData(row, tip))
        Assert.Equal("""单价""的值不能为空!", tip)
        price.Text = "1.2.3"
        Assert.False(price.ValidateGetData(row, tip))
        Assert.Equal("""单价""的值必须为有效的小数!", tip)
        price.Text = " 12.5 "
        Assert.True(price.ValidateGetData(row, tip))
        Assert.Equal(12.5D, row(0))
        price.ValidateSetData(row)
        ' Writing back formats with XDecimalDigits: 12.5 shows as "12.50".
        Assert.Equal("12.50", price.Text)

        ' A text box with a prefix keeps it in front of whatever is typed.
        Dim code As New VEditBox With {.XPrifix = "#"c, .XRowIndex = 1}
        code.Text = "12"
        Assert.True(code.ValidateGetData(row, tip))
        Assert.Equal("#12", row(1))

        Dim unit As New VComboBox With {.XKey = "单位", .XRowIndex = 2}
        unit.Items.AddRange({"m3", "t"})
        unit.Text = "  "
        ' Text of only spaces counts as empty.
        Assert.False(unit.ValidateGetData(row, tip))
        Assert.Equal("""单位""的值不能为空!", tip)
        ' As a grid editor an Integer cell is an item's place; emptied text gives back the value it opened with.
        unit.C1EditorInitialize(2, New Hashtable From {{"BackColor", Drawing.Color.White}, {"ForeColor", Drawing.Color.Black}})
        ' An Integer value picks an item counting from 1: 2 opens on "t", the second of {"m3",
        ' "t"}, and GetValue gives back the Integer 2.
        Assert.Equal("t", unit.Text)
        Assert.Equal(2, unit.C1EditorGetValue())
        unit.C1EditorSetValue("m3")
        unit.Text = ""
        ' After SetValue("m3"), emptying the text makes GetValue return "m3" rather than an empty
        ' string.
        Assert.Equal("m3", unit.C1EditorGetValue())
    End Sub

    <Fact> Public Sub ADropDownTextEditorWritesThroughAndEscapePutsTheOldTextBack()
        Dim owner As New C1.Win.C1Input.C1TextBox With {.Value = "旧"}
        Dim form As New Form()
        form.Controls.Add(owner)
        form.Show()
        Dim editor As New DropTextEditor With {.OwnerControl = owner}
        editor.Show()
        Dim box = editor.Controls.Find("TextBoxEdit", True)(0)
        Assert.Equal("旧", box.Text)
        box.Text = "新"
        ' Each change in the box is written to the owner at once, and Escape restores the text the
        ' editor opened with and hides it.
        Assert.Equal("新", owner.Value)
        TheProgram.Key(editor, Keys.Escape)
        Assert.Equal("旧", owner.Value)
        Assert.False(editor.Visible)
        form.Close()
    End Sub
End Class

''' <summary>The library's data classes over GsFoundation and the project databases.</summary>
Public Class FoundationDataTests

    Private Shared Function Scalar(ByVal sql As String) As Object
        Return SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, sql)
    End Function

    <Fact> Public Sub UsersAreSavedAsTheirRowsChangeAndATakenNameIsRefused()
        TheProgram.SignIn()
        ' A random suffix keeps each run's user name new, since the rows are written to SoftUser
        ' in the foundation database.
        Dim name As String = "用户" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim users As New SystemUser()
        Dim row = users.GetNextEmptyRow()
        row(SystemUser.ColUserName) = name
        row(SystemUser.ColPassW) = FoundationConnstr.EncyptString("pw")
        row(SystemUser.ColAbility) = 7
        users.MouduleTable.Rows.Add(row)
        Assert.False(row.HasErrors)
        row(SystemUser.ColMemo) = "备注"
        ' Adding the row saved it; a later change to one field is written to the database straight
        ' away.
        Assert.Equal("备注", Scalar("SELECT Memo FROM SoftUser WHERE UserName = '" & name & "'"))
        Dim twin = users.GetNextEmptyRow()
        twin(SystemUser.ColUserName) = name
        users.MouduleTable.Rows.Add(twin)
        ' A second row with the same name is not saved and gets ErrorString.PrimaryKey as its
        ' RowError instead of throwing.
        Assert.Equal(ErrorString.PrimaryKey, twin.RowError)
        row.Delete()
        Assert.Equal(0, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM SoftUser WHERE UserName = '" & name & "'")))
    End Sub

    <Fact> Public Sub ANormLibraryTakesTheNextIdAndOneInUseCannotBeDeleted()
        TheProgram.CreateProject("定额库测试")
        Dim sorts As New RationSort()
        Dim row = sorts.GetNextEmptyRow()
        ' The next empty row already carries an ID one above the largest RationSort in the table.
        Dim id As Integer = CInt(row(RationSort.ColRationSort))
        Assert.Equal(Convert.ToInt32(Scalar("SELECT MAX(RationSort) FROM FoundationRationSort")) + 1, id)
        row(RationSort.ColName) = "新定额库"
        sorts.MouduleTable.Rows.Add(row)
        Assert.Equal("新定额库", RationSort.GetRationName(id))
        Dim used = sorts.MouduleTable.Select("RationSort = 1")(0)
        used.Delete()
        ' Deleting library 1 is refused with ErrorString.Used as its RowError, and the library can
        ' still be looked up.
        Assert.Equal(ErrorString.Used, used.RowError)
        Assert.NotNull(RationSort.GetRationName(1))
        ' The new library, with nothing using it, is deleted, and a lookup by its ID then gives
        ' Nothing.
        row.Delete()
        Assert.Null(RationSort.GetRationName(id))
    End Sub
End Class
