' Builds the machine-shift cost sheet. One query lists every machine used and another lists the
' detail cost types, which become extra columns. Each machine row then gets its name, unit and
' price, plus one total per detail type from a per-machine query. WriteWorkSheet keeps the module
' connection locked for the whole run and shows a progress form whose PBAdd result can end the row
' loop early. Every later position is counted from the template values read by
' ReportCommon.ReportGetTableProperty. OptionMachine is a serializable holder for a single flag.
Imports Business.DataAccess.PrjReport.ReportClass

Public Class ReportMachine
    Inherits ReportBase

    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.5、施工机械台(组)班(时)费计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_施工机械台(组)班(时)费计算表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Returns True when the sheet is filled and False after an error inside the fill; the outer
    ''' Catch leaves the Boolean default, False. The Finally unlocks the connection on every path,
    ''' including after the Return.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim basedPB As frmReportPB = Nothing
        Try
            _module.LockConnection()

            Dim SumManualMaterial As Boolean = True
            basedPB = New frmReportPB

            basedPB.Show()

            Dim sql As String = "exec PR_Report_PriceMachineSelectAllMachineUsed"
            Dim MachinePriceDt As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)

            ' SumManualMaterial is True here, so the detail list is requested with argument 1 and
            ' the per-machine query uses the SumManualMaterial procedure.
            If SumManualMaterial Then
                sql = "exec PR_Report_PriceMachineSelectDistinctDetail 1"
            Else
                sql = "exec PR_Report_PriceMachineSelectDistinctDetail 0"
            End If

            Dim MachinedetailTypeDt As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)
            Dim result As Boolean

            Try
                With cell

                    Dim sheet As Short = CType(beginSheetIndex, Short)
                    Dim end_ As Int32 = 1


                    Dim top As Short
                    Dim bottom As Short
                    cell.PrintGetBottomTitle(top, bottom)

                    Dim headBottomTopRow As Integer, headBottomHeight As Integer, contentTopRow As Integer, contentHeight As Integer, tableNameRepeat As String()
                    Dim columnRepeat As Integer()

                    ReportCommon.ReportGetTableProperty(cell, sheet, headBottomHeight, contentHeight, headBottomTopRow, contentTopRow, tableNameRepeat, columnRepeat, True)

                    Dim pageIndex As Integer = 1
                    ' For page 1 the arguments reduce to rows 1, contentTopRow, contentTopRow +
                    ' contentHeight and headBottomHeight.
                    ReportCommon.ReportFillHeadBotton(Me._module, cell, sheet, Nothing, (pageIndex - 1) * headBottomHeight + 1, (pageIndex - 1) * headBottomHeight + contentTopRow, (pageIndex - 1) * headBottomHeight + contentTopRow + contentHeight, pageIndex * headBottomHeight)

                    ' Adds Count - 2 columns at column 6 so the detail names fit from column 5 on:
                    ' with 5 detail types, 3 columns are added and the names land in columns 5 to
                    ' 9.
                    .InsertCol(6, MachinedetailTypeDt.Rows.Count - 2, 0)
                    For j As Integer = 0 To MachinedetailTypeDt.Rows.Count - 1
                        .SetCellString(j + 5, contentTopRow - 1, 0, MachinedetailTypeDt.Rows(j).Item("name"))

                    Next
                    .ClearArea(1, contentTopRow, 1, contentTopRow + contentHeight, 0, 1)

                    ' Surplus rows are inserted below the first content row: with contentHeight 10
                    ' and 25 machines, 15 rows are added at contentTopRow + 1.
                    If MachinePriceDt.Rows.Count > contentHeight Then
                        .InsertRow(contentTopRow + 1, MachinePriceDt.Rows.Count - contentHeight, 0)
                    End If

                    basedPB.setPB(MachinePriceDt.Rows.Count, 0)

                    Dim iRow As Integer = contentTopRow

                    For Each dr As DataRow In MachinePriceDt.Rows
                        ' A True result from PBAdd stops the loop, which leaves the later machines
                        ' blank while the bottom title is still placed.
                        If basedPB.PBAdd(1) = True Then
                            Exit For
                        End If
                        Dim pcode As String = dr("gljcode")

                        If SumManualMaterial Then
                            ' Single quotes in the code are doubled so the value stays one string
                            ' literal in the exec text.
                            sql = "exec PR_Report_PriceMachineDetail_SelectAllSumManualMaterial '" & pcode.Replace("'", "''") & "'"

                        Else
                            sql = "exec PR_Report_PriceMachineDetail_SelectAll '" & pcode.Replace("'", "''") & "'"

                        End If

                        Dim markMaterialTypeTotalDt As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)

                        '填充数据

                        .SetCellDouble(1, iRow, 0, iRow - contentTopRow + 1)
                        .SetCellString(2, iRow, 0, dr("name"))
                        .SetCellString(3, iRow, 0, dr("unit"))
                        ' The price passes through a two-decimal string, so 3.456 is written as
                        ' 3.46.
                        .SetCellDouble(4, iRow, 0, Format(dr("price"), ".00"))

                        For j As Integer = 0 To MachinedetailTypeDt.Rows.Count - 1
                            Dim strMachinedetailType As String
                            strMachinedetailType = CType(MachinedetailTypeDt.Rows(j)("code"), String)

                            markMaterialTypeTotalDt.DefaultView.RowFilter = "detailCode = '" + strMachinedetailType + "'"

                            ' A detail cell is written only when exactly one result row matches
                            ' its code and that total is above zero; otherwise the cell stays
                            ' empty.
                            If markMaterialTypeTotalDt.DefaultView.Count = 1 Then
                                Dim tCountOld As Double
                                tCountOld = CType(markMaterialTypeTotalDt.DefaultView(0)("total"), Double)
                                If tCountOld > 0 Then
                                    .SetCellDouble(j + 5, iRow, 0, Format(tCountOld, "0.00"))
                                End If

                            End If
                        Next
                        iRow += 1
                    Next


                    ' Moves the bottom title to the last rows after the inserts while keeping its
                    ' template height: a two-row title on a sheet where GetRows is 40 becomes rows
                    ' 38 to 39.
                    .PrintSetBottomTitle(.GetRows(sheet) - (bottom - top + 1), .GetRows(sheet) - 1)
                End With

                result = True
            Catch ex As Exception
                Debug.Write(ex.Message)
                result = False
            Finally
            End Try

            basedPB.Close()
            ' Clearing the reference stops the outer Finally from closing the form a second time.
            basedPB = Nothing
            Return result
        Catch ex As Exception
            Debug.Write(ex.Message)
        Finally
            If basedPB IsNot Nothing Then basedPB.Close()
            _module.UnLockConnection()
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

End Class

#Region "施工机械台班(时)费计算表"
'''<summary>
'''Option
'''</summary>
<Serializable()> _
Public Class OptionMachine
    'Method 1: 
    Public Sub setSum(ByVal SumManualMaterial As Boolean)
        ' Stores the flag in this serializable option object.
        _SumManualMaterial = SumManualMaterial
    End Sub
    'Members
    Private _SumManualMaterial As Boolean
End Class
#End Region
