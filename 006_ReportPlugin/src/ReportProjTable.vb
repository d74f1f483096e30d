' Fills the building works estimate sheet for the section with sort id 1: a header block from
' ProjTableSort and one spreadsheet row per detail row that PR_Report_ProjTable returns.
' WriteWorkSheet reads the template layout, rewrites the money unit in the header, clears the
' template rows and writes each detail row through FillCellData. FillCellData maps bracketed
' template field markers to data columns. The two ration code markers are built instead by
' getDeCodeNum, which runs one more query per row. The connection stays locked for the whole fill
' and is unlocked on every path.
Imports Business
Imports VbLibrary.DataLayer
Imports VbLibrary
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Public Class ReportProjTable
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.3、建筑工程概算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_建筑工程概算表.cll"
        End Get
    End Property

    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim frmPB As frmReportPB = Nothing
        Try
            _module.LockConnection()
            frmPB = New frmReportPB
            frmPB.Show()
            Dim strSql As String
            Dim Dt, dt2 As DataTable
            ' Both queries are fixed to section 1; the row filter below still narrows the detail
            ' rows to the current section's id.
            strSql = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=1"
            Dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
            dt2 = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "PR_Report_ProjTable @sortid= 1 ").Tables(0)

            Try
                With cell
                    Dim Sortid As Integer
                    Dim rt As Integer
                    Dim strFilter As String
                    Dim sheetindex As Short
                    Dim Row As Integer
                    sheetindex = CShort(beginSheetIndex)
                    Dim x As Integer
                    Dim LevelCol As Integer
                    Dim TemplateEndRow As Integer, TemplateTotalRow As Integer, TemplateColCount As Integer
                    Dim strFiled() As String, NumDigital() As Integer

                    x = 1
                    ReportGetTableProperty(cell, sheetindex, TemplateEndRow, TemplateTotalRow, TemplateColCount, LevelCol, strFiled, NumDigital, True)

                    strFilter = ""
                    ' Header rows LevelCol − 2 to LevelCol of each column are scanned for RMB. It
                    ' becomes 元 when the project's calculation unit is 1 (within 0.00001) and 万元
                    ' for any other value, such as 0.5.
                    For i As Integer = 1 To .GetCols(CType(beginSheetIndex, Short)) - 1
                        For j As Integer = LevelCol - 2 To LevelCol
                            strFilter = .GetCellString(i, j, CType(beginSheetIndex, Short))
                            If strFilter.IndexOf("RMB") >= 0 Then
                                If Convert.ToDouble(Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1)) < 0.00001 Then
                                    strFilter = strFilter.Replace("RMB", "元")
                                Else
                                    strFilter = strFilter.Replace("RMB", "万元")
                                End If
                                .SetCellString(i, j, CType(beginSheetIndex, Short), strFilter)
                            End If
                        Next
                    Next

                    frmPB.setPB(Dt.Rows.Count, 0)
                    For Each r As DataRow In Dt.Rows
                        If frmPB.PBAdd(1) Then
                            Exit For
                        End If
                        Sortid = CInt(r("Sortid"))

                        ' Row is never assigned and stays 0, so the section writes into the first
                        ' template block and rt starts at LevelCol, the first data row.
                        InsertCopy(cell, beginSheetIndex, Row, -1, TemplateEndRow, TemplateTotalRow, LevelCol, TemplateColCount, True)
                        '填写报表头部信息
                        ReportFillHeadBotton(_module, cell, beginSheetIndex, r, Row * TemplateEndRow + 1, Row * TemplateEndRow + LevelCol, Row * TemplateEndRow + LevelCol + TemplateTotalRow, (Row + 1) * TemplateEndRow)
                        rt = Row * TemplateEndRow + LevelCol

                        ' Clears the template's placeholder data rows before the detail rows are
                        ' written.
                        .ClearArea(1, rt, TemplateColCount, rt + TemplateTotalRow - 1, CType(beginSheetIndex, Short), 1)
                        dt2.DefaultView.RowFilter = "sortID =" & Sortid
                        ' Before FillCellData writes each detail row, a template row is copied in
                        ' at rt, so the section grows by one row per detail row.
                        For i As Integer = 0 To dt2.DefaultView.Count - 1
                            InsertCopy(cell, beginSheetIndex, Row, rt, TemplateEndRow, TemplateTotalRow, LevelCol, TemplateColCount, False)
                            FillCellData(_module, cell, beginSheetIndex, dt2.DefaultView(i).Row, rt, TemplateColCount, strFiled, NumDigital)
                            rt += 1
                        Next
                        rt += 1
                    Next
                    If Row > 0 Then .DeleteRow(1, TemplateEndRow, 0)
                End With
                WriteWorkSheet = True
            Catch ex As Exception
                Debug.Write(ex.Message)
                WriteWorkSheet = False
            Finally

            End Try
            ' Returns the inner result; the Finally below still unlocks the connection.
            frmPB.Close()
            frmPB = Nothing
            Return WriteWorkSheet
        Catch ex As Exception
            If frmPB IsNot Nothing Then frmPB.Close()
        Finally
            _module.UnLockConnection()
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Writes one data row into sheet row curRow, column by column, where strFiled(i) holds the
    ''' template marker for column i. Markers of two characters or fewer leave the column untouched.
    ''' Any other marker has its first and last characters stripped to name the data column, so
    ''' [PRICE] reads column PRICE, and DBNull leaves the cell blank. An exception, such as a marker
    ''' naming a column the row lacks, ends the row at that column and goes only to debug output.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As Business.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Dim strKey As String
        Dim dTmp As Decimal
        Try
            With cell
                Dim i As Integer
                For i = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            Dim stmp As String = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, stmp)
                        Else
                            strKey = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If DtRow(strKey) IsNot System.DBNull.Value Then
                                ' With a digit count above zero, numbers other than zero are
                                ' written, rounded by a "#.00"-style pattern; two digits turn
                                ' 12.346 into 12.35. Zero stays blank, and all other values are
                                ' written as text.
                                If IsNumeric(DtRow(strKey)) And intNumDigital(i) > 0 Then
                                    If (DtRow(strKey)) <> 0 Then
                                        dTmp = CDec(DtRow(strKey))
                                        Dim strNum As String = New String("0", intNumDigital(i))
                                        dTmp = CDec(Format(dTmp, "#." & strNum))
                                        .SetCellDouble(i, curRow, curSheet, dTmp)
                                    End If
                                Else
                                    Dim svalue As String = CStr(DtRow(strKey))
                                    .SetCellString(i, curRow, curSheet, svalue)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a comma list of the ration codes linked to the row's priceId through
    ''' ProjPriceAndRation, in query order. Each trimmed code longer than two characters loses up to
    ''' two leading characters that are not digits: AB123 gives 123, X1-5 gives 1-5, and 12 is left
    ''' alone. For [DECODEANDNUM], each code also gets *amount, such as 123*2.5. Key matching
    ''' ignores case.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim result As String
        Try
            If strKey.ToUpper = "[DECODE]" Then
                Dim strSql As String, str As String, dt3 As DataTable
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                               " where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))

                dt3 = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                For Each r As DataRow In dt3.Rows
                    str = VB.Trim(CType(r(0), String))
                    If str.Length > 2 Then
                        If Not VB.Left(str, 1) = "0" And Not VB.Left(str, 1) = "1" And Not VB.Left(str, 1) = "2" And Not VB.Left(str, 1) = "3" And Not VB.Left(str, 1) = "4" And Not VB.Left(str, 1) = "5" And Not VB.Left(str, 1) = "6" And Not VB.Left(str, 1) = "7" And Not VB.Left(str, 1) = "8" And Not VB.Left(str, 1) = "9" Then
                            str = VB.Right(str, str.Length - 1)
                            If Not VB.Left(str, 1) = "0" And Not VB.Left(str, 1) = "1" And Not VB.Left(str, 1) = "2" And Not VB.Left(str, 1) = "3" And Not VB.Left(str, 1) = "4" And Not VB.Left(str, 1) = "5" And Not VB.Left(str, 1) = "6" And Not VB.Left(str, 1) = "7" And Not VB.Left(str, 1) = "8" And Not VB.Left(str, 1) = "9" Then
                                str = VB.Right(str, str.Length - 1)
                            End If
                        End If
                    End If
                    ' result starts as Nothing, which & treats as empty, so the list begins with a
                    ' comma that is cut off after the loop.
                    result &= "," & str
                Next
                ' With no rations, result is still Nothing, so reading Length throws and the Catch
                ' returns an empty string.
                If result.Length > 0 Then
                    result = VB.Right(result, result.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim strSql As String, str As String, dt3 As DataTable
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                               " where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))

                dt3 = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                For Each r As DataRow In dt3.Rows
                    str = VB.Trim(CType(r(0), String))
                    If str.Length > 2 Then
                        If Not VB.Left(str, 1) = "0" And Not VB.Left(str, 1) = "1" And Not VB.Left(str, 1) = "2" And Not VB.Left(str, 1) = "3" And Not VB.Left(str, 1) = "4" And Not VB.Left(str, 1) = "5" And Not VB.Left(str, 1) = "6" And Not VB.Left(str, 1) = "7" And Not VB.Left(str, 1) = "8" And Not VB.Left(str, 1) = "9" Then
                            str = VB.Right(str, str.Length - 1)
                            If Not VB.Left(str, 1) = "0" And Not VB.Left(str, 1) = "1" And Not VB.Left(str, 1) = "2" And Not VB.Left(str, 1) = "3" And Not VB.Left(str, 1) = "4" And Not VB.Left(str, 1) = "5" And Not VB.Left(str, 1) = "6" And Not VB.Left(str, 1) = "7" And Not VB.Left(str, 1) = "8" And Not VB.Left(str, 1) = "9" Then
                                str = VB.Right(str, str.Length - 1)
                            End If
                        End If
                    End If

                    ' Appending an empty string turns a DBNull amount into text that Val reads as
                    ' 0, giving for example 123*0.
                    result &= "," & str & "*" & Val(VB.Trim(CType(r(1) & "", String)))
                Next
                If result.Length > 0 Then
                    result = VB.Right(result, result.Length - 1)
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a DBNull priceId that CLng cannot convert, gives an empty
            ' string.
            result = ""
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns False: this report has no format options to set.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Has no body, so it returns False, the default for Boolean.
    ''' </summary>
    Public Overloads Overrides Function SetReportFormat() As Boolean
    End Function
End Class
