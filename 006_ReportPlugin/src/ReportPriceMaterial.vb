' Fills the main-material price summary sheet straight from PriceMaterial rows, driven by the
' template. Each content column names its source field in brackets, and the fill loop reads that
' field from every data row. Table columns beyond the fifteenth are added to the sheet with a
' caption and a bracketed placeholder. The table properties are then fetched again so the loop
' works on the widened sheet. The module connection is locked for the whole method and unlocked in
' the Finally on every path.
Imports Business.DataAccess.PrjReport.ReportClass


Public Class ReportPriceMaterial
    Inherits ReportBase

    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.3、主要材料预算价格汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_主要材料预算价格汇总表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' With no statements, the function returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()

            ' Keeps priced, main, non-master-given materials sorted by gljcode. It leaves out
            ' codes C110010, C110020 and C110030, and any code starting with them whose memo is 电,
            ' 风 or 水.
            Dim sql As String = "SELECT * FROM PriceMaterial where Price>0  and not(gljcode in  ('C110010', 'C110020','C110030' )  or (left(GljCode,7) in ('C110010','C110020','C110030') and memo  in('电' , '风'  ,'水')))  and mastergive=0 and IsMainMaterial =1 order by gljcode"
            Dim priceMaterialdt As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)

            ' The progress form is shown and closed at once; this fill takes no progress steps.
            Dim basedPB As New frmReportPB
            basedPB.Show()
            basedPB.Close()

            Try
                With cell
                    cell.ReDraw()
                    cell.Refresh()

                    Dim top As Integer
                    Dim bottom As Integer
                    cell.PrintGetBottomTitle(top, bottom)

                    Dim sheet As Short = CType(beginSheetIndex, Short)

                    Dim headBottomTopRow As Integer, headBottomHeight As Integer, contentTopRow As Integer, contentHeight As Integer, tableNameRepeat As String(), columnRepeat As Integer()
                    ReportCommon.ReportGetTableProperty(cell, sheet, headBottomHeight, contentHeight, headBottomTopRow, contentTopRow, tableNameRepeat, columnRepeat, False)

                    Dim tRowsNow As Integer = contentTopRow
                    Dim CopyRows As Integer = 1

                    '所有列
                    If priceMaterialdt.Columns.Count > 15 Then
                        ' Example: with 18 table columns, 3 sheet columns are inserted at column
                        ' 6. Table columns 15, 16 and 17 go to sheet columns 6, 7 and 8, each with
                        ' its caption in the header row and [caption] in the content row.
                        cell.InsertCol(6, priceMaterialdt.Columns.Count - 15, 0)
                        For i As Integer = 15 To priceMaterialdt.Columns.Count - 1
                            cell.SetCellString(i - 15 + 6, contentTopRow - 1, sheet, priceMaterialdt.Columns(i).Caption)

                            cell.SetCellString(i - 15 + 6, contentTopRow, sheet, "[" & priceMaterialdt.Columns(i).Caption & "]")
                        Next

                        ' The upper header row is merged from column 5 to the second-to-last
                        ' column, so it spans the widened area.
                        cell.MergeCells(5, contentTopRow - 2, cell.GetCols(sheet) - 2, contentTopRow - 2)
                    End If

                    ' contentTopRow is zeroed and the properties are fetched again with True, so
                    ' the loop below uses values taken after the columns were added.
                    contentTopRow = 0

                    ReportCommon.ReportGetTableProperty(cell, sheet, headBottomHeight, contentHeight, headBottomTopRow, contentTopRow, tableNameRepeat, columnRepeat, True)

                    ReportCommon.ReportFillHeadBotton(Me._module, cell, sheet, Nothing, 1, contentTopRow, contentTopRow + contentHeight, headBottomHeight)

                    If priceMaterialdt.Rows.Count > contentHeight Then
                        Try
                            .InsertRow(contentTopRow + 1, priceMaterialdt.Rows.Count - contentHeight, sheet)
                        Catch ex1 As Exception
                            MessageBox.Show(ex1.StackTrace)
                        End Try

                    End If

                    For Each dr As DataRow In priceMaterialdt.Rows
                        For i As Integer = 1 To .GetCols(sheet) - 1
                            ' Appending an empty string lets a Nothing entry compare as an empty
                            ' string. A column-1 placeholder of [1] means a running number,
                            ' starting at 1 on contentTopRow.
                            If tableNameRepeat(1) & "" = "[1]" And i = 1 Then
                                .SetCellString(1, tRowsNow, sheet, CStr(tRowsNow - contentTopRow + 1))
                            Else
                                ' Strips the brackets, so [unit] becomes unit. A name that is not
                                ' a column of priceMaterialdt throws, and the fill ends in the
                                ' error box below.
                                Dim pcell As String = tableNameRepeat(i).Substring(1, tableNameRepeat(i).Length - 2)
                                If dr(pcell) Is DBNull.Value = False Then
                                    ' columnRepeat gives the number of decimals. With 2, the value
                                    ' 3.456 is written as 3.46. Numeric values with 0 decimals are
                                    ' written as text. Zero is left blank.
                                    If IsNumeric(dr(pcell)) And columnRepeat(i) > 0 Then
                                        If dr(pcell) <> 0 Then
                                            Dim tmpn As Decimal = dr(pcell)
                                            Dim tmpS As String = New String("0"c, columnRepeat(i))
                                            tmpn = Format(tmpn, "#." & tmpS)
                                            .SetCellDouble(i, tRowsNow, sheet, CType(tmpn, Double))
                                        End If
                                    Else
                                        ' DBNull was ruled out above, so the value here converts
                                        ' to a string.
                                        Dim mystr As String = dr(pcell)
                                        .SetCellString(i, tRowsNow, sheet, mystr)
                                    End If
                                End If
                            End If
                        Next i
                        tRowsNow += 1
                    Next

                End With

                Return True
            Catch ex As Exception
                ' After an error, the message box is shown and the method returns False.
                MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
            End Try
        Catch ex As Exception
        Finally
            ' This runs after each Return above as well, so the connection lock is always
            ' released.
            _module.UnLockConnection()
        End Try
    End Function
End Class
