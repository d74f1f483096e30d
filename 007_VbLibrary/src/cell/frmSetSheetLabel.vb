Namespace cell
    ''' <summary>
    ''' Asks for a sheet name: str holds the name shown and, after OK, the one typed; Cancel or an
    ''' empty name leaves str as it was.
    ''' </summary>
    Public Class frmSetSheetLabel
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' In and out value: copied into the text box when the form loads, so it must be set before
        ''' ShowDialog, and replaced only by a non-empty name on OK.
        ''' </summary>
        Public str As String = ""

        Private m_Text As New TextBox()
        Private m_Label As New Label()
        Private WithEvents m_Ok As New Button()
        Private m_Cancel As New Button()

        Public Sub New()
            MyBase.New()
            Me.Text = "工作表名称"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Size(300, 90)
            m_Label.SetBounds(12, 18, 50, 20)
            m_Label.Text = "名称:"
            m_Text.SetBounds(65, 15, 220, 20)
            m_Ok.SetBounds(125, 52, 75, 24)
            m_Ok.Text = "确定(&O)"
            ' The OK button's DialogResult closes the dialog, and its Click handler still runs
            ' before ShowDialog returns.
            m_Ok.DialogResult = DialogResult.OK
            m_Cancel.SetBounds(210, 52, 75, 24)
            m_Cancel.Text = "取消(&C)"
            m_Cancel.DialogResult = DialogResult.Cancel
            Me.Controls.AddRange(New Control() {m_Label, m_Text, m_Ok, m_Cancel})
            Me.AcceptButton = m_Ok
            Me.CancelButton = m_Cancel
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            m_Text.Text = str
        End Sub

        Private Sub m_Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Ok.Click
            ' The typed name is trimmed, so "  表1 " becomes "表1"; a blank or all-space entry
            ' leaves str unchanged even though the dialog returns OK.
            If m_Text.Text.Trim().Length > 0 Then str = m_Text.Text.Trim()
        End Sub
    End Class
End Namespace
