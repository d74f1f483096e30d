' Fills the installation unit price summary sheet: one spreadsheet row per installation price
' (price sort 2), holding code, name, unit and one column per fee chosen in the saved report
' option. WriteWorkSheet reads that option and runs SetReportFormat first if none is saved, so the
' user picks the fees before anything is written. It then widens the template to the chosen fee
' count and relabels the header. Each row is filled from a per-price stored procedure total and
' the fee table built by PriceAbalyseReport, with every amount divided by the price's unit factor.
' A progress form lets the user stop the fill early.
Imports Business
Imports VbLibrary.DataLayer
Imports VbLibrary
Imports System.Data.SqlClient

Public Class ReportProjFixtureEngineerPrice
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.2、安装工程单价汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_安装工程单价汇总表.cll"
        End Get
    End Property
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
                    ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim BeginPageIdx As Short
        Dim EndPageIdx As Short
        Dim strSetup As Object
        strSetup = Me.LoadOption()
        ' With no saved option, the format dialog runs once and the option is read again. If it is
        ' still unset, nothing is written and False is returned.
        If strSetup Is Nothing Then
            Me.SetReportFormat()
        End If
        strSetup = Me.LoadOption()
        If strSetup Is Nothing Then Return False
        Dim sortStr As String = CStr(strSetup)
        Dim intRowIdxPB As Integer
        Dim strFields() As String
        Dim strFieldSplit As String
        Dim sel As Boolean = True
        ' The option is a comma list of fee names ending in a _True or _False flag, and entry 0 is
        ' never read as a fee, so the loops start at index 1. For example "X,人工费,一类费,二类费,_False"
        ' gives sel = False and, once the flag is cut off, three fee columns.
        strFields = sortStr.Split(",")
        strFieldSplit = CStr(strSetup).Replace(",_False", "").Replace(",_True", "")

        If strFields(strFields.Length - 1).Trim.Equals("_False") Then
            sel = False
        Else
            sel = True
        End If
        strFields = strFieldSplit.Split(",")
        intRowIdxPB = strFields.Length + 4 - 1
        Dim frmPB As New frmReportPB
        Dim strSql As String = " SELECT A.* , B.FeeSortID ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum   FROM ProjTable A , ProjPrice B  where a.PriceID=B.priceID  and b.pricesort=2 order by A.sortId,A.Treecode "
        ' With _True, each ProjTable row joined to its installation price is listed in table
        ' order, so a price used twice appears twice. With _False, each installation price
        ' referenced by ProjTable appears once, and pricecode is aliased to code so the fill loop
        ' reads the same column names.
        If sel = False Then
            strSql = " select   priceid,pricecode as code,name,price,unit,FeeSortID,[DBO].FUN_GetUnitPreNum( unit) unitnum from ProjPrice where pricesort=2 and priceid in(select priceid from ProjTable where priceid<>-1) "
        End If
        Dim Dt As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
        frmPB.Show()

        Try
            With cell
                ' Saves the bottom title row range so it can be moved to the sheet's new last rows
                ' once data rows are inserted.
                .PrintGetBottomTitle(BeginPageIdx, EndPageIdx)
                Dim sheetindex As Short
                Dim Row, maxRow As Integer
                sheetindex = CShort(beginSheetIndex)
                Dim x As Integer
                Dim LevelCol As Integer
                Dim TemplateEndRow As Integer, TemplateTotalRow As Integer, TemplateColCount As Integer
                Dim strFiled() As String, NumDigital() As Integer
                x = 1
                ReportGetTableProperty(cell, sheetindex, TemplateEndRow, TemplateTotalRow, TemplateColCount, LevelCol, strFiled, NumDigital, True)
                ' Row is never assigned and stays 0, so these ranges are 1, LevelCol, LevelCol +
                ' TemplateTotalRow and TemplateEndRow.
                ReportFillHeadBotton(_module, cell, sheetindex, Nothing, Row * TemplateEndRow + 1, Row * TemplateEndRow + LevelCol, Row * TemplateEndRow + LevelCol + TemplateTotalRow, (Row + 1) * TemplateEndRow)
                ' Fees go in columns 4 to Length + 2, so inserting Length − 2 columns at 5 beside
                ' column 4 gives one column per fee. With four entries, the fees fill columns 4, 5
                ' and 6, and the column count is set to 7.
                .InsertCol(5, strFields.Length - 1 - 1, 0)
                .SetCols(CShort(strFields.Length + 3), beginSheetIndex)
                ' Header rows are LevelCol − 2 and LevelCol − 1. 一类费 takes over the column before
                ' it, which gets 机械使用费 above 合计, and that group label is merged over three
                ' columns. So 一类费 must follow the total column and precede 二类费. Every other fee
                ' merges its two header rows into one.
                For i As Integer = 1 To strFields.Length - 1
                    .SetCellString(i + 3, LevelCol - 2, 0, strFields(i))
                    If strFields(i) = "一类费" Then
                        .UnmergeCells(i + 2, LevelCol - 2, i + 2, LevelCol - 1)
                        .SetCellString(i + 2, LevelCol - 2, 0, "机械使用费")
                        .SetCellString(i + 2, LevelCol - 1, 0, "合计")
                        .SetCellString(i + 3, LevelCol - 1, 0, "一类费")
                        .MergeCells(i + 2, LevelCol - 2, i + 4, LevelCol - 2)
                    ElseIf strFields(i) = "二类费" Then
                        .SetCellString(i + 3, LevelCol - 1, 0, "二类费")
                    Else
                        .MergeCells(i + 3, LevelCol - 2, i + 3, LevelCol - 1)
                    End If
                Next

                ' The title row is merged from column 1 to GetCols(0) − 1, so it spans the widened
                ' sheet.
                .MergeCells(1, 2, .GetCols(0) - 1, 2)

                '首先清除缺省的所有行
                .ClearArea(1, LevelCol, 1, LevelCol + TemplateTotalRow, 0, 1)
                If Dt.Rows.Count > TemplateTotalRow Then '如果需要的行数大于缺省行数
                    '则插入行
                    .InsertRow(LevelCol + 1, Dt.Rows.Count - TemplateTotalRow, 0)
                End If
                frmPB.setPB(Dt.Rows.Count, 0)
                maxRow = LevelCol
                For Each r As DataRow In Dt.Rows
                    ' PBAdd returning True means the user stopped the fill; the rows already
                    ' written are kept and the sheet is still finished below.
                    If frmPB.PBAdd(1) Then
                        Exit For
                    End If
                    Dim PriceID As Integer = CType(r("priceid"), Integer)
                    ' Appending "" turns DBNull into an empty string, which Val reads as 0. A
                    ' missing unit factor therefore divides every fee by zero.
                    Dim FeeSortID As Integer = CType(Val(r("FeesortId") & ""), Integer)
                    Dim NumUnit As Single = CType(Val(r("unitNum") & ""), Single)
                    ' The procedure's first row gives the price's procedure total in column 0,
                    ' with DBNull read as 0. Column 1 holds a fee name that the 二类费 column looks
                    ' up in TotalDt.
                    Dim Ds As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & PriceID).Tables(0)
                    Dim SumPriceTotal, SumFixTotal As Single
                    Dim sumFeeSortID As String
                    ' A Dim inside a loop keeps its value between passes, so the total and fee sort
                    ' id are reset explicitly for each price.
                    SumPriceTotal = 0
                    sumFeeSortID = Nothing
                    If Ds.Rows(0)(0) IsNot System.DBNull.Value Then
                        SumPriceTotal = CType(Ds.Rows(0)(0), Single)
                    End If
                    If Ds.Rows(0)(1) IsNot System.DBNull.Value Then
                        sumFeeSortID = CType(Ds.Rows(0)(1), String)
                    End If
                    .SetCellString(1, maxRow, 0, CType(r("code"), String))
                    .SetCellString(2, maxRow, 0, CType(r("name"), String))
                    .SetCellString(3, maxRow, 0, CType(r("unit"), String))
                    ' Rows whose PriceID is 0 or less keep only code, name and unit; the fee table
                    ' is built only for positive ids.
                    If PriceID > 0 Then '添加直接费信息
                        Dim Amonut As Double = 0
                        Dim ht As Hashtable = New Hashtable()
                        Dim abal As Dialog.EngineePrice.PriceAbalyseReport = New Dialog.EngineePrice.PriceAbalyseReport()
                        abal.TheModule = Me._module
                        abal.FeeSortID = FeeSortID

                        Dim TotalDt As DataTable, MaterialDt As DataTable
                        ' TotalDt is read below by matching its name column against the chosen fee
                        ' names and taking the total column of the first match.
                        abal.GenPriceReportTable(PriceID, TotalDt, MaterialDt, ht)
                        For i As Integer = 1 To strFields.Length - 1
                            Amonut = 0
                            If strFields(i) = "一类费" Then
                                ' 一类费 is the procedure total rounded to two places, per unit
                                ' like the other fees.
                                Amonut = CType(Format(SumPriceTotal, "0.00"), Double) / NumUnit
                            ElseIf strFields(i) = "二类费" Then
                                ' 二类费 is the fee named by the procedure's second column less the
                                ' procedure total. With no such fee row it stays 0 and the cell
                                ' stays blank.
                                For Each rr As DataRow In TotalDt.Rows
                                    If rr("name") = sumFeeSortID Then
                                        ' Both totals are rounded to two places before
                                        ' subtracting. For example, 123.456 and 23.454 give 123.46
                                        ' − 23.45 = 100.01, and a unit factor of 10 makes that
                                        ' 10.001.
                                        Amonut = (CType(Format(rr("total"), "0.00"), Double) - CType(Format(SumPriceTotal, "0.00"), Double)) / NumUnit
                                        Exit For
                                    End If
                                Next

                            Else
                                ' A chosen fee missing from TotalDt leaves its cell blank.
                                For Each rr As DataRow In TotalDt.Rows
                                    If rr("name") = strFields(i) Then
                                        Amonut = CType(Format(rr("total"), "0.00"), Double) / NumUnit
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Zero and negative amounts leave the cell blank.
                            If Amonut > 0 Then .SetCellDouble(i + 3, maxRow, 0, Amonut)
                        Next
                    End If
                    maxRow += 1
                Next
                .SetTopRow(1)
                ' Moves the bottom title to the sheet's last rows at the same size. A saved range
                ' of 20 to 22 on a 50-row sheet becomes rows 47 to 49.
                .PrintSetBottomTitle(.GetRows(sheetindex) - CShort(EndPageIdx - BeginPageIdx) - 1, .GetRows(sheetindex) - 1)
            End With
            WriteWorkSheet = True
        Catch ex As Exception
            Debug.Write(ex.Message)
            WriteWorkSheet = False
        Finally

        End Try
        frmPB.Close()
        frmPB = Nothing
    End Function
    ''' <summary>
    ''' Returns True, matching this report's use of SetReportFormat to choose its fee columns.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows the fee selection dialog seeded with the saved option and the connection. It saves the
    ''' dialog's result only when nothing was saved before or the result differs, and returns True
    ''' only then. A dialog error is swallowed and gives False. The connection is locked for the
    ''' dialog and always unlocked in Finally.
    ''' </summary>
    Public Overloads Overrides Function SetReportFormat() As Boolean
        Try
            _module.LockConnection()
            '弹出窗体设置统计项目
            Dim frmConfiger As New frmReportSubentrySum
            Dim strSetup As Object = Me.LoadOption()
            Dim strSetupNew As String
            With frmConfiger
                .strSetup = CType(strSetup, String)
                .intLx = 1
                .sql = Me._module.Connection
                .loadData()
                .ShowDialog()
                strSetupNew = .strSetup
            End With
            frmConfiger.Dispose()
            If strSetup Is Nothing OrElse Not strSetup.Equals(strSetupNew) Then
                Me.SaveOption(strSetupNew)
                Return True
            End If
        Catch ex As Exception

        Finally
            Me._module.UnLockConnection()
        End Try
        Return False
    End Function
End Class
