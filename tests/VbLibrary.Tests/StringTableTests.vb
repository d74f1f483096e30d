Imports System.Globalization
Imports System.Resources

''' <summary>Every key the program asks the two string tables for is there, and formats with the arguments its caller passes.</summary>
Public Class StringTableTests

    ' key:number of format arguments the caller passes
    Private Shared ReadOnly VbKeys() As String = {
        "BACKUP_DATABSE:2", "CANNOT_EXECUTE:1", "CANNOT_MANAGE_USER", "CLEAR_USERS:3", "CREATE_BASERATION_TEMP_TABLE",
        "DELETE_BASERATION_TEMP_TABLE", "EER_SYNCHRONIZATION", "EMPORT_ITEM_FAILED", "ERR_ABILITY_EDITRATION", "ERR_ADD",
        "ERR_DELETE", "ERR_DONKNOW", "ERR_INUSED", "ERR_LOCALNET", "ERR_NOROCKEY", "ERR_PRIMARYKEY", "ERR_REMOTENET",
        "ERR_SQLSHUTDOWN", "ERR_TIMEOUT", "ERR_UPDATE", "FAILED_EDIT_PASS", "FOMULA_VALID_ERROR", "FORMULA_CANOT_PARSED",
        "GET_LOGICALNAME:1", "IMPORT_ITEM_FAILED", "INPUT", "INPUT_ITEM_NAME", "INPUT_NUN_VALUE", "INSERT_BASERATION_NEED_REPLACE:3",
        "ITEM_NAME_EXIT", "KEY_CAPTION_ERROR", "KEY_CAPTION_MESSAGE", "KEY_CAPTION_OKCANCLE", "KEY_CAPTION_WARNING",
        "KEY_CAPTION_YESNO", "KEY_OK_LOGINTEST", "KEY_WAR_LOGIN", "KEY_WAR_LOGINTEST", "KEY_WAR_NOFOUNDATION",
        "MSG_ITEMNAME_REPEATED:1", "MUST_LOCK_BEFORE_DELETE", "OLD_PASSWORD_WRONG", "OP_ONLY_LOCAL", "PASSWORD_TOO_LONG",
        "PLEASE_SELECT_TEAM:1", "READONLY_CANNTDO", "READONLY_OTEROPEN", "RECORD_USED_BY_ANOTHER:1", "REPORT_FAILED",
        "RESTORE_DATABASE:7", "RESTORE_OLD_FAILED", "RESTORE_OLD_OK:1", "RUNDLL_ERROR", "Select_Import_Export_Item:1",
        "SURE_DELETE_ITEM:1", "TEXT_EXPAND_LOGINDLGSQL1", "TEXT_EXPAND_LOGINDLGSQL2", "UIENUM_NEEDHOLDER", "UNKNOW_ERROR",
        "UNKNOWN_SERIALERR", "Unknown_Version", "USER_HAVEITEM_NOTDELETE:1", "USER_LOGIN_NOTDELETE:1", "USER_PASS_DIFF",
        "USERNAME_CANNOT_NULL", "USERNAME_TOO_LONG", "WAR_CANNOT_DELETE", "WAR_NEED_UPDATE"}

    Private Shared ReadOnly VersionKeys() As String = {
        "alter_GS_Material_Select", "Alter_GS_MoneyFlow_ComputeOneToFour_1", "Alter_GS_MoneyFlow_ComputeOneToFour_2",
        "Alter_GS_MoneyFlow_ComputeOneToFour_3", "alter_GS_MoneyYear_insert_SL", "ALTER_TRIGGER_Delete_Moneyyear",
        "CREAT_function_ChangeHight", "Drop_3_Procedures_Above", "Drop_function_ChangeHight", "GET_VERSION:2",
        "GS_Assort_SelectToPrice", "GS_ItemSetup_Select200611", "GS_ItemSetup_Update200611", "Gs_MachineDetail_Machine2Detail",
        "GS_MoneyFlow_clearData_SL", "InsertPricediff", "ItemSetup200611", "KEY_CAPTION_ERROR", "KEY_CAPTION_MESSAGE",
        "KEY_CAPTION_OKCANCLE", "KEY_CAPTION_WARNING", "KEY_CAPTION_YESNO", "TRIGGER DelPriceMaterialDFS",
        "TRIGGER insertPriceMaterialDFS", "TRIGGER update_PriceMaterialDFS", "update trigger item",
        "UPDATE_GS_Machine_ComputeAllPrice", "UPDATE_GS_Machine_DFS_ComputeAllPrice", "UPDATE_GS_ProjRationDetail_SelectPriceDetail",
        "UPDATE_GS_ProjRationDetail_SelectPriceDetailAndFee", "UPDATE_GS_ProjRationDetail_SelectRationDetail",
        "Update_PR_Report_ProjPrice", "UPDATE_PR_Report_SumGlj", "UPDATE_PR_Report_SumProjPriceOnePrice",
        "UPDATE_PR_Report_TableSumGLj", "UPDATE_VERSION:1", "updatedataDFS"}

    Private Shared Sub CheckTable(ByVal baseName As String, ByVal asm As Reflection.Assembly, ByVal keys() As String)
        Dim rm As New ResourceManager(baseName, asm)
        Dim missing As New List(Of String)
        For Each entry As String In keys
            Dim parts() As String = entry.Split(":"c)
            Dim text As String = rm.GetString(parts(0), CultureInfo.CurrentCulture)
            If text Is Nothing Then
                missing.Add(parts(0))
            Else
                Dim n As Integer = If(parts.Length > 1, CInt(parts(1)), 0)
                Dim args(n - 1) As Object
                For i As Integer = 0 To n - 1 : args(i) = "a" & i : Next
                ' Throws FormatException when the text has a placeholder the caller does not fill.
                String.Format(text, args)
            End If
        Next
        Assert.Empty(missing)
    End Sub

    <Fact> Public Sub VbLibraryStringsHoldEveryKey()
        CheckTable("VbLibrary.strings", GetType(VbLibrary.Resource).Assembly, VbKeys)
    End Sub

    <Fact> Public Sub VersionControlStringsHoldEveryKey()
        CheckTable("VersionControl.strings", GetType(VersionControl.Version.VerInfo).Assembly, VersionKeys)
    End Sub

    <Fact> Public Sub ResourceFormatsAndFallsBackToEmpty()
        Assert.Contains("张三", VbLibrary.Resource.Items("CANNOT_EXECUTE", "张三"))
        Assert.Equal("", VbLibrary.Resource.Items("NO_SUCH_KEY"))
        Assert.Contains("200706", VersionControl.Resource.Items("GET_VERSION", 200706, 200706))
    End Sub
End Class
