' Edits a summary grouping setup string: groups are separated by "&", and each group holds a name,
' a unit and a "*"-separated list of item codes, joined by "|". loadSet parses the string into the
' c1Sort grid. loadGlj then fills c1Detail with candidate items from a stored procedure, and
' selGlj moves the current group's codes into c1Sel. Moving rows between c1Detail and c1Sel, or
' changing the unit box, writes straight back into the selected c1Sort row, and btnOK serializes
' the c1Sort rows into strSetup again. The NotLoad flag keeps loading and selection idle until
' loadSet has supplied the connection.
Imports VbLibrary.DataLayer
Imports System.Data.SqlClient
Public Class frmSumGljSetup
    Inherits System.Windows.Forms.Form
    Public strSetup As String '汇总分类设置(汇总单位|材料字符串，)
    Private c As SqlConnection
    Public lx As Short
    Public txtGlj As String
    Private Sub frmSumGljSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblDetail.Text = txtGlj
    End Sub

    ''' <summary>
    ''' Expects op like "Group|unit|a*b&amp;Other|unit2|c". Pieces that do not split into exactly
    ''' three fields are skipped, so "Other|unit2" adds no row. A parsing error is only written to
    ''' debug output, and loading still continues.
    ''' </summary>
    Public Function loadSet(ByVal con As SqlConnection, ByVal op As String)
        Try
            Me.c = con
            Me.strSetup = op '汇总分类设置(汇总单位|材料字符串，)
            Dim info(), s() As String, i As Short
            info = Split(op, "&")
            For i = 0 To UBound(info)
                s = info(i).Split("|")
                If UBound(s) = 2 Then
                    With c1Sort
                        .Rows.Count += 1
                        .SetData(.Rows.Count - 1, 0, s(0) & "")
                        .SetData(.Rows.Count - 1, 1, s(1) & "")
                        .SetData(.Rows.Count - 1, 2, s(2) & "")
                    End With
                End If

            Next
            ' Row 0 is the header, so the first group row is selected whenever any was parsed.
            ' That selection decides which codes selGlj moves.
            If c1Sort.Rows.Count > 1 Then c1Sort.Row = 1
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
        ' Set only after c is assigned. Until then loadGlj and selGlj return at once, so grid
        ' events raised while the form is built never query without a connection.
        NotLoad = True
        loadGlj()
        selGlj()

    End Function
    Private NotLoad As Boolean
    Public Function loadGlj()
        If NotLoad = False Then Exit Function

        Cursor.Current = Cursors.WaitCursor
        Try

            Dim s1 As String, dt As DataTable, i As Integer
            ' Single quotes in the search text are doubled so the key stays one SQL string
            ' literal. The call passes the key, a 1/0 flag from chkDj and lx, e.g. "exec
            ' PR_Report_SelGLj 'abc',1,2".
            s1 = "exec PR_Report_SelGLj  '" & Me.txtKey.Text.Replace("'", "''") & "'"
            If chkDj.Checked Then s1 &= ",1" Else s1 &= ",0"
            s1 &= "," & lx.ToString
            dt = SqlHelper.ExecuteDataset(Me.c, CommandType.Text, s1).Tables(0)
            With c1Detail
                .AllowEditing = False
                .DataSource = dt
                ' Column 0 is hidden. Column 1 holds the code that selGlj, txtKey_TextChanged and
                ' the stored code strings match on.
                .Cols(0).Width = 0
                ' c1Sel gets the same column count, header captions and widths, so rows can be
                ' copied between the grids cell by cell.
                c1Sel.Cols.Count = .Cols.Count
                For i = 0 To .Cols.Count - 1
                    c1Sel.SetData(0, i, .GetData(0, i))
                    c1Sel.Cols(i).Width = .Cols(i).Width
                Next
            End With


        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
        Cursor.Current = Cursors.Default
    End Function
    Private Sub chkDj_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDj.CheckedChanged
        loadGlj()
        selGlj()
    End Sub
    Private Sub c1Sort_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles c1Sort.AfterRowColChange
        With c1Sort
            If .Row >= 0 Then lblGlj.Text = "【" & .GetData(.Row, 0) & "】人材机列表：" Else lblGlj.Text = ""
        End With
        ' When the key was not already empty, clearing it also runs txtKey_TextChanged. The reload
        ' below then uses the empty key for the newly selected group.
        txtKey.Text = ""
        loadGlj()
        selGlj()
    End Sub
    ''' <summary>
    ''' For the selected group, resets c1Sel to its header row and shows the group's unit. For each
    ''' code in column 2, it then moves the first c1Detail row whose column 1 equals that code. With
    ''' "a*b", rows a and b move; a code missing from the current c1Detail list is just not shown.
    ''' Errors are swallowed.
    ''' </summary>
    Public Sub selGlj()
        If NotLoad = False Then Exit Sub
        Dim j As Short, s As String
        Dim info() As String = Nothing, i2 As Short
        Try
            Dim m As Integer
            With c1Sel
                .Rows.Count = 1
            End With
            With c1Sort
                If .Row >= 0 Then
                    ' When this changes the text, combUnit.TextChanged fires and setUnit writes
                    ' the same unit back into this row.
                    combUnit.Text = .GetData(.Row, 1)
                    info = Trim(.GetData(.Row, 2) & "").Split("*")
                    For j = 0 To UBound(info)
                        s = info(j)
                        With c1Detail
                            For i2 = 1 To .Rows.Count - 1
                                If .GetData(i2, 1) = s Then
                                    c1Sel.Rows.Add()
                                    For m = 0 To .Cols.Count - 1
                                        c1Sel.SetData(c1Sel.Rows.Count - 1, m, .GetData(i2, m))
                                    Next
                                    ' Removing the row from c1Detail keeps an item from showing in
                                    ' both grids. Exit For stops at the first match for each code.
                                    .RemoveItem(i2)
                                    Exit For
                                End If
                            Next
                        End With
                    Next
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub
    Private Sub c1Sort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Sort.Click
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub

    Private Sub btnNew_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            c1Sort.Rows.Count = c1Sort.Rows.Count + 1
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Sub

    Private Sub c1Detail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles c1Detail.AfterEdit


    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim info As String
        Try
            With c1Sort
                Dim i As Short
                For i = 0 To .Rows.Count - 1
                    ' Each row becomes "&name|unit|codes", and the leading "&" is cut afterwards.
                    ' Rows ("X","t","a*b") and ("Y","u","c") give "X|t|a*b&Y|u|c".
                    info &= "&" & .GetData(i, 0) & "|" & .GetData(i, 1) & "|" & .GetData(i, 2)
                Next
                info = Microsoft.VisualBasic.Right(info, info.Length - 1)
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
        Me.strSetup = info
    End Sub

    Private Sub combUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub combUnit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Copies the unit box into column 1 of the selected group, with the grid's type coercion on.
    ''' </summary>
    Public Sub setUnit()
        With c1Sort
            If .Row >= 0 Then
                .SetData(.Row, 1, combUnit.Text & "", True)
            End If
        End With
    End Sub

    Private Sub combUnit_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combUnit.SelectedIndexChanged
        setUnit()
    End Sub

    Private Sub combUnit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles combUnit.TextChanged
        setUnit()
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        With c1Sort
            If .Row >= 0 Then
                .RemoveItem(.Row)
            End If
        End With
    End Sub

    Private Sub txtKey_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKey.TextChanged
        loadGlj()
        ' Items already in c1Sel are taken out of the reloaded list, so none shows in both grids.
        For i As Integer = c1Detail.Rows.Count - 1 To 1 Step -1
            If c1Sel.FindRow(c1Detail.GetData(i, 1), 1, 1, False) > 0 Then c1Detail.RemoveItem(i)
        Next
    End Sub

    ''' <summary>
    ''' Also handles btnC1Sel.Click. Moves the selected candidate into c1Sel and then rewrites the
    ''' selected group's code list.
    ''' </summary>
    Private Sub c1Detail_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Detail.DoubleClick, btnC1Sel.Click

        Try
            With c1Detail
                Dim i As Integer, j As Short, s As String
                ' Row 0 is the header, so nothing moves when no data row is selected.
                If .Row < 1 Then Exit Sub

                c1Sel.Rows.Add()
                For i = 0 To .Cols.Count - 1
                    c1Sel.SetData(c1Sel.Rows.Count - 1, i, .GetData(.Row, i))
                Next
                .RemoveItem(.Row)
                ' Rebuilds the whole code list from c1Sel column 1 in grid order. Codes a and b
                ' give "*a*b", then "a*b" once the first character is dropped. The result is
                ' stored in column 2 of the selected group.
                With c1Sel
                    For j = 1 To .Rows.Count - 1
                        s &= "*" & Trim(.GetData(j, 1) & "")
                    Next
                End With
                s = Microsoft.VisualBasic.Right(s, s.Length - 1)
                With c1Sort
                    .SetData(.Row, 2, s, True)
                End With
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Sub

    Private Sub btnC1Del_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnC1Del.Click

    End Sub

    ''' <summary>
    ''' Also handles btnC1Del.Click and reverses the move above. It drops the selected item from
    ''' c1Sel and rewrites the group's code list. The item shows again in c1Detail only after the
    ''' next reload.
    ''' </summary>
    Private Sub c1Sel_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Sel.DoubleClick, _
        btnC1Del.Click
        Try
            Dim i As Short, s As String = ""
            With c1Sel
                If .Row > 0 Then .RemoveItem(.Row)

                For i = 1 To .Rows.Count - 1
                    s &= "*" & Trim(.GetData(i, 1) & "")
                Next
                ' When no items remain, s stays "", so the group's code list is cleared rather
                ' than trimmed.
                If s.Length > 0 Then s = Microsoft.VisualBasic.Right(s, s.Length - 1)
            End With
            With c1Sort
                .SetData(.Row, 2, s, True)
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Sub

    Private Sub c1Sel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Sel.Click

    End Sub

    Private Sub c1Detail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles c1Detail.Click

    End Sub
End Class
