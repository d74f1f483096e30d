' Builds a mix-proportion sheet with one row per PriceAssort record and one pair of quantity and
' total columns per detail that the PR_Report_AssortSelectDistinctDetail procedure returns.
' WriteWorkSheet holds the module connection locked for the whole run. It first lets the
' base-class helpers read the template layout and fill its head and bottom areas. It then widens
' the grid and writes each record. For every record a second procedure returns that record's
' detail rows, and a DataView filter on code and unit matches them to the column pairs.
Imports VbLibrary.DataLayer

Public Class ReportAssort
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

#Region "构造函数"
    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub
#End Region

#Region "重载函数"

#Region "报表基本属性"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.03、混凝土及砂浆配合比计算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_混凝土及砂浆配合比计算表.cll"
        End Get
    End Property
#End Region

#Region "生成报表"
    ''' <summary>
    ''' Writes into sheet beginSheetIndex. Returns True once the grid is filled and False if
    ''' anything in the inner block throws; the error message only goes to Debug output.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim blnResult As Boolean
        Dim frmPB As frmReportPB = Nothing
        Try
            _module.LockConnection()

            Dim dt As DataTable
            Dim dtDetail As DataTable
            Dim strSql As String

            frmPB = New frmReportPB
            frmPB.Show()

            strSql = "select * from PriceAssort"
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            strSql = "exec PR_Report_AssortSelectDistinctDetail "
            dtDetail = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            Try
                Dim FromRow As Short
                Dim FromColumn As Integer
                Dim BottomStartRow As Short
                Dim BottomEndRow As Short
                Dim PageIndex As Integer
                Dim PageRows As Integer
                Dim HeaderRows As Integer
                Dim pageHeadRows As Integer
                Dim HeaderStartRow As Integer
                Dim HeaderText() As String
                Dim IsintHeader() As Integer
                Dim i As Integer
                Dim row As Integer
                Dim assortCode As String
                Dim decPrice As Double
                Dim decAmount As Double
                Dim detailcode As String
                Dim detailUnit As String
                Dim dt2 As DataTable

                With cell

                    FromRow = beginSheetIndex
                    FromColumn = 1

                    Call .PrintGetBottomTitle(BottomStartRow, BottomEndRow)

                    Call ReportGetTableProperty(cell, FromRow, PageRows, HeaderRows, pageHeadRows, HeaderStartRow, HeaderText, IsintHeader)

                    ' PageIndex is never assigned, so it is 0 here. The row arguments become 1,
                    ' HeaderStartRow, HeaderStartRow+HeaderRows and PageRows, which covers the
                    ' first page only.
                    Call ReportFillHeadBotton(_module, cell, FromRow, Nothing, PageIndex * PageRows + 1, PageIndex * PageRows + HeaderStartRow, PageIndex * PageRows + HeaderStartRow + HeaderRows, (PageIndex + 1) * PageRows)

                    '先增加多余的行和列到模板中
                    .InsertCol(5, (dtDetail.Rows.Count - 1) * 2, 0)

                    ' Detail i takes columns 4+2i for quantity and 5+2i for total, so detail 2
                    ' lands in columns 8 and 9. The InsertCol above adds two columns for each
                    ' detail after the first. Its name is merged over both columns two rows above
                    ' the data, and the row just above the data holds the unit and total labels.
                    For i = 0 To dtDetail.Rows.Count - 1
                        .MergeCells(3 + i * 2 + 1, HeaderStartRow - 2, 3 + i * 2 + 2, HeaderStartRow - 2)
                        .SetCellString(3 + i * 2 + 1, HeaderStartRow - 2, 0, dtDetail.Rows(i).Item("name"))
                        .SetCellString(3 + i * 2 + 1, HeaderStartRow - 1, 0, "数量(" & dtDetail.Rows(i).Item("unit") & ")")
                        .SetCellString(3 + i * 2 + 2, HeaderStartRow - 1, 0, "合计(元)")
                    Next
                    ' Clears column 1 over the template's data rows before the sequence numbers
                    ' are written.
                    .ClearArea(1, HeaderStartRow, 1, HeaderStartRow + HeaderRows, 0, 1)
                    ' The template provides HeaderRows data rows, so only the surplus is inserted,
                    ' below the first data row, which pushes the bottom title down. With 30
                    ' records and 20 template rows, 10 rows are added.
                    If dt.Rows.Count > HeaderRows Then
                        .InsertRow(HeaderStartRow + 1, dt.Rows.Count - HeaderRows, 0)
                    End If

                    frmPB.setPB(dt.Rows.Count)
                    row = HeaderStartRow '定义写入的行
                    For Each drRow As DataRow In dt.Rows
                        ' When PBAdd returns True the loop stops early, the remaining records stay
                        ' unwritten, and the method still returns True.
                        If frmPB.PBAdd(1) Then Exit For

                        assortCode = drRow.Item("AssortCode")

                        '先求出此定额编号下有多少详细行
                        strSql = "exec PR_Report_AssortDetail_SelectALL '" + assortCode.Replace("'", "''") + "'"
                        ' Single quotes in the code are doubled so that it stays one SQL string
                        ' literal.
                        dt2 = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

                        ' Column 1 gets a running number, so the first record shows 1.
                        .SetCellDouble(1, row, 0, row - HeaderStartRow + 1)
                        .SetCellString(2, row, 0, drRow.Item("name"))
                        ' Formatting with ".00" and converting back rounds the price to two
                        ' decimals, for example 12.346 becomes 12.35.
                        .SetCellDouble(3, row, 0, CDbl(Format(drRow.Item("price"), ".00")))
                        For i = 0 To dtDetail.Rows.Count - 1
                            detailcode = dtDetail.Rows(i).Item("detailcode")
                            detailUnit = dtDetail.Rows(i).Item("unit")
                            dt2.DefaultView.RowFilter = "detailCode = '" + detailcode.Replace("'", "''") + "' and unit='" + detailUnit.Replace("'", "''") + "'"
                            ' Cells are written only when exactly one detail row matches both code
                            ' and unit. No match, or several matches, leaves both cells of the
                            ' pair blank.
                            If dt2.DefaultView.Count = 1 Then
                                decPrice = dt2.DefaultView(0).Item("total")
                                decAmount = dt2.DefaultView(0).Item("newamount")
                                ' Quantities are rounded to 3 decimals and totals to 2. Values of
                                ' zero or below are left blank.
                                If decAmount > 0 Then
                                    .SetCellDouble(3 + i * 2 + 1, row, 0, CDbl(Format(decAmount, "0.000")))
                                End If
                                If decPrice > 0 Then
                                    .SetCellDouble(3 + i * 2 + 2, row, 0, CDbl(Format(decPrice, "0.00")))
                                End If
                            End If
                        Next
                        row = row + 1
                    Next

                    ' Moves the bottom title onto the last rows of the grown sheet. A 3-row title
                    ' on a 50-row sheet ends up spanning rows 47 to 49.
                    .PrintSetBottomTitle(.GetRows(FromRow) - (BottomEndRow - BottomStartRow + 1), .GetRows(FromRow) - 1)

                End With

                blnResult = True
            Catch ex As Exception
                Debug.Write(ex.Message)
                blnResult = False
            Finally
            End Try
            frmPB.Close()
            ' Clearing the reference keeps the outer Finally from closing the form a second time.
            frmPB = Nothing
            Return blnResult
        Catch ex As Exception
            Debug.Write(ex.Message)
        Finally
            If frmPB IsNot Nothing Then
                frmPB.Close()
            End If
            ' Pairs with the LockConnection at the start, so the connection is released on every
            ' exit path.
            _module.UnLockConnection()
        End Try

    End Function

#End Region

    ''' <summary>
    ''' False means the report has no options dialog.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region


End Class
