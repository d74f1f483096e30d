' Fills a cell-control report template with every row of the equipment transport-fee table.
' WriteWorkSheet reads the table's layout from the sheet: each column holds a bracketed field name
' and a digit count. It then inserts extra rows when the data outgrows the template and writes one
' sheet row per data row. The module's connection stays locked for the whole fill and is released
' at the end.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports Business
Imports Business.DataAccess.PrjReport.ReportClass
Public Class ReportSBDriveFee
    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' The title, category and template file name identify this report to the ReportBase machinery,
    ''' which loads the .cll template before WriteWorkSheet runs.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.04、主要设备运杂费率计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_主要设备运杂费率计算表.cll"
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
            ' The UnLockConnection call in the outer Finally releases this lock even when the
            ' query or the fill throws.
            _module.LockConnection()

            '查询数据
            Dim StrSQL As String
            ' Every column is selected because the template's formulas decide which fields are
            ' read; each bracketed name must exist as a column here.
            StrSQL = "SELECT * FROM DBO.PriceFeeForSBDrive "
            Dim dt As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, StrSQL).Tables(0)

            Dim frm As New frmReportPB()
            frm.Show()
            frm.Close()
            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    Dim nBottomTitleStartRow As Integer
                    Dim nBottomTitleEndRow As Integer
                    .PrintGetBottomTitle(nBottomTitleStartRow, nBottomTitleEndRow)
                    Dim SheetIndex As Short
                    SheetIndex = beginSheetIndex

                    Dim i As Integer, j As Integer, nStartRow As Integer, nDataRows As Integer
                    Dim arrFormula() As String, arrDigits() As Integer, nTemp As Integer

                    ' The start row from this first call becomes the first sheet row written. The
                    ' second call, with nStartRow reset to 0 and True passed, sets the nStartRow
                    ' used for header/footer filling, row insertion and numbering.
                    ReportCommon.ReportGetTableProperty(cell, SheetIndex, i, nDataRows, j, nStartRow, arrFormula, arrDigits)
                    Dim excelrow As Integer = nStartRow
                    Dim SeqNo As Integer = 1
                    nStartRow = 0
                    ReportCommon.ReportGetTableProperty(cell, SheetIndex, i, nDataRows, j, nStartRow, arrFormula, arrDigits, True)
                    ReportCommon.ReportFillHeadBotton(_module, cell, SheetIndex, Nothing, 1, nStartRow, nStartRow + nDataRows, i)

                    ' The template supplies nDataRows blank rows, and any surplus is inserted. For
                    ' example, 12 records against 10 template rows inserts 2 rows at nStartRow +
                    ' 1.
                    If dt.Rows.Count > nDataRows Then
                        .InsertRow(nStartRow + 1, dt.Rows.Count - nDataRows, SheetIndex)
                    End If

                    Dim sTemp As String

                    For Each row As DataRow In dt.Rows

                        Dim col As Integer
                        For col = 1 To .GetCols(SheetIndex) - 1
                            ' A first column whose formula is "[1]" receives a running number,
                            ' excelrow - nStartRow + 1. For example, excelrow 6 with nStartRow 5
                            ' gives 2.
                            If arrFormula(1) & "" = "[1]" And col = 1 Then
                                .SetCellString(1, excelrow, SheetIndex, CType(excelrow - nStartRow + 1, String))
                            Else
                                ' The enclosing brackets are stripped to get the column name, so
                                ' "[SBName]" becomes "SBName".
                                Dim field As String = arrFormula(col).Substring(1, arrFormula(col).Length - 2)
                                If Not row(field) Is DBNull.Value Then
                                    ' Only numeric values in columns with a positive digit count
                                    ' are written as numbers. Everything else, including numbers
                                    ' in zero-digit columns, is written as text.
                                    If IsNumeric(row(field)) And arrDigits(col) > 0 Then
                                        ' A zero amount is not written and leaves the cell blank.
                                        If row(field) <> 0 Then
                                            Dim dTemp As Decimal = CType(row(field), Decimal)
                                            Dim sDigits As String = New String("0"c, arrDigits(col))
                                            ' Formatting with "#." plus the digit count rounds the
                                            ' value. With 2 digits, 0.456 formats to ".46" and
                                            ' converts back to 0.46.
                                            dTemp = CType(Format(dTemp, "#." & sDigits), Decimal)
                                            .SetCellDouble(col, excelrow, SheetIndex, dTemp)
                                        End If
                                    Else
                                        ' The SBFrom code maps 1 to the domestic label and 2 to
                                        ' the imported label; any other code writes an empty
                                        ' string.
                                        If field = "SBFrom" Then
                                            sTemp = ""
                                            If row(field) = 1 Then
                                                sTemp = "国产"
                                            End If
                                            If row(field) = 2 Then
                                                sTemp = "进口"
                                            End If
                                        Else
                                            sTemp = row(field)
                                        End If
                                        .SetCellString(col, excelrow, SheetIndex, sTemp)
                                    End If
                                End If
                            End If
                        Next
                        excelrow += 1
                        nTemp += 1
                    Next

                End With

                Return True
            Catch ex As Exception
                ' Any error during the fill shows this message box and returns False, so the
                ' caller sees a failed sheet.
                MessageBox.Show("主要设备运杂费率计算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally

            End Try
        Catch ex As Exception
        Finally
            _module.UnLockConnection()
        End Try
    End Function

End Class
