' Builds the material transport fee sheets in the second layout, with one worksheet per transport
' category. The template sheet is repeated once per category. Each sheet gets its label and header
' placeholders from its category row, and one five-row block per transport condition with up to
' four fee detail rows. The category's price and unit go near the bottom. Sheet index and category
' row index advance together, errors return False without a message, and the outer Finally
' releases the connection lock.
Imports Business
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer

Imports Business.DataAccess.PrjReport.ReportClass


Public Class ReportPriceMaterialDriveFee

    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.02_2、主要材料运输费用计算表(样式2)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_主要材料运输费用计算表(样式2).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get

    End Property

    Public Overrides Function SetReportFormat() As Boolean
    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Me._module.LockConnection()
            '==1 获取大类
            Dim sql_1 As String
            Dim dt_1 As DataTable
            ' The ORDER BY driveSortID decides which sheet each category lands on.
            sql_1 = "select * from dbo.priceMaterialDriveSort where driveSortID<>-1 order by driveSortID"
            dt_1 = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql_1).Tables(0)
            Dim pfrmProgressBar As New frmReportPB
            Dim nCurrentSheet As Integer

            pfrmProgressBar.Show()
            pfrmProgressBar.Close()
            Try
                With cell
                    Dim nRowHeader As Integer
                    Dim nColHeader As Integer
                    .ReDraw()
                    .Refresh()
                    '每个大类一个工作表
                    .InsertSheet(beginSheetIndex + 1, dt_1.Rows.Count - 1)

                    '填充各个工作表
                    For i As Integer = 1 To dt_1.Rows.Count - 1
                        .CopySheet(i, beginSheetIndex)
                    Next


                    '遍历工作表

                    For nCurrentSheet = 0 To dt_1.Rows.Count - 1


                        ' nCurrentSheet starts at 0 and also picks the category row, so category
                        ' row n is shown on sheet n.
                        .SetCurSheet(nCurrentSheet)
                        .PrintGetBottomTitle(nRowHeader, nColHeader)

                        .SetSheetLabel(nCurrentSheet, dt_1.Rows(nCurrentSheet).Item("driveSortName") & "")

                        '填充表头
                        For row As Integer = 1 To 6
                            For col As Integer = 1 To .GetCols(nCurrentSheet)
                                Dim celltext As String
                                celltext = .GetCellString(col, row, nCurrentSheet) & ""
                                If celltext.StartsWith("{") AndAlso celltext.EndsWith("}") Then
                                    celltext = celltext.Replace("{", "").Replace("}", "")
                                    .SetCellString(col, row, nCurrentSheet, dt_1.Rows(nCurrentSheet).Item(celltext) & "")
                                End If
                            Next
                        Next

                        '创建累加行元素

                        Dim RowLength As Integer = 1
                        Dim driveSortID As Integer
                        driveSortID = CType(dt_1.Rows(nCurrentSheet).Item("driveSortID"), Integer)
                        Dim sql_2 As String
                        Dim dt_2 As DataTable
                        sql_2 = "select * from dbo.priceMaterialDriveMain where driveSortID =" & driveSortID

                        dt_2 = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql_2).Tables(0)
                        ' RowLength counts this category's conditions and is also the number of
                        ' five-row blocks on the sheet.
                        RowLength = dt_2.Rows.Count          '获取一共有多少行

                        ' Block i covers rows 8 + 5i to 12 + 5i, and the first block comes from
                        ' the template. Each extra condition inserts five rows at row 13 and
                        ' rebuilds its merges and labels. For 3 conditions, 10 rows are inserted
                        ' and the blocks start at rows 8, 13 and 18.
                        If RowLength > 1 Then

                            .InsertRow(13, 5 * (RowLength - 1), nCurrentSheet)
                            For i As Integer = 1 To RowLength - 1


                                ' Column 1 spans the whole block for the serial. Columns 2 and 3
                                ' are merged in pairs at offsets 0–1 and 2–3, and offset 4 stays
                                ' single for the ratio line.
                                .MergeCells(1, 8 + i * 5, 1, 12 + i * 5)
                                .MergeCells(2, 8 + i * 5, 2, 9 + i * 5)
                                .MergeCells(2, 10 + i * 5, 2, 11 + i * 5)
                                .MergeCells(3, 8 + i * 5, 3, 9 + i * 5)
                                .MergeCells(3, 10 + i * 5, 3, 11 + i * 5)
                                .SetCellAlign(2, 8 + i * 5, nCurrentSheet, 36)
                                .SetCellAlign(2, 10 + i * 5, nCurrentSheet, 36)
                                .SetCellAlign(2, 12 + i * 5, nCurrentSheet, 36)
                                .SetCellAlign(3, 8 + i * 5, nCurrentSheet, 36)
                                .SetCellAlign(3, 10 + i * 5, nCurrentSheet, 36)
                                .SetCellAlign(3, 12 + i * 5, nCurrentSheet, 36)
                                ' Each of the five rows merges columns 5–6 and 8–11, which are the
                                ' cells the detail loop writes into.
                                For j As Integer = 0 To 4

                                    .MergeCells(5, 8 + j + i * 5, 6, 8 + j + i * 5)
                                    .MergeCells(8, 8 + j + i * 5, 11, 8 + j + i * 5)

                                Next

                                ' Block i shows serial i + 1, so the added blocks are numbered
                                ' from 2.
                                .SetCellString(1, 8 + i * 5, nCurrentSheet, i + 1)
                                .SetCellAlign(1, 8 + i * 5, nCurrentSheet, 36)
                                .SetCellString(2, 8 + i * 5, nCurrentSheet, "条件")
                                .SetCellString(2, 10 + i * 5, nCurrentSheet, "地点")
                                .SetCellString(2, 12 + i * 5, nCurrentSheet, "比例")
                                .SetCellString(4, 12 + i * 5, nCurrentSheet, "综合")

                            Next

                        End If
                        ' With no conditions RowLength is 0, so this loop does nothing and the
                        ' template block keeps its contents.
                        For i As Integer = 0 To RowLength - 1
                            ' Description, place and ratio go in column 3 at block offsets 0, 2
                            ' and 4, beside the labels in column 2.
                            .SetCellString(3, 8 + i * 5, nCurrentSheet, dt_2.Rows(i).Item("Condition"))
                            .SetCellString(3, 10 + i * 5, nCurrentSheet, dt_2.Rows(i).Item("ConditionAdress"))
                            .SetCellString(3, 12 + i * 5, nCurrentSheet, dt_2.Rows(i).Item("ConditionPercent"))
                            Dim conditionID As Integer

                            conditionID = CType(dt_2.Rows(i).Item("ConditionID"), Integer)
                            Dim sql_3 As String
                            Dim dt_3 As DataTable
                            ' At most four detail rows are read, one for each block offset from 0
                            ' to 3.
                            sql_3 = "select top 4 * from dbo.priceMaterialDriveDetail where driveSortID =" & driveSortID & " and  ConditionID =" & conditionID

                            dt_3 = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql_3).Tables(0)

                            For j As Integer = 0 To 3
                                ' With fewer than four details, reading the missing row throws and
                                ' the empty Catch leaves that row blank. An error on any field
                                ' likewise leaves the rest of its row unwritten.
                                Try
                                    .SetCellString(4, 8 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveFeeSortName"))  '运输费用名称
                                    .SetCellString(5, 8 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveBEAdress"))     '运输起止名称

                                    .SetCellString(7, 8 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveLenght"))       '运输里程
                                    Dim Fee As String
                                    Dim Feefun As String
                                    Dim Feefunction As String
                                    Fee = dt_3.Rows(j).Item("DriveFeeFormula") & ""
                                    Feefun = dt_3.Rows(j).Item("DriveFeeFormulaOther") & ""
                                    Feefunction = ""
                                    ' Both parts empty gives "", and one empty gives the other.
                                    ' Both present are joined with "+", so "12*0.5" and "3" become
                                    ' "12*0.5+3".
                                    If Fee = "" And Feefun = "" Then
                                        Feefunction = ""
                                    ElseIf Feefun = "" And Fee <> "" Then
                                        Feefunction = Fee
                                    ElseIf Fee = "" And Feefun <> "" Then
                                        Feefunction = Feefun
                                    Else
                                        Feefunction = Fee & "+" & Feefun
                                    End If

                                    .SetCellString(8, 8 + j + i * 5, nCurrentSheet, Feefunction)      '运输费用计算式
                                    .SetCellString(12, 8 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveFeeSUM"))        '运输费用小计
                                Catch ex As Exception

                                End Try

                            Next
                            '回填总计
                            .SetCellString(12, 12 + i * 5, nCurrentSheet, dt_2.Rows(i).Item("ConditionNum"))        '运输费用小计

                        Next
                        '回填单位
                        .SetCellString(12, .GetRows(nCurrentSheet) - 1, nCurrentSheet, dt_1.Rows(nCurrentSheet).Item("price") & "")        '运输费用小计
                        ' Column 1 of the second-to-last row, the row that received the price, has
                        ' every lowercase "t" replaced by the category's driveunit. Replace is
                        ' case-sensitive and changes each occurrence, not just a trailing one.
                        Dim driveunit As String
                        driveunit = .GetCellString(1, .GetRows(nCurrentSheet) - 1, nCurrentSheet) & ""
                        driveunit = driveunit.Replace("t", dt_1.Rows(nCurrentSheet).Item("driveunit") & "")
                        .SetCellString(1, .GetRows(nCurrentSheet) - 1, nCurrentSheet, driveunit)        '运输费用小计
                    Next
                End With
                ' Any error while building the sheets ends here with False and no message.
                Return True
            Catch ex As Exception
                Return False
            End Try
        Catch ex As Exception
            ' This covers errors before the sheets are built, such as a failing category query.
            ' The Finally then releases the connection lock on every path.
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function


End Class
