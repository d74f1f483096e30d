Namespace cell
    ''' <summary>
    ''' Asks for a row height or column width: h holds the value shown and, after OK, the one typed;
    ''' Cancel leaves h as it was. flag "rowheight" asks for the row height, anything else for the
    ''' column width.
    ''' </summary>
    Public Class frmCellHeightWidth
        Inherits System.Windows.Forms.Form

        Public h As Integer
        Public flag As String = ""

        Private WithEvents m_Value As New NumericUpDown()
        Private m_Label As New Label()
        Private WithEvents m_Ok As New Button()
        Private m_Cancel As New Button()

        Public Sub New()
            MyBase.New()
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Size(260, 90)
            m_Label.SetBounds(12, 18, 60, 20)
            m_Value.SetBounds(80, 15, 160, 20)
            m_Value.Maximum = 10000
            m_Ok.SetBounds(80, 52, 75, 24)
            m_Ok.Text = "确定(&O)"
            m_Ok.DialogResult = DialogResult.OK
            m_Cancel.SetBounds(165, 52, 75, 24)
            m_Cancel.Text = "取消(&C)"
            m_Cancel.DialogResult = DialogResult.Cancel
            Me.Controls.AddRange(New Control() {m_Label, m_Value, m_Ok, m_Cancel})
            Me.AcceptButton = m_Ok
            Me.CancelButton = m_Cancel
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim isRow As Boolean = String.Compare(flag, "rowheight", True) = 0
            Me.Text = If(isRow, "行高", "列宽")
            m_Label.Text = If(isRow, "行高:", "列宽:")
            m_Value.Value = Math.Max(m_Value.Minimum, Math.Min(m_Value.Maximum, h))
        End Sub

        Private Sub m_Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Ok.Click
            h = CInt(m_Value.Value)
        End Sub
    End Class
End Namespace
