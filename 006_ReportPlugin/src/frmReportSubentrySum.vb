' A dialog for choosing and ordering fee items. The caller sets sql, strSetup and intLx, calls
' loadData, and reads strSetup back after the form closes. loadData fills chkLst from ItemFetchFee
' rows whose feesortid appears in projprice, and checks the names found in strSetup.
' btnConfig_Click writes the checked items back into strSetup in their current list order,
' followed by the repeat flag. The up and down buttons swap neighbouring items so the user can set
' that order.
Imports VbLibrary.DataLayer
Public Class frmReportSubentrySum
    Public sql As SqlClient.SqlConnection
    Public strSetup As String
    Public intLx As Int16

    Public Function loadData()

        Dim dr As DataRow
        Dim strsql As String
        Dim i As Int16, c As Int32
        Dim bo As Boolean

        strsql = " select distinct treecode, name,calbase from ItemFetchFee " & _
                "   where isShow=1 and feesortid in(select distinct feesortid from projprice ) " & _
                " order by treecode "
        Dim dt As DataTable
        dt = SqlHelper.ExecuteDataset(sql, CommandType.Text, strsql).Tables(0)

        ' A missing setup, or one holding only the flag, is replaced by the default fee list;
        ' intLx = 1 adds 合计 and 小计.
        If strSetup Is Nothing OrElse strSetup = "_False" Then
            If intLx = 1 Then
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,其他直接费,现场经费,间接费,企业利润,利润,税金,合计,小计,_False"
            Else
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,其他直接费,现场经费,间接费,企业利润,利润,税金,_False"
            End If
        End If

        ' 标记是不是重复打印
        If strSetup Is Nothing OrElse strSetup = "_True" Then
            ' A bare "_True" also gets the default list, with the repeat flag kept True.
            If intLx = 1 Then
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,其他直接费,现场经费,间接费,企业利润,利润,税金,合计,小计,_True"
            Else
                strSetup = ",人工费,材料费,机械使用费,一类费,二类费,其他直接费,现场经费,间接费,企业利润,利润,税金,_True"
            End If
        End If

        ' strSetup starts with a comma, so ",A,B,_True" splits into {"", "A", "B", "_True"}: sp(0)
        ' is empty and the last element is the flag.
        Dim sp() As String = strSetup.Split(",")

        ' The repeat checkbox is set only from the trailing flag.
        If sp(sp.Length - 1).Trim.Equals("_False") Then
            ckbRepeat.Checked = False
        Else
            ckbRepeat.Checked = True
        End If
        With chkLst
            For Each dr In dt.Rows
                bo = False
                ' Trimmed names already in the list are skipped, so a fee name appears once even
                ' if several rows share it.
                For i = 0 To .Items.Count - 1
                    If Trim(dr("name")) = Trim(.Items(i)) Then
                        bo = True
                        Exit For
                    End If
                Next
                If Not bo Then
                    .Items.Add(dr("Name"))
                    ' The loop starts at 1 to skip the empty sp(0).
                    For c = 1 To sp.Length - 1
                        If dr("Name") = sp(c) Then
                            .SetItemChecked(.Items.Count - 1, True)
                        End If
                    Next
                    ' Rows based on {机械使用费} add 一类费 and 二类费 straight after, always checked,
                    ' whatever strSetup holds.
                    If dr("calbase") = "{机械使用费}" Then
                        .Items.Add("一类费")
                        .SetItemChecked(.Items.Count - 1, True)
                        .Items.Add("二类费")
                        .SetItemChecked(.Items.Count - 1, True)
                    End If
                End If
            Next
        End With
    End Function

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click

        With chkLst
            Dim i As Int32
            ' strSetup is rebuilt in list order, so the order set with the up and down buttons is
            ' kept.
            strSetup = ""

            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) Then
                    strSetup &= "," & .Items(i)
                End If
            Next
            ' Boolean.ToString gives "True" or "False", which makes the "_True" or "_False" suffix
            ' that loadData tests for.
            strSetup &= ",_" & ckbRepeat.Checked.ToString()

            Me.Close()
        End With
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmReportSubentrySum_Load( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load

    End Sub

    Private Sub chkLst_SelectedIndexChanged( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles chkLst.SelectedIndexChanged
        With Me.chkLst
            ' With nothing selected, SelectedIndex is -1 and both buttons may be enabled, so each
            ' click handler checks the index itself.
            If .SelectedIndex = 0 Then
                ButtonDown.Enabled = True
                ButtonUp.Enabled = False
            ElseIf .SelectedIndex = .Items.Count - 1 Then
                ButtonDown.Enabled = False
                ButtonUp.Enabled = True
            Else
                ButtonDown.Enabled = True
                ButtonUp.Enabled = True
            End If
        End With
    End Sub

    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        With Me.chkLst
            If .SelectedIndex > 0 Then
                Dim selectedItem = .Items(.SelectedIndex)
                Dim prevItem = .Items(.SelectedIndex - 1)
                Dim idx As Int32 = .SelectedIndex
                ' Check states are read before the items are reassigned, then applied to the
                ' swapped positions so each check mark moves with its item.
                Dim selectedChecked As Boolean = .GetItemChecked(idx)
                Dim prevChecked As Boolean = .GetItemChecked(idx - 1)
                .Items(.SelectedIndex) = prevItem
                .Items(.SelectedIndex - 1) = selectedItem
                .SetItemChecked(idx, prevChecked)
                .SetItemChecked(idx - 1, selectedChecked)
                ' Moving the selection with the item lets repeated clicks keep moving it, and
                ' raises SelectedIndexChanged to refresh the buttons.
                .SelectedIndex = .SelectedIndex - 1
            End If
        End With
    End Sub

    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        With Me.chkLst
            ' Both conditions are needed: -1 means no selection, and the last item has nothing
            ' below it.
            If .SelectedIndex >= 0 AndAlso .SelectedIndex < .Items.Count - 1 Then
                Dim selectedItem = .Items(.SelectedIndex)
                Dim nextItem = .Items(.SelectedIndex + 1)
                Dim idx As Int32 = .SelectedIndex
                Dim selectedChecked As Boolean = .GetItemChecked(idx)
                Dim nextChecked As Boolean = .GetItemChecked(idx + 1)
                .Items(.SelectedIndex) = nextItem
                .Items(.SelectedIndex + 1) = selectedItem
                .SetItemChecked(idx, nextChecked)
                .SetItemChecked(idx + 1, selectedChecked)
                .SelectedIndex = .SelectedIndex + 1
            End If
        End With
    End Sub

End Class
