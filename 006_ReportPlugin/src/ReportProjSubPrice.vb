' Builds the building-works unit price summary sheet, with one row per price and one column per
' fee heading chosen in a dialog. The option string saved from frmReportSubentrySum holds the fee
' headings plus a trailing _True or _False flag. WriteWorkSheet parses it, picks the row query
' from the flag and shapes the header columns and merges. For each positive PriceID it fills fee
' totals from PriceAbalyseReport and a per-price summary procedure. SetReportFormat shows the
' dialog and saves a changed option, and WriteWorkSheet calls it first when no option exists yet.
Imports Business.DataAccess.PrjReport.ReportClass

Public Class ReportProjSubPrice
    Inherits ReportBase

    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.1、建筑工程单价汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_建筑工程单价汇总表.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' With no saved option the dialog is shown first. LoadOption is then called again, and a
        ' still-missing option ends the method with False before any sheet work.
        If LoadOption() Is Nothing Then
            SetReportFormat()
        End If
        Dim strOption As Object = LoadOption()

        If strOption Is Nothing Then
            Return False
        End If

        Dim op As String = CType(strOption, String)

        Dim SumManualMaterial As Boolean = True

        ' Example: option "A,一类费,二类费,_False" gives SumManualMaterial False and, once the flag is
        ' removed, overFee {"A", "一类费", "二类费"}. Every loop below starts at index 1, so overFee(0)
        ' never becomes a column.
        Dim over() As String = op.Split(",")
        If over(over.Length - 1).Trim().Equals("_False") Then
            SumManualMaterial = False
        Else
            SumManualMaterial = True
        End If
        op = op.Replace(",_False", "")
        op = op.Replace(",_True", "")
        Dim overFee() As String = op.Split(",")

        Dim length As Integer = overFee.Length
        length += 4 - 1

        Dim basedPB As New frmReportPB

        Dim sql As String = ""
        sql = " SELECT A.* , B.FeeSortID ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum   FROM ProjTable A , ProjPrice B  where a.PriceID=B.priceID and b.pricesort=1 order by A.sortId,A.Treecode "
        If SumManualMaterial = False Then
            ' This query aliases pricecode as code so the loop can read a code column from its
            ' rows.
            sql = " select  priceid,pricecode as code,name,price,unit,FeeSortID,[DBO].FUN_GetUnitPreNum( unit) unitnum from ProjPrice where pricesort=1 and priceid in(select priceid from ProjTable where priceid<>-1) "
        End If

        Dim DeFeeSortTable As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)
        basedPB.Show()
        Dim result As Boolean

        Try

            With cell

                Dim top As Short
                Dim bottom As Short
                cell.PrintGetBottomTitle(top, bottom)

                Dim sheet As Short = CType(beginSheetIndex, Short)
                Dim end_ As Integer = 1

                Dim headBottomTopRow As Integer, headBottomHeight As Integer, contentTopRow As Integer, contentHeight As Integer, tableNameRepeat As String()
                Dim columnRepeat As Integer()

                ReportCommon.ReportGetTableProperty(cell, sheet, headBottomHeight, contentHeight, headBottomTopRow, contentTopRow, tableNameRepeat, columnRepeat, True)

                Dim pageIndex As Integer = 1
                Dim pageStartIndex As Integer = 1
                ReportCommon.ReportFillHeadBotton(Me._module, cell, sheet, Nothing, (pageIndex - 1) * headBottomHeight + 1, (pageIndex - 1) * headBottomHeight + contentTopRow, (pageIndex - 1) * headBottomHeight + contentTopRow + contentHeight, pageIndex * headBottomHeight)

                ' Example: with an overFee length of 5, 3 columns are inserted at column 5.
                ' SetCols(8) then makes column 7, where the last heading goes, the last column.
                .InsertCol(5, overFee.Length - 1 - 1, 0)
                .SetCols(overFee.Length + 4 - 1, sheet)

                For j As Integer = 1 To overFee.Length - 1
                    .SetCellString(j + 3, contentTopRow - 2, 0, overFee(j))

                    ' A 一类费 heading turns the column before it into a two-row header, 机械使用费 over
                    ' 合计. It then merges the upper row across that column and the next two, so 一类费
                    ' and the following column sit under 机械使用费.
                    If overFee(j) = "一类费" Then
                        .UnmergeCells(j + 2, contentTopRow - 2 + 0, j + 2, contentTopRow - 2 + 1)
                        .SetCellString(j + 2, contentTopRow - 2, 0, "机械使用费")
                        .SetCellString(j + 2, contentTopRow - 1, 0, "合计")

                        .SetCellString(j + 3, contentTopRow - 1, 0, "一类费")
                        .MergeCells(j + 2, contentTopRow - 2 + 0, j + 2 + 2, contentTopRow - 2 + 0)
                    Else
                        If overFee(j) = "二类费" Then
                            .SetCellString(j + 3, contentTopRow - 1, 0, "二类费")
                        Else
                            ' Any other heading fills both header rows through a vertical merge.
                            .MergeCells(j + 3, contentTopRow - 2 + 0, j + 3, contentTopRow - 2 + 1)
                        End If

                    End If
                Next

                ' Row 2 is merged across every column so it spans the final width.
                .MergeCells(1, 2, .GetCols(0) - 1, 2)

                .ClearArea(1, contentTopRow, 1, contentTopRow + contentHeight, 0, 1)

                ' When there are more prices than template rows, extra rows are inserted below the
                ' first content row.
                If DeFeeSortTable.Rows.Count > contentHeight Then
                    .InsertRow(contentTopRow + 1, DeFeeSortTable.Rows.Count - contentHeight, 0)
                End If

                basedPB.setPB(DeFeeSortTable.Rows.Count, 0)
                Dim intRow As Integer = contentTopRow
                Dim main As DataTable
                Dim gljtable As DataTable
                For Each dr As DataRow In DeFeeSortTable.Rows
                    If basedPB.PBAdd(1) = True Then
                        Exit For
                    End If
                    Dim PriceID As Integer = dr("priceid")
                    ' Appending an empty string turns DBNull into "", which Val reads as 0.
                    Dim FeeSortID As Integer = Val(dr("FeesortId") & "")
                    Dim UnitNum As Single = Val(dr("unitNum") & "")

                    Dim sortSQL As String = "exec PR_Report_SumProjPriceOnePrice " & PriceID
                    Dim theTABLE As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sortSQL).Tables(0)
                    Dim sortTotal As Single = 0
                    ' Row 0 of the summary result gives the 一类费 amount in column 0 and, in column
                    ' 1, the name of the main row used for 二类费. DBNull leaves 0 and Nothing.
                    If theTABLE.Rows(0).Item(0) Is DBNull.Value = False Then
                        sortTotal = theTABLE.Rows(0).Item(0)
                    End If

                    Dim fhsortName As String
                    If theTABLE.Rows(0).Item(1) Is DBNull.Value = False Then
                        fhsortName = theTABLE.Rows(0).Item(1)
                    End If
                    .SetCellString(1, intRow, 0, dr("code"))
                    .SetCellString(2, intRow, 0, dr("name"))
                    .SetCellString(3, intRow, 0, dr("unit"))

                    ' Code, name and unit are written for every row, but fee cells only for a
                    ' positive PriceID.
                    If PriceID > 0 Then
                        Dim dateCol As New Hashtable
                        Dim mRep As New Business.Dialog.EngineePrice.PriceAbalyseReport
                        mRep.TheModule = Me._module
                        mRep.FeeSortID = FeeSortID
                        mRep.GenPriceReportTable(PriceID, main, gljtable, dateCol)

                        '填充数据
                        For j As Integer = 1 To overFee.Length - 1
                            Dim total As Double = 0
                            '一类费
                            If overFee(j) = "一类费" Then
                                total = Format(sortTotal, "0.00")
                            Else
                                If overFee(j) = "二类费" Then
                                    For Each dra As DataRow In main.Rows
                                        If dra.Item("name") = fhsortName Then
                                            ' Both amounts are rounded to two decimals before
                                            ' subtracting: a total of 150.456 and a sortTotal of
                                            ' 50.1 give 150.46 - 50.10 = 100.36.
                                            total = Format(dra.Item("total"), "0.00") - Format(sortTotal, "0.00")
                                            Exit For
                                        End If
                                    Next
                                Else
                                    For Each dra As DataRow In main.Rows
                                        If dra.Item("name") = overFee(j) Then
                                            total = Format(dra.Item("total"), "0.00")
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            ' Only positive amounts are written, divided by UnitNum: 100.36 with
                            ' UnitNum 100 becomes 1.0036.
                            If (total > 0) Then
                                .SetCellDouble(j + 3, intRow, 0, total / UnitNum)
                            End If
                        Next

                    End If
                    intRow += 1
                Next
                .SetTopRow(1)
                ' Moves the bottom title to the last rows after the row inserts, keeping its
                ' template height.
                .PrintSetBottomTitle(.GetRows(sheet) - (bottom - top + 1), .GetRows(sheet) - 1)
            End With
            result = True
        Catch ex As Exception
            Debug.Write(ex.Message)
            result = False
        Finally
        End Try

        ' The progress form is closed on both the success and the error path, since the Catch only
        ' sets result.
        basedPB.Close()
        basedPB = Nothing
        Return result
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the dialog result differs from the stored option, or none was stored,
    ''' and is then saved. An unchanged option or an error gives the Boolean default, False. The
    ''' connection stays locked while the dialog is open.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            _module.LockConnection()

            Dim frmS As New frmReportSubentrySum
            Dim str As Object = LoadOption()
            Dim strSQL As String

            With frmS
                .strSetup = CType(str, String)
                ' The dialog gets the current option string, intLx 1 and the connection, and
                ' loadData runs before the modal ShowDialog. strSetup is read back afterwards as
                ' the new option.
                .intLx = 1
                .sql = Me._module.Connection
                .loadData()
                .ShowDialog()

                strSQL = .strSetup
            End With

            If str Is Nothing OrElse Not str.Equals(strSQL) Then
                SaveOption(strSQL)
                Return True
            End If

        Catch ex As Exception
        Finally
            _module.UnLockConnection()
        End Try

    End Function
End Class
