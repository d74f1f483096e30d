Imports System.Runtime.InteropServices

''' <summary>
''' Entry points of native library "A". Integer results are RUN_OK or one of the negative codes
''' below, which ErrorUtility.ParseDllError interprets.
''' </summary>
Public Class ADLL
    Public Const RUN_OK As Integer = 0
    Public Const RUM_ERROR As Integer = -1
    Public Const NO_RUCKEY As Integer = -2
    Public Const TIME_OUNT As Integer = -3
    ''' <summary>
    ''' Declare without Unicode or Auto marshals strings as ANSI, and ByRef String lets the
    ''' native side hand back a changed string.
    ''' </summary>
    Declare Function III Lib "A" (ByRef ServName As String, _
                        ByRef UserName As String, _
                        ByRef PassWord As String) As Integer
    Declare Function AAA Lib "A" (ByVal iMasterBility As Integer, _
                        ByRef strLoginName As String, _
                        ByRef strItemName As String, _
                        ByRef strDbName As String, _
                        ByVal iRationSort As Integer, _
                        ByVal pFun As StepInFuc) As Integer
    Declare Function C Lib "A" (ByRef strFormula As String) As Double
    Declare Function T Lib "A" (ByRef dbName As String) As Integer
    Declare Function M Lib "A" (ByRef dbName As String) As Integer
    Declare Function U Lib "A" () As Integer
    Declare Function G Lib "A" (ByRef dbName As String) As Integer
    Declare Sub CL Lib "A" ()
End Class
