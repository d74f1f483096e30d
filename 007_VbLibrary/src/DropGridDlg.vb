' Shows a borderless popup list for picking a row of a DataTable for a cell of another C1FlexGrid.
' The constructor builds and binds an inner grid, preselects the row whose key column matches the
' given key, hides some columns, and then sizes and places the form under or over the cell.
' Clicks, mouse hover and the Right and Escape keys drive the choice. The _finish flag makes the
' callback run once, either with the chosen DataRow from Accept or with Nothing from the Closed
' handler.
Imports C1.Win.C1FlexGrid


Public Class DropGridDlg
    Implements System.ComponentModel.ISupportInitialize

    Private WithEvents _flex As C1FlexGrid

    Private _selectedRow As DataRow
    Private _handler As AfterSelectedHandler
    ''' <summary>
    ''' Set to True once _handler has run, so neither Accept nor the Closed handler can call it a
    ''' second time.
    ''' </summary>
    Private _finish As Boolean


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Public ReadOnly Property SelectedRow() As DataRow
        Get
            Return _selectedRow
        End Get
    End Property

    Public Sub New(ByVal handler As AfterSelectedHandler, ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, _
                ByVal cellRc As Rectangle, ByVal table As DataTable, ByVal keyCol As Integer, ByVal key As Object)

        MyBase.New()

        _handler = handler
        _finish = False

        ' Create the drop link grid:
        _flex = New C1.Win.C1FlexGrid.C1FlexGrid
        With _flex
            ' Forwards to _flex.BeginInit, so _flex must already be assigned here; the grid defers
            ' these settings until EndInit.
            BeginInit()
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
            .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
            .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
            .AllowEditing = False
            .AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromCursor
            .KeyActionTab = KeyActionEnum.MoveDown
            .TabIndex = 0
            .Font = grid.Font
            .Styles = grid.Styles
            EndInit()
        End With
        Me.Controls.Add(_flex)



        ' And show it:
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False

        ' Bind grid to data, fix cols, resize:
        _flex.DataSource = table.DefaultView
        _flex.Cols.Fixed = 0
        _flex.AutoSizeCols()

        ' Row 0 is the fixed header row, so the search starts at 1. The first match becomes the
        ' current row, and with no match the current row is left alone.
        For i As Integer = 1 To _flex.Rows.Count - 1
            If _flex(i, keyCol).Equals(key) Then
                _flex.Row = i
                Exit For
            End If
        Next

        ' Hide ID columns:
        Dim w As Integer = 0
        For Each col As Column In _flex.Cols
            ' Captions that start with a cased letter are hidden. Captions that start with other
            ' characters, such as CJK ideographs, stay visible and add to w, the popup width.
            If Char.IsUpper(col.Caption(0)) Or Char.IsLower(col.Caption(0)) Then
                col.Visible = False
            Else
                w += col.WidthDisplay
            End If
        Next

        ' Now we can calculate the size of the grid:

        Dim h As Integer
        ' The header row is counted too. For example, 1 header and 9 data rows at 20 pixels give h
        ' = 200, and the client area gets 2 extra pixels for the border.
        h = _flex.Rows.Count * _flex.Rows(0).HeightDisplay

        ' Position above drop link cell if the space below doesn't fit the grid:
        Dim p As Rectangle = grid.RectangleToScreen(cellRc)

        ' Example: with a cell bottom of 700 on a screen 768 high and h = 200, the sum is 900,
        ' which does not fit, so the popup opens above the cell at Top - 202.
        If p.Bottom + h < Screen.PrimaryScreen.Bounds.Height Then
            Me.Location = New Point(p.Left, p.Bottom)
        Else
            Me.Location = New Point(p.Left, p.Top - h - 2)
        End If
        Me.ClientSize = New Size(w + 2, h + 2)

    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        _flex.BeginInit()
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        _flex.EndInit()
    End Sub

    Private Sub CloseMe(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave, Me.Deactivate
        Me.Close()
    End Sub

    Private Sub _flex_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _flex.Click
        Accept()
    End Sub

    Private Sub _flex_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _flex.KeyDown
        Select Case e.KeyCode
            Case Keys.Down
                ' select the first row:
                If _flex.Row < 0 And _flex.Rows.Count > 1 Then _flex.Row = 0
            Case Keys.Tab
                ' nothing to do, we already moved to the next cell
            Case Keys.Enter
                ' nothing to do, we already exited edit mode
            Case Keys.Left
                ' nothing to do, we already moved to the prev cell
            Case Keys.Right
                ' fake a mouse click:
                e.Handled = True
                Me.Accept()
            Case Keys.Escape
                ' cancel the dropdown:
                e.Handled = True
                _flex.Row = -1
                Me.Close()
        End Select
    End Sub

    Private Sub Accept()
        If _finish Then
            Exit Sub
        End If

        ' Only data rows under the mouse pointer are accepted. Otherwise the popup closes, and the
        ' Closed handler reports Nothing.
        Dim col As Integer = _flex.MouseRow
        If col > 0 AndAlso col < _flex.Rows.Count Then
            _flex.Row = col
            _handler.Invoke(CType(_flex.Rows(_flex.Row).DataSource, DataRowView).Row)
            _finish = True
        End If
        Me.Close()
    End Sub

    Private Sub _flex_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _flex.MouseMove
        Dim col As Integer = _flex.MouseRow
        If col > 0 AndAlso col < _flex.Rows.Count Then

            _flex.Row = col
        End If
    End Sub

    Private Sub DropGridDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Runs after every close without an accepted row, including Escape and loss of focus.
        If Not _finish Then
            _handler.Invoke(Nothing)
            _finish = True
        End If
    End Sub
End Class
