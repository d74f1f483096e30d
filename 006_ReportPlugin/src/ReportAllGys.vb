' Fills the total estimate sheet of a cell-control workbook from the rows of the
' PR_Report_totalGys stored procedure. WriteWorkSheet holds the module's connection lock for the
' whole run and releases it in Finally. It reads the template layout through ReportCommon and
' fills the header and footer. It then rewrites the money unit in the caption rows, inserts rows
' when the data outgrows the template, and writes one sheet row per result row, mapping each
' column to a field named in the template.
Imports VbLibrary.DataLayer

Public Class ReportAllGys
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

    Protected Overloads Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.2、总概算表"
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overloads Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_总概算表.cll"
        End Get

    End Property

    Public Overloads Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

    End Function

    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' Returns True once every row is written. A failure while filling shows an error box and
    ''' returns False. A failure before that, such as in the stored procedure call, shows the
    ''' exception message and also returns False.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()

            Dim dt As DataTable

            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.StoredProcedure, "PR_Report_totalGys").Tables(0)
            Dim pb As New frmReportPB()
            pb.Show()
            pb.Close()

            Try
                With cell
                    Dim begin_row, end_row, nCols As Integer 'n将影响当前行
                    Dim nPrimaryCols, nNextRows, nDefaultLines As Integer
                    Dim strFields() As String
                    Dim intNumDigital() As Integer

                    Dim DtRow As DataRow
                    Dim i As Integer

                    Dim sTitle As String
                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(begin_row, end_row)
                    Dim cellSheet As Short = beginSheetIndex
                    ' The first layout read keeps its primary-column value in i as the row where
                    ' data writing starts. nPrimaryCols is then reset and read again with True,
                    ' and that second value drives the header fill, caption scan, row insertion
                    ' and row numbering.
                    ReportCommon.ReportGetTableProperty(cell, cellSheet, nNextRows, nDefaultLines, nCols, nPrimaryCols, strFields, intNumDigital, False)
                    i = nPrimaryCols

                    nPrimaryCols = 0
                    ReportCommon.ReportGetTableProperty(cell, cellSheet, nNextRows, nDefaultLines, nCols, nPrimaryCols, strFields, intNumDigital, True)
                    ReportCommon.ReportFillHeadBotton(_module, cell, cellSheet, Nothing, 1, nPrimaryCols, nPrimaryCols + nDefaultLines, nNextRows)

                    Dim strTemp As String
                    strTemp = ""
                    Dim iCostPriceCount As Integer
                    ' Caption rows nPrimaryCols-2 to nPrimaryCols of columns 1 to GetCols-1 are
                    ' scanned. A calculation unit within 0.00001 of 1 turns RMB into 元, and any
                    ' other unit turns it into 万元.
                    For iCostPriceCount = 1 To .GetCols(cellSheet) - 1
                        For idx As Integer = nPrimaryCols - 2 To nPrimaryCols
                            strTemp = .GetCellString(iCostPriceCount, idx, cellSheet)
                            If strTemp.IndexOf("RMB") >= 0 Then
                                If System.Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strTemp = strTemp.Replace("RMB", "元")
                                Else
                                    strTemp = strTemp.Replace("RMB", "万元")
                                End If
                                .SetCellString(iCostPriceCount, idx, cellSheet, strTemp)
                            End If
                        Next
                    Next

                    ' The template holds nDefaultLines data rows, so 12 result rows against 10
                    ' default lines inserts 2 rows after row nPrimaryCols. An insert failure only
                    ' shows its stack trace, and writing continues.
                    If dt.Rows.Count > nDefaultLines Then
                        Try
                            .InsertRow(nPrimaryCols + 1, dt.Rows.Count - nDefaultLines, cellSheet)
                        Catch ex As Exception
                            System.Windows.Forms.MessageBox.Show(ex.StackTrace)
                        End Try
                    End If

                    .ClearArea(1, nPrimaryCols, nCols, nNextRows, cellSheet, 1)

                    For Each DtRow In dt.Rows
                        Dim m As Integer
                        For m = 1 To .GetCols(cellSheet) - 1
                            ' When the first field code is [1], column 1 gets a running number
                            ' instead of data. If both layout reads give 5, the first row written
                            ' is numbered 1.
                            If strFields(1) & "" = "[1]" And m = 1 Then
                                .SetCellString(1, i, cellSheet, CType(i - nPrimaryCols + 1, String))
                            Else
                                sTitle = strFields(m).Substring(1, strFields(m).Length - 2)

                                If DtRow.Item(sTitle) IsNot DBNull.Value Then
                                    If IsNumeric(DtRow(sTitle)) And intNumDigital(m) > 0 Then
                                        ' Zero amounts are not written, so they leave the cell
                                        ' blank.
                                        If DtRow(sTitle) <> 0 Then
                                            Dim tmpvalue As Decimal = CType(DtRow(sTitle), Decimal)
                                            Dim noStr As String
                                            noStr = New String("0", intNumDigital(m))
                                            ' Field codes are bracketed column names, and DBNull
                                            ' leaves a cell untouched. Nonzero numbers with a
                                            ' positive digit count are rounded through a format
                                            ' built from that count: 2 digits gives #.00, so
                                            ' 3.14159 is written as 3.14. Other values are written
                                            ' as text.
                                            tmpvalue = CType(Format(tmpvalue, "#." & noStr), Decimal)
                                            .SetCellDouble(m, i, cellSheet, CType(tmpvalue, Double))
                                        End If
                                    Else
                                        Dim tmpvalue As String
                                        tmpvalue = CType(DtRow(sTitle), String)
                                        .SetCellString(m, i, cellSheet, tmpvalue)
                                    End If
                                End If

                            End If
                        Next
                        i += 1
                    Next

                End With
                Return True
            Catch ex As Exception
                ' The user is told to check that the fund-flow calculation finished, and the caller
                ' gets False.
                System.Windows.Forms.MessageBox.Show("总概算表生成过程中出现了错误！" & vbCr & "请检查资金流部分是计算完毕。", "报表", Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "报表", Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return False
        Finally
            _module.UnLockConnection()
        End Try
    End Function
End Class
