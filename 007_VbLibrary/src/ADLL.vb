' Declares entry points in the native library A, with the Integer status codes the rest of the
' library compares their results against. ErrorUtility.ParseDllError reacts to these codes by
' showing an error, looping a retry prompt or exiting.
Imports System.Runtime.InteropServices

Public Class ADLL
    ''' <summary>
    ''' RUN_OK (0) is the only success code. The three negative codes each select a different branch
    ''' in ErrorUtility.ParseDllError.
    ''' </summary>
    Public Const RUN_OK As Integer = 0
    Public Const RUM_ERROR As Integer = -1
    Public Const NO_RUCKEY As Integer = -2
    Public Const TIME_OUNT As Integer = -3
    ''' <summary>
    ''' Each string is marshalled as an ANSI C string and passed ByRef, so any string the native
    ''' side returns replaces the caller's variable.
    ''' </summary>
    Declare Function III Lib "A" (<MarshalAs(UnmanagedType.LPStr)> ByRef ServName As String, _
                        <MarshalAs(UnmanagedType.LPStr)> ByRef UserName As String, _
                        <MarshalAs(UnmanagedType.LPStr)> ByRef PassWord As String) As Integer
    ''' <summary>
    ''' pFun hands a StepInFuc delegate to native code. The delegate must stay referenced for as
    ''' long as the native side may still call it.
    ''' </summary>
    Declare Function AAA Lib "A" (ByVal iMasterBility As Integer, _
                        <MarshalAs(UnmanagedType.LPStr)> ByRef strLoginName As String, _
                        <MarshalAs(UnmanagedType.LPStr)> ByRef strItemName As String, _
                        <MarshalAs(UnmanagedType.LPStr)> ByRef strDbName As String, _
                        ByVal iRationSort As Integer, _
                        ByVal pFun As StepInFuc) As Integer
    Declare Function C Lib "A" (<MarshalAs(UnmanagedType.LPStr)> ByRef strFormula As String) As Double
    Declare Function T Lib "A" (<MarshalAs(UnmanagedType.LPStr)> ByRef dbName As String) As Integer
    Declare Function M Lib "A" (<MarshalAs(UnmanagedType.LPStr)> ByRef dbName As String) As Integer
    Declare Function U Lib "A" () As Integer
    Declare Function G Lib "A" (<MarshalAs(UnmanagedType.LPStr)> ByRef dbName As String) As Integer
    Declare Sub CL Lib "A" ()
End Class
