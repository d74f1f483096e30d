' Lists the SQL Server instances that the ODBC "SQL SERVER" driver can see. It browses with a
' connection string that holds only the driver keyword and cuts the server names out of the braces
' in the returned browse string. GetList first allocates an environment handle, then sets ODBC 3
' behaviour, then allocates a connection handle, then calls SQLBrowseConnect, and frees both
' handles in Finally. On any failure, or when no list is found, it returns Nothing, and an
' exception also shows a message box.
Imports System.Windows.Forms

Namespace DataLayer
Public NotInheritable Class SqlServerList
    Private Declare Function SQLAllocHandle Lib "odbc32.dll" (ByVal hType As Short, _
        ByVal inputHandle As IntPtr, ByRef outputHandleo As IntPtr) As Short
    Private Declare Function SQLSetEnvAttr Lib "odbc32.dll" _
      (ByVal henv As IntPtr, ByVal attribute As Integer, ByVal valuePtr As IntPtr, _
      ByVal strLength As Integer) As Short

    Private Declare Function SQLFreeHandle Lib "odbc32.dll" _
      (ByVal hType As Short, ByVal handle As IntPtr) As Short
    Private Declare Function SQLBrowseConnect Lib "odbc32.dll" _
      (ByVal hconn As IntPtr, ByVal inString As Text.StringBuilder, _
       ByVal inStringLength As Short, ByVal outString As Text.StringBuilder, _
       ByVal outStringLength As Short, ByRef outLenghNeeded As Short) As Short

	Private Const SQL_HANDLE_ENV As Short = 1S
	Private Const SQL_HANDLE_DBC As Short = 2S
	Private Const SQL_ATTR_ODBC_VERSION As Short = 200S
	Private Const SQL_OV_ODBC3 As Short = 3S
	Private Const SQL_SUCCESS As Short = 0S
	Private Const SQL_NEED_DATA As Short = 99S
	''' <summary>
	''' Initial buffer capacity in characters, also passed as the output length on the first browse
	''' call.
	''' </summary>
	Private Const DEFAULT_RESULT_SIZE As Short = 1024S
	''' <summary>
	''' Names only the driver, so the browse call answers with the next attribute it needs: the
	''' server choices.
	''' </summary>
	Private Const SQL_DRIVER_STR As String = "DRIVER=SQL SERVER"

    ''' <summary>
    ''' Private so the class cannot be instantiated; GetList is shared.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Shared Function GetList() As String()
        Dim servers() As String = Nothing
        Dim lResult As String = String.Empty

        Dim lEnvirHandle As IntPtr = IntPtr.Zero
        Dim lConnHandle As IntPtr = IntPtr.Zero
        Dim lConnStr As New Text.StringBuilder(SQL_DRIVER_STR)
        Dim lOutStr As New Text.StringBuilder(DEFAULT_RESULT_SIZE)
        Dim lInStrLen As Short = CShort(lConnStr.Length)
        Dim lOutStrLen As Short = 0
        Dim lRetCode As Short

        Try
            ' An environment handle has no parent, so IntPtr.Zero is passed as the input handle
            ' and the new handle is written back into the same variable.
            lRetCode = SQLAllocHandle(SQL_HANDLE_ENV, lEnvirHandle, lEnvirHandle)
            If lRetCode = SQL_SUCCESS Then
                ' ODBC requires the version attribute before a connection handle can be allocated
                ' on this environment.
                lRetCode = SQLSetEnvAttr(lEnvirHandle, SQL_ATTR_ODBC_VERSION, New IntPtr(SQL_OV_ODBC3), 0)
                If lRetCode = SQL_SUCCESS Then
                    lRetCode = SQLAllocHandle(SQL_HANDLE_DBC, lEnvirHandle, lConnHandle)
                    If lRetCode = SQL_SUCCESS Then
                        ' On SQL_NEED_DATA the output string lists the missing attributes, and
                        ' lOutStrLen receives the full length of that string.
                        lRetCode = SQLBrowseConnect(lConnHandle, lConnStr, lInStrLen, _
                          lOutStr, DEFAULT_RESULT_SIZE, lOutStrLen)

                        If lRetCode = SQL_NEED_DATA Then
                            ' The first result was cut short, so the buffer is grown to the
                            ' reported length and the browse is repeated.
                            If DEFAULT_RESULT_SIZE < lOutStrLen Then
                                lOutStr.Capacity = lOutStrLen
                                lRetCode = SQLBrowseConnect(lConnHandle, lConnStr, lInStrLen, lOutStr, lOutStrLen, lOutStrLen)

                                If lRetCode <> SQL_NEED_DATA Then
                                    ' The Catch below turns this into a message box and an empty
                                    ' result.
                                    Throw (New ApplicationException("无法求取数据库列表"))
                                End If
                            End If
                            lResult = lOutStr.ToString
                            Dim lStartPnt As Integer
                            Dim lLen As Integer
                            ' For "S={a,b}", "{" is at 2, so the start is 3; "}" is at 6, so the
                            ' length is 3 and the substring is "a,b". A missing "{" gives a start
                            ' of 0 and fails the check.
                            lStartPnt = lResult.IndexOf("{") + 1
                            lLen = lResult.IndexOf("}") - lStartPnt
                            If (lStartPnt > 0) And (lLen > 0) Then
                                lResult = lResult.Substring(lStartPnt, lLen)
                            Else : lResult = String.Empty
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            lResult = String.Empty
            MessageBox.Show(ex.Message, "请求 SQL SERVER 数据库列表失败")
        Finally
            ' The connection handle is freed before the environment it was allocated from.
            If Not lConnHandle.Equals(IntPtr.Zero) Then SQLFreeHandle(SQL_HANDLE_DBC, lConnHandle)
            If Not lEnvirHandle.Equals(IntPtr.Zero) Then SQLFreeHandle(SQL_HANDLE_ENV, lEnvirHandle)
            ' This runs even after an exception, but the Catch has already emptied lResult, so
            ' servers stays Nothing.
            If lResult.Length > 0 Then
                servers = lResult.Split(",".ToCharArray)
            End If
        End Try

        Return servers
    End Function
End Class
End Namespace
