''' <summary>
''' An edit control bound to one column of a DataRow (VEditBox, VComboBox).
''' </summary>
Public Interface IRowControl
    ''' <summary>Whether the control shows the row again after a change.</summary>
    Property XRefresh() As Boolean
    Sub VClear()
    ''' <summary>Checks the control's value and writes it into row; sTip tells what is wrong.</summary>
    Function ValidateGetData(ByVal row As DataRow, ByRef sTip As String) As Boolean
    ''' <summary>Shows the value of row in the control.</summary>
    Function ValidateSetData(ByVal row As DataRow) As Boolean
End Interface

''' <summary>Called by DropGridDlg with the chosen row, or Nothing when nothing was chosen.</summary>
Public Delegate Sub AfterSelectedHandler(ByVal row As DataRow)

''' <summary>Progress callback of ADLL.AAA: advances StepInDlg by i, or completes it when i is negative.</summary>
Public Delegate Sub StepInFuc(ByVal i As Integer)

Public Class LockItem
    ''' <summary>
    ''' Called by FormMain.OpenProject after ADLL.M; nothing in the program shows what it checked or
    ''' what its result was, so it does nothing here.
    ''' </summary>
    Public Shared Sub LockItemAnalyse(ByVal dbName As String)
    End Sub
End Class
