''' <summary>
''' Maps the Integer from ADLL.U to a P_ constant by range: 224433001 to 224433999 gives P_SD,
''' 567894001 to 567894999 gives P_SL, 234561001 to 234561999 gives P_SW, 789789001 to 789789999
''' gives P_SB, and exactly 123456789 gives P_SYSLBJ. Any other value leaves the default 0, which
''' equals P_SD.
''' </summary>
Public Class ADLLType
    Public Const P_SD As Integer = 0
    Public Const P_SL As Integer = -1
    Public Const P_SW As Integer = -2
    Public Const P_SB As Integer = -3
    Public Const P_SYSLBJ As Integer = -4
    Public Const CurType As Integer = -1
    Public Const ErrLock As String = "连接水利加密锁服务器失败，请确认是否正确连接到加密锁服务器！"
    Public Shared Function ADLLgetType() As Integer
        Dim i As Integer = ADLL.U()
        If i <= 224433999 And i >= 224433001 Then ADLLgetType = P_SD
        If i <= 567894999 And i >= 567894001 Then ADLLgetType = P_SL
        If i <= 234561999 And i >= 234561001 Then ADLLgetType = P_SW
        If i <= 789789999 And i >= 789789001 Then ADLLgetType = P_SB
        If i = 123456789 Then ADLLgetType = P_SYSLBJ
    End Function

End Class
