' Lists the PriceMaterial rows that have a positive price, excluding certain codes and requiring
' mastergive and IsMainMaterial to be 0, in gljcode order. Each row is mapped onto the template
' through its bracketed header fields. WriteWorkSheet reads the template layout once to place any
' extra columns and a second time after inserting them, so that the headers match. The connection
' stays locked for the run. Errors are shown in message boxes and make the method return False.
Imports VbLibrary.DataLayer
Public Class ReportsecondMaterial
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
            Return "2.4、次要材料预算价格汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_次要材料预算价格汇总表.cll"
        End Get
    End Property
#End Region

#Region "生成报表"
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' With an empty body the function returns the Boolean default, False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

    End Function

    ''' <summary>
    ''' Writes into sheet beginSheetIndex and returns True on success or False after showing an
    ''' error message.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim dt As DataTable
            Dim sql As String
            Dim frmpb As frmReportPB '读取进度条
            Dim blnResult As Boolean

            ' Rows are left out when their gljcode is one of the three listed codes, or when it
            ' starts with one of them and memo holds one of the listed values.
            sql = "SELECT name,unit,price,driveSortFee,memo FROM PriceMaterial where Price>0 " & _
        " and not(gljcode in  ('C110010', 'C110020','C110030' )  or (left(GljCode,7) in ('C110010','C110020','C110030') and memo  in('电' , '风'  ,'水')))  and mastergive=0 and IsMainMaterial =0 order by gljcode"

            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

            frmpb = New frmReportPB
            frmpb.Show()
            frmpb.Close()

            Try
                Dim FromRow As Short
                Dim BottomStartRow As Integer
                Dim BottomEndRow As Integer
                Dim PageRows As Integer
                Dim HeaderRows As Integer
                Dim pageHeadRows As Integer
                Dim HeaderStartRow As Integer
                Dim HeaderText() As String
                Dim col As Integer
                Dim IsintHeader() As Integer
                Dim row As Integer
                Dim i As Integer
                Dim fieldsName As String
                Dim temp As Decimal
                Dim tmpStr As String
                Dim Value As String

                With cell
                    .ReDraw()
                    .Refresh()

                    Call .PrintGetBottomTitle(BottomStartRow, BottomEndRow)

                    FromRow = beginSheetIndex

                    ' This first read of the template gives HeaderStartRow, which positions the
                    ' optional extra columns and sets the first data row.
                    Call ReportGetTableProperty(cell, FromRow, PageRows, HeaderRows, pageHeadRows, HeaderStartRow, HeaderText, IsintHeader, False)
                    row = HeaderStartRow

                    Dim colCount As Integer = 1

                    If dt.Columns.Count > 15 Then
                        .InsertCol(6, dt.Columns.Count - 15, 0)
                        ' Result column i goes to sheet column i-9, so index 16 lands in column 7.
                        ' Its caption goes above the data row and "[caption]" becomes its
                        ' placeholder.
                        For i = 15 To dt.Columns.Count - 1
                            .SetCellString(i - 15 + 6, HeaderStartRow - 1, FromRow, (dt.Columns.Item(i).Caption))
                            .SetCellString(i - 15 + 6, HeaderStartRow, FromRow, ("[" & dt.Columns.Item(i).Caption & "]"))
                        Next
                        .MergeCells(5, 3, .GetCols(FromRow) - 2, 3)
                    End If

                    HeaderStartRow = 0

                    ' This second read runs after any column insertion, so HeaderText and
                    ' IsintHeader cover every column the loop visits.
                    Call ReportGetTableProperty(cell, FromRow, PageRows, HeaderRows, pageHeadRows, HeaderStartRow, HeaderText, IsintHeader)
                    Call ReportFillHeadBotton(_module, cell, FromRow, Nothing, 1, HeaderStartRow, HeaderStartRow + HeaderRows, PageRows)

                    ' Surplus rows are inserted below the first data row. If InsertRow fails, the
                    ' stack trace is shown and writing continues.
                    If dt.Rows.Count > HeaderRows Then
                        Try
                            .InsertRow(HeaderStartRow + 1, dt.Rows.Count - HeaderRows, FromRow)
                        Catch expr As Exception
                            MessageBox.Show(expr.StackTrace)
                        End Try
                    End If

                    For Each drRow As DataRow In dt.Rows
                        For col = 1 To .GetCols(FromRow) - 1
                            If HeaderText(1) & "" = "[1]" And col = 1 Then
                                .SetCellString(1, row, FromRow, CStr(row - HeaderStartRow + 1))
                            Else
                                ' Stripping the brackets turns a header such as "[price]" into the
                                ' field name looked up in the row.
                                fieldsName = HeaderText(col).Substring(1, HeaderText(col).Length - 2)

                                If Not drRow.Item(fieldsName) Is DBNull.Value Then
                                    If IsNumeric(drRow.Item(fieldsName)) And IsintHeader(col) > 0 Then
                                        ' Numeric columns that have a decimal count show only
                                        ' values above zero, so zero or negative prices stay
                                        ' blank. With 2 decimals, 3.456 is written as 3.46.
                                        If drRow.Item(fieldsName) > 0 Then
                                            temp = CDec(drRow.Item(fieldsName))
                                            tmpStr = New String("0", IsintHeader(col))
                                            temp = Format(temp, "#." & tmpStr)
                                            .SetCellDouble(col, row, FromRow, temp)
                                        End If
                                    Else
                                        Value = drRow.Item(fieldsName)
                                        .SetCellString(col, row, FromRow, Value)
                                    End If
                                End If
                            End If
                        Next
                        row = row + 1
                        i = i + 1
                    Next

                End With

                blnResult = True

            Catch ex As Exception
                ' Any failure while filling the grid is reported with a fixed message and ends in
                ' False.
                MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                blnResult = False
            Finally
            End Try
            Return blnResult
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Pairs with the LockConnection at the start, so the connection is released whether
            ' the method returns or fails.
            _module.UnLockConnection()
        End Try
    End Function

#End Region

#End Region

End Class
