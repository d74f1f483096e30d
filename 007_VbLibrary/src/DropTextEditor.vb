' Drop-down text editor for an owner C1TextBox. On open it saves the owner's value, loads it into
' TextBoxEdit and matches the owner's width. After that, every edit is written straight back to
' the owner, and Escape restores the saved value and closes the dropdown.
Imports C1.Win.C1Input


Public Class DropTextEditor

    Private oldValue As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub EditorOpen(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Open
        oldValue = CType(OwnerControl, C1TextBox).Value.ToString
        Me.TextBoxEdit.Text = CType(OwnerControl, C1TextBox).Value.ToString

        Me.Width = OwnerControl.Width

    End Sub

    Private Sub EditorKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            CType(OwnerControl, C1TextBox).Value = oldValue
            Me.CloseDropDown(False)
        End If
    End Sub

    Private Sub MRUDropDown_PostChanges(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PostChanges
        CType(OwnerControl, C1TextBox).Value = Me.TextBoxEdit.Text
    End Sub

    Private Sub TextBoxChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxEdit.TextChanged
        ' Each change is written to the owner at once, which is why Escape needs oldValue to undo
        ' edits.
        CType(OwnerControl, C1TextBox).Value = Me.TextBoxEdit.Text
    End Sub


End Class
