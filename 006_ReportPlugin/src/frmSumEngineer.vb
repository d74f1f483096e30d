' Dialog whose checkbox, preset by loadSet, is copied into blnPrintSon only when OK closes it.
Partial Public Class frmSumEngineer

  Public blnPrintSon As Boolean

  Public Sub loadSet(ByVal isprint As Boolean)
    ckbObtain.Checked = isprint
  End Sub
  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    blnPrintSon = ckbObtain.Checked
    Me.Close()
  End Sub
End Class
