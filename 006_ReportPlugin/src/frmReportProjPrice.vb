''' <summary>
''' Options of the unit price analysis reports: whether the totals are printed and how many
''' prices stand side by side. Only OK copies the controls into the fields.
''' </summary>
Public Class frmReportProjPrice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller sets this before loadSet and reads it back after the dialog closes; it changes
    ''' only when OK is pressed.
    ''' </summary>
    Public blnReport As Boolean
    ''' <summary>
    ''' Prices per page, kept in 1–9 by the control; the default 2 is what loadSet shows when the
    ''' caller sets nothing.
    ''' </summary>
    Public dblPriceNum As Integer = 2
    Friend WithEvents ckbReport As System.Windows.Forms.CheckBox
    Friend WithEvents nudPriceNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPriceNum As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        ckbReport = New System.Windows.Forms.CheckBox()
        nudPriceNum = New System.Windows.Forms.NumericUpDown()
        lblPriceNum = New System.Windows.Forms.Label()
        btnOK = New System.Windows.Forms.Button()
        btnCancel = New System.Windows.Forms.Button()
        ckbReport.Location = New System.Drawing.Point(24, 20)
        ckbReport.Size = New System.Drawing.Size(200, 24)
        ckbReport.Text = "汇总输出"
        lblPriceNum.Location = New System.Drawing.Point(24, 56)
        lblPriceNum.Size = New System.Drawing.Size(100, 20)
        lblPriceNum.Text = "每页单价个数"
        nudPriceNum.Location = New System.Drawing.Point(128, 54)
        nudPriceNum.Minimum = 1
        nudPriceNum.Maximum = 9
        btnOK.Location = New System.Drawing.Point(60, 96)
        btnOK.Text = "确定"
        btnCancel.Location = New System.Drawing.Point(150, 96)
        btnCancel.Text = "取消"
        ' Cancel closes the modal dialog through its DialogResult without running any handler, so
        ' both fields keep the values the caller set.
        btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 136)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {ckbReport, lblPriceNum, nudPriceNum, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "单价分析表设置"
    End Sub

    ''' <summary>
    ''' Must run after the caller fills the fields and before the dialog is shown, otherwise the
    ''' controls show their own defaults.
    ''' </summary>
    Public Sub loadSet()
        ckbReport.Checked = blnReport
        ' Clamped because NumericUpDown throws when Value lies outside Minimum–Maximum; for
        ' example 12 is shown as 9 and 0 as 1.
        nudPriceNum.Value = Math.Min(Math.Max(dblPriceNum, 1), 9)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        blnReport = ckbReport.Checked
        dblPriceNum = CInt(nudPriceNum.Value)
        Me.Close()
    End Sub
End Class
