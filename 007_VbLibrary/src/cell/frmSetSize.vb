Namespace cell
    ''' <summary>
    ''' Sets the number of rows and columns of the current sheet of a report control: Cell is the
    ''' control, by default the first AxCell on the form that was active when the dialog was made.
    ''' Counts leave out the header row and column 0.
    ''' </summary>
    Public Class frmSetSize
        Inherits System.Windows.Forms.Form

        Public Cell As AxCELL50Lib.AxCell

        Private m_Rows As New NumericUpDown()
        Private m_Cols As New NumericUpDown()
        Private WithEvents m_Ok As New Button()
        Private m_Cancel As New Button()

        Public Sub New()
            MyBase.New()
            Me.Text = "表页尺寸"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Size(260, 120)
            Dim l1 As New Label(), l2 As New Label()
            l1.SetBounds(12, 18, 60, 20) : l1.Text = "行数:"
            l2.SetBounds(12, 48, 60, 20) : l2.Text = "列数:"
            m_Rows.SetBounds(80, 15, 160, 20) : m_Rows.Minimum = 1 : m_Rows.Maximum = 65535
            m_Cols.SetBounds(80, 45, 160, 20) : m_Cols.Minimum = 1 : m_Cols.Maximum = 1024
            m_Ok.SetBounds(80, 82, 75, 24) : m_Ok.Text = "确定(&O)" : m_Ok.DialogResult = DialogResult.OK
            m_Cancel.SetBounds(165, 82, 75, 24) : m_Cancel.Text = "取消(&C)" : m_Cancel.DialogResult = DialogResult.Cancel
            Me.Controls.AddRange(New Control() {l1, l2, m_Rows, m_Cols, m_Ok, m_Cancel})
            Me.AcceptButton = m_Ok
            Me.CancelButton = m_Cancel
            ' Form.ActiveForm is read when the dialog is constructed, before it is shown, so it is
            ' the calling form; with no active form Cell is Nothing and the dialog changes
            ' nothing.
            Cell = FindCell(Form.ActiveForm)
        End Sub

        ''' <summary>
        ''' Searches depth-first in Controls order and returns the first AxCell found, including one
        ''' nested in panels or other containers.
        ''' </summary>
        Private Shared Function FindCell(ByVal parent As Control) As AxCELL50Lib.AxCell
            If parent Is Nothing Then Return Nothing
            For Each c As Control In parent.Controls
                If TypeOf c Is AxCELL50Lib.AxCell Then Return CType(c, AxCELL50Lib.AxCell)
                Dim found As AxCELL50Lib.AxCell = FindCell(c)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Cell Is Nothing Then Return
            Dim sheet As Integer = Cell.GetCurSheet()
            ' One is subtracted to leave out the header row, so a sheet of 21 rows shows 20; the
            ' clamp keeps NumericUpDown from throwing on a sheet with one row or with more than
            ' 65536.
            m_Rows.Value = Math.Max(1, Math.Min(m_Rows.Maximum, Cell.GetRows(sheet) - 1))
            m_Cols.Value = Math.Max(1, Math.Min(m_Cols.Maximum, Cell.GetCols(sheet) - 1))
        End Sub

        Private Sub m_Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Ok.Click
            If Cell Is Nothing Then Return
            Dim sheet As Integer = Cell.GetCurSheet()
            ' Adding one puts the header row back, so the count typed matches what OnLoad showed.
            Dim total As Integer = CInt(m_Rows.Value) + 1
            Dim current As Integer = Cell.GetRows(sheet)
            ' Rows are only added or removed at the end: typing 20 on a sheet of 16 rows inserts 5
            ' rows at index 16, and typing 10 deletes 5 rows from index 11, so the upper rows keep
            ' their contents.
            If total > current Then
                Cell.InsertRow(current, total - current, sheet)
            ElseIf total < current Then
                Cell.DeleteRow(total, current - total, sheet)
            End If
            ' Columns are set directly, with the same one added for column 0.
            Cell.SetCols(CInt(m_Cols.Value) + 1, sheet)
        End Sub
    End Class
End Namespace
