' Builds the material transport fee sheets in the first layout, with one worksheet per transport
' category. Each condition's description, place and ratio are written across the header, one
' column per condition. Each five-row block below holds that condition's fee details and its
' combined total. Sheet n shows category row n, errors return False without a message, and the
' outer Finally releases the connection lock.
Imports Business
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer

Imports Business.DataAccess.PrjReport.ReportClass


Public Class ReportPriceMaterialDriveFee_1

    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.02_1、主要材料运输费用计算表(样式1)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_主要材料运输费用计算表(样式1).cll"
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


                        ' The same counter selects both the sheet and its category row, starting
                        ' at 0.
                        .SetCurSheet(nCurrentSheet)
                        .PrintGetBottomTitle(nRowHeader, nColHeader)

                        .SetSheetLabel(nCurrentSheet, dt_1.Rows(nCurrentSheet).Item("driveSortName") & "")

                        '填充表头
                        For row As Integer = 1 To 5
                            For col As Integer = 8 To .GetCols(nCurrentSheet)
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
                        RowLength = dt_2.Rows.Count          '获取一共有多少行

                        ' Condition i goes in column 3 + i, with description, place and ratio in
                        ' rows 3, 4 and 5. The loop stops after five conditions, so at most
                        ' columns 3 to 7 are used. Blocks below are still built for every
                        ' condition.
                        For i As Integer = 0 To RowLength - 1                      '填充累加行

                            If i > 4 Then                                          '规定po方案中端点位置最多5行
                                Exit For
                            End If
                            .SetCellString(3 + i, 3, nCurrentSheet, dt_2.Rows(i).Item("Condition"))
                            .SetCellString(3 + i, 4, nCurrentSheet, dt_2.Rows(i).Item("ConditionAdress"))
                            .SetCellString(3 + i, 5, nCurrentSheet, dt_2.Rows(i).Item("ConditionPercent"))

                        Next
                        ' Block i covers rows 7 + 5i to 11 + 5i, and the first block comes from
                        ' the template. Each extra condition inserts five rows at row 12. With 2
                        ' conditions five rows are inserted and the second block starts at row 12.
                        If RowLength > 1 Then

                            .InsertRow(12, 5 * (RowLength - 1), nCurrentSheet)
                            For i As Integer = 1 To RowLength - 1

                                ' Column 1 spans the block for the serial number.
                                .MergeCells(1, 7 + i * 5, 1, 11 + i * 5)

                                For j As Integer = 0 To 4

                                    ' Each row merges columns 2–5, 6–7, 8–9 and 10–11, matching
                                    ' the detail columns 2, 6, 8 and 10 written below.
                                    .MergeCells(2, 7 + j + i * 5, 5, 7 + j + i * 5)
                                    .MergeCells(6, 7 + j + i * 5, 7, 7 + j + i * 5)
                                    .MergeCells(8, 7 + j + i * 5, 9, 7 + j + i * 5)
                                    .MergeCells(10, 7 + j + i * 5, 11, 7 + j + i * 5)

                                Next
                                ' Serial i + 1 numbers the added blocks from 2, and offset 4 gets
                                ' the total label.
                                .SetCellString(1, 7 + i * 5, nCurrentSheet, i + 1)
                                .SetCellAlign(1, 7 + i * 5, nCurrentSheet, 36)

                                .SetCellString(2, 11 + i * 5, nCurrentSheet, "综合运杂费")
                                .SetCellAlign(2, 11 + i * 5, nCurrentSheet, 36)
                            Next

                        End If

                        ' With no conditions this loop does nothing and the template block keeps
                        ' its contents.
                        For i As Integer = 0 To RowLength - 1

                            Dim conditionID As Integer

                            conditionID = CType(dt_2.Rows(i).Item("ConditionID"), Integer)
                            Dim sql_3 As String
                            Dim dt_3 As DataTable
                            ' At most four detail rows are read, one for each block offset from 0
                            ' to 3.
                            sql_3 = "select top 4 * from dbo.priceMaterialDriveDetail where driveSortID =" & driveSortID & " and  ConditionID =" & conditionID

                            dt_3 = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql_3).Tables(0)

                            For j As Integer = 0 To 3
                                ' A missing detail row throws into the empty Catch, so that row
                                ' stays blank.
                                Try
                                    .SetCellString(2, 7 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveFeeSortName"))  '运输费用名称
                                    .SetCellString(6, 7 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveBEAdress"))     '运输起止名称

                                    .SetCellString(8, 7 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveLenght"))       '运输里程
                                    Dim Fee As String
                                    Dim Feefun As String
                                    Dim Feefunction As String
                                    Fee = dt_3.Rows(j).Item("DriveFeeFormula") & ""
                                    Feefun = dt_3.Rows(j).Item("DriveFeeFormulaOther") & ""
                                    Feefunction = ""
                                    ' Both parts empty gives "", and one empty gives the other.
                                    ' Both present are joined with "+", so "a" and "b" become
                                    ' "a+b".
                                    If Fee = "" And Feefun = "" Then
                                        Feefunction = ""
                                    ElseIf Feefun = "" And Fee <> "" Then
                                        Feefunction = Fee
                                    ElseIf Fee = "" And Feefun <> "" Then
                                        Feefunction = Feefun
                                    Else
                                        Feefunction = Fee & "+" & Feefun
                                    End If

                                    .SetCellString(10, 7 + j + i * 5, nCurrentSheet, Feefunction)      '运输费用计算式
                                    .SetCellString(12, 7 + j + i * 5, nCurrentSheet, dt_3.Rows(j).Item("DriveFeeSUM"))        '运输费用小计
                                Catch ex As Exception

                                End Try
                            Next
                            '回填总计
                            .SetCellString(12, 11 + i * 5, nCurrentSheet, dt_2.Rows(i).Item("ConditionNum"))        '运输费用小计
                        Next

                        ' The category price goes into column 10 of the second-to-last row. This
                        ' layout leaves that row's unit text unchanged.
                        .SetCellString(10, .GetRows(nCurrentSheet) - 1, nCurrentSheet, dt_1.Rows(nCurrentSheet).Item("price") & "")        '运输费用小计
                    Next
                End With

                ' Errors in the sheet-building block return False without a message.
                Return True
            Catch ex As Exception
                Return False
            End Try
        Catch ex As Exception
            ' This covers earlier errors, such as a failing category query, and the Finally
            ' releases the connection lock on every path.
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function


End Class
