' Wraps ADLL.AAA so callers can pass strings by value. The ByVal parameters are local copies, so
' any string written back by the native call is lost, and only the status code reaches the caller.
Imports System.Runtime.InteropServices

Public Class AdllT

    Public Shared Function AA( _
                        ByVal iMasterBility As Integer, _
                        ByVal strLoginName As String, _
                        ByVal strItemName As String, _
                        ByVal strDbName As String, _
                        ByVal iRationSort As Integer, _
                        ByVal pFun As StepInFuc) As Integer
        Return ADLL.AAA(iMasterBility, strLoginName, strItemName, strDbName, iRationSort, pFun)
    End Function
End Class
