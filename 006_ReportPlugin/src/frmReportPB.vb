''' <summary>
''' Progress of a report while it fills its sheets. Pressing 取消 asks the report to stop.
''' </summary>
Public Class frmReportPB
    Inherits System.Windows.Forms.Form

    Friend WithEvents pbReport As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Private m_Cancel As Boolean

    Public Sub New()
        pbReport = New System.Windows.Forms.ProgressBar()
        btnCancel = New System.Windows.Forms.Button()
        pbReport.Location = New System.Drawing.Point(16, 20)
        pbReport.Size = New System.Drawing.Size(280, 20)
        btnCancel.Location = New System.Drawing.Point(304, 18)
        btnCancel.Text = "取消"
        Me.ClientSize = New System.Drawing.Size(392, 60)
        Me.Controls.Add(pbReport)
        Me.Controls.Add(btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "正在生成报表"
    End Sub

    Public Sub setPB(ByVal max As Integer, Optional ByVal start As Integer = 0)
        pbReport.Maximum = max
        pbReport.Value = start
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the bar on by stepValue and returns True when the user has asked to stop.
    ''' </summary>
    Public Function PBAdd(ByVal stepValue As Integer) As Boolean
        pbReport.Value = Math.Min(pbReport.Value + stepValue, pbReport.Maximum)
        Application.DoEvents()
        Return m_Cancel
    End Function

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        m_Cancel = True
    End Sub
End Class
