Namespace Version
Public Class VerInfo
    ''' <summary>
    ''' Each version is an integer of the form year then month, so the values rise in upgrade order
    ''' and can be matched directly against the number read from the database.
    ''' </summary>
    Const Version200606 As Integer = 200606 '06年6月份版本
    Const Version200611 As Integer = 200611 '06年11月份版本
    Const Version200701 As Integer = 200701 '07年1月
    Const Version200703 As Integer = 200703 '07年3月
    Const Version200704 As Integer = 200704 '07年4月
    Const Version200705 As Integer = 200705 '07年5月(满充),添加01数据表
    Const Version200706 As Integer = 200706 '07年6月
    ''' <summary>
    ''' This has the same value as Version200706, so a database already at 200706 is matched by the
    ''' Case VersionNewEst branch below.
    ''' </summary>
    Const VersionNewEst As Integer = 200706 '当前版本


    ''' <summary>
    ''' Each UpdateTo step runs its script resources in order on the caller's transaction and does
    ''' not commit. Its changes last only if UpdateVerInfo commits, and a later script sees what
    ''' earlier ones did.
    ''' </summary>
    Public Shared Sub UpdateTo200611(ByVal tr As SqlClient.SqlTransaction)
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemSetup200611"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("GS_ItemSetup_Select200611"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("GS_ItemSetup_Update200611"))
    End Sub
    Public Shared Sub UpdateTo200701(ByVal tr As SqlClient.SqlTransaction)
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_Machine_DFS_ComputeAllPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_Machine_ComputeAllPrice"))
    End Sub
    Public Shared Sub UpdateTo200703(ByVal tr As SqlClient.SqlTransaction)
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Drop_function_ChangeHight"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("CREAT_function_ChangeHight"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_ProjRationDetail_SelectRationDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_ProjRationDetail_SelectPriceDetailAndFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_ProjRationDetail_SelectPriceDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_PR_Report_SumGlj"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_PR_Report_SumProjPriceOnePrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_PR_Report_TableSumGLj"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("GS_Assort_SelectToPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Gs_MachineDetail_Machine2Detail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Update_PR_Report_ProjPrice"))
    End Sub
    Public Shared Sub UpdateTo200704(ByVal tr As SqlClient.SqlTransaction)
    End Sub
    Public Shared Sub UpdateTo200705(ByVal tr As SqlClient.SqlTransaction)
        ' The three resource pieces are joined and sent as one batch, not run as three separate
        ' commands.
        Dim strSql As String = Resource.Items("Alter_GS_MoneyFlow_ComputeOneToFour_1") & Resource.Items("Alter_GS_MoneyFlow_ComputeOneToFour_2") & Resource.Items("Alter_GS_MoneyFlow_ComputeOneToFour_3")
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, strSql)
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("TRIGGER insertPriceMaterialDFS"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("updatedataDFS"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("TRIGGER DelPriceMaterialDFS"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("TRIGGER update_PriceMaterialDFS"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("update trigger item"))
    End Sub
    Public Shared Sub UpdateTo200706(ByVal tr As SqlClient.SqlTransaction)

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Drop_3_Procedures_Above"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ALTER_TRIGGER_Delete_Moneyyear"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("GS_MoneyFlow_clearData_SL"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_Material_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("InsertPricediff"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_MoneyYear_insert_SL"))
    End Sub


    ''' <summary>
    ''' Reads the schema version stored in the database and runs every upgrade step after it, all in
    ''' one transaction. It returns VersionNewEst after an upgrade, 1 if the database is already
    ''' current, and -1 for an unknown version or any failure. Example: a database at 200703 runs
    ''' the 200704, 200705 and 200706 steps, gets 200706 written as its version, is committed, and
    ''' 200706 is returned.
    ''' </summary>
    Public Shared Function UpdateVerInfo(ByVal conn As SqlClient.SqlConnection) As Integer
        Dim nRtn As Integer = 0
        ' The transaction is opened before the version is read, so the read, every step and the
        ' version write all share it. It sits outside the Try, so a connection that is not open
        ' throws to the caller.
        Dim tr As SqlClient.SqlTransaction = conn.BeginTransaction
        Dim dbVer As Integer
        Dim strSql As String, ex As Exception
        Try

            ' The query text is built from the GET_VERSION resource with the newest version passed
            ' in twice.
            strSql = Resource.Items("GET_VERSION", VersionNewEst, VersionNewEst)
            ' A scalar that cannot be converted to an integer throws here. The Catch below turns
            ' that into -1 and a rollback.
            dbVer = Convert.ToInt32(SqlHelp.ExecuteScalar(tr, CommandType.Text, strSql))

            ' VB Select Case does not fall through, so each case lists every later step itself. A
            ' new version needs its step added to every earlier case and a new case of its own.
            Select Case dbVer

                Case Version200606
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200703(tr)
                    UpdateTo200704(tr)
                    UpdateTo200705(tr)
                    UpdateTo200706(tr)
                    nRtn = VersionNewEst

                Case Version200611
                    UpdateTo200701(tr)
                    UpdateTo200703(tr)
                    UpdateTo200704(tr)
                    UpdateTo200705(tr)
                    UpdateTo200706(tr)
                    nRtn = VersionNewEst
                Case Version200701
                    UpdateTo200703(tr)
                    UpdateTo200704(tr)
                    UpdateTo200705(tr)
                    UpdateTo200706(tr)
                    nRtn = VersionNewEst
                Case Version200703
                    UpdateTo200704(tr)
                    UpdateTo200705(tr)
                    UpdateTo200706(tr)
                    nRtn = VersionNewEst
                Case Version200704
                    UpdateTo200705(tr)
                    UpdateTo200706(tr)
                    nRtn = VersionNewEst
                Case Version200705
                    UpdateTo200706(tr)
                    nRtn = VersionNewEst
                Case VersionNewEst
                    ' Already current still counts as success (above zero), so the version is
                    ' rewritten and the transaction committed.
                    nRtn = 1 '无须更新
                ' Any version outside the known chain is left untouched, and -1 causes a rollback.
                Case Else
                    nRtn = -1

            End Select

        Catch ex
            ' Any exception from the version read or from a step ends up here. Partial changes
            ' from earlier steps are then undone by the rollback below.
            nRtn = -1
        End Try

        If nRtn > 0 Then
            ' This write runs outside the Try, so an error here is not turned into -1 and is
            ' thrown to the caller.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_VERSION", VersionNewEst))
            tr.Commit()
        Else
            tr.Rollback()
        End If
        ' Only 200706, 1 or -1 can be returned.
        Return (nRtn)
    End Function
End Class
End Namespace
