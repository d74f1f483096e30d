' Turns native status codes and DataRow error tags into messages for the user. ParseDllError
' handles the ADLL codes: it shows an error, loops a retry prompt that calls ADLL.M, or exits the
' application. ParseError and GetErrorTip map a row's RowError tag, such as KeyRepeated or
' SqlServerShutDown, to text from Resource.Items. Both then clear the row's errors and reject its
' changes, so the row reverts to its original values after either call.
Imports System.Windows.Forms

Public Class ErrorUtility
    Public Shared Function ParseDllError(ByVal errorCode As Integer) As Boolean
        ' The Static variable persists across calls and counts recoveries from NO_RUCKEY. Once it
        ' exceeds 1, for example on the third NO_RUCKEY after two recoveries, the method returns
        ' False without prompting.
        Static s_blid As Integer = 0
        ' RUM_ERROR returns True after the error box, and RUN_OK returns True. TIME_OUNT and any
        ' unlisted code return the function's default, False.
        Select Case (errorCode)
            Case ADLL.RUM_ERROR
                Resource.ShowError("RUNDLL_ERROR")
                ParseDllError = True
            Case ADLL.NO_RUCKEY
                If s_blid > 1 Then Return False
                ' Repeats until ADLL.M returns RUN_OK or the user presses Cancel. Cancel leaves
                ' the result False, which closes the application.
                While Resource.ShowOkCancel("ERR_NOROCKEY")
                    Dim strItemName As String = Nothing
                    If ADLL.M(strItemName) = ADLL.RUN_OK Then
                        ParseDllError = True
                        s_blid += 1
                        Trace.WriteLine(s_blid.ToString)
                        Exit While
                    End If
                End While
                If Not ParseDllError Then Application.Exit()
                Return ParseDllError
            Case ADLL.TIME_OUNT
                Resource.ShowError("ERR_TIMEOUT")
                ' Application.Exit does not stop this method, so the caller still receives False
                ' afterwards.
                Application.Exit()
            Case ADLL.RUN_OK
                Return True
        End Select
    End Function
    ''' <summary>
    ''' 统一得到DataBase类型的错误信息显示
    ''' </summary>
    ''' <param name="row">发生错误的行</param>
    ''' <param name="table">发生错误的表</param>
    ''' <param name="action">用户意图执行的操作</param>
    ''' <param name="IgnorKeyRepeat">是否忽略主键重复冲突</param>
    ''' <remarks>   由于主键重复错误不会自动修复，需要使能IgnorKeyRepeat，保证
    ''' 在插入但键值重复时，由触发的事件进行拒绝和显示错误！
    ''' </remarks>
    Public Shared Sub ParseError(ByVal row As DataRow, _
                            ByVal table As VbLibrary.DataLayer.TableBase, _
                            ByVal action As DataRowAction, ByVal IgnorKeyRepeat As Boolean)
        If Not row.HasErrors Then Return
        Dim strText As String

        Dim syncflag As Boolean = False

        '如果设置了忽略主键冲突，则自动清除行错误。 
        '如果设置了忽略主键冲突，在发生错误时，用户直接拒绝，不显示提示
        '防止Error消息弹出，产生坏的用户感受!!
        If IgnorKeyRepeat AndAlso row.RowError = "KeyRepeated" Then
            row.ClearErrors()
            row.RejectChanges()
            Return
        End If
        ' Only Add, Change and Delete set a prefix. For other actions strText is Nothing, which
        ' string concatenation treats as empty, so only the cause text appears.
        Select Case action
            Case DataRowAction.Add
                strText = Resource.Items("ERR_ADD")
            Case DataRowAction.Change
                strText = Resource.Items("ERR_UPDATE")
            Case DataRowAction.Delete
                strText = Resource.Items("ERR_DELETE")
        End Select
        Select Case row.RowError
            Case "KeyRepeated"
                Dim strKey As String = table.GetPrimaryKey(row)
                ' An empty primary-key text is reported as a synchronization conflict rather than
                ' as a duplicate key.
                If strKey.Length = 0 Then
                    strText = strText + Resource.Items("EER_SYNCHRONIZATION")
                    syncflag = True
                Else
                    strText = strText + strKey + Resource.Items("ERR_PRIMARYKEY")
                End If
            Case "SynchronWrite"
                strText = strText + Resource.Items("EER_SYNCHRONIZATION")
                syncflag = True
            Case "RelationBreak"
                strText = strText + Resource.Items("EER_SYNCHRONIZATION")
                syncflag = True
            Case "LocalNetworkBreak"
                strText = strText + Resource.Items("ERR_LOCALNET")
            Case "RemoteNetworkBreak"
                strText = strText + Resource.Items("ERR_REMOTENET")
            Case "SqlServerShutDown"
                strText = strText + Resource.Items("ERR_SQLSHUTDOWN")
            Case "USED"

                strText = strText + Resource.Items("ERR_INUSED")
            Case Else
                strText = strText + Resource.Items("ERR_DONKNOW")
        End Select
        MessageBox.Show(strText, "错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' Clearing and then rejecting leaves the row error-free and back at its original values,
        ' so the failed edit is discarded.
        row.ClearErrors()
        row.RejectChanges()
    End Sub
    ''' <summary>
    ''' 根据系统的错误类型，返回完整的错误提示
    ''' </summary>
    ''' <param name="row">有错误的数据行</param>
    ''' <param name="table">对应的错误行所在的表</param>
    ''' <returns>返回错误的提示消息</returns>
    ''' <remarks> 抽取上function 中的错误消息解析机制，
    '''          得到完整的错误信息
    ''' </remarks>
    Public Shared Function GetErrorTip(ByVal row As DataRow, _
                            ByVal table As VbLibrary.DataLayer.TableBase) As String
        Dim strText As String = ""

        Dim StrkeyName As String
        ' Uses the same mapping as ParseError but without the action prefix. A USED tag has no
        ' case here and falls through to ERR_DONKNOW.
        Select Case row.RowError
            Case "KeyRepeated"
                StrkeyName = table.GetPrimaryKey(row)
                If StrkeyName.Length = 0 Then
                    strText = Resource.Items("EER_SYNCHRONIZATION")

                Else
                    strText = StrkeyName + Resource.Items("ERR_PRIMARYKEY")
                End If
            Case "SynchronWrite"
                strText = Resource.Items("EER_SYNCHRONIZATION")

            Case "RelationBreak"
                strText = Resource.Items("EER_SYNCHRONIZATION")

            Case "LocalNetworkBreak"
                strText = Resource.Items("ERR_LOCALNET")
            Case "RemoteNetworkBreak"
                strText = Resource.Items("ERR_REMOTENET")
            Case "SqlServerShutDown"
                strText = Resource.Items("ERR_SQLSHUTDOWN")

            Case Else
                strText = Resource.Items("ERR_DONKNOW")
        End Select
        ' Like ParseError, this reverts the row, so asking for the tip also discards the pending
        ' change.
        row.ClearErrors()
        row.RejectChanges()
        Return strText
    End Function
End Class
