' Fills the independent-costs estimate sheet for the sort with ID 5. The sort's own row comes from
' ProjTableSort and its detail rows from the PR_Report_ProjTable procedure. WriteWorkSheet holds
' the connection lock and a progress form while it fills the section's header and footer from the
' sort row. For each detail row of that sort it copies a template row and hands it to
' FillCellData. FillCellData maps bracketed field codes to row columns, and getDeCodeNum expands
' two special codes from the ration codes linked to the row's priceId.
Imports VbLibrary.DataLayer

Public Class ReportProjDepend
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase

    Protected Overloads Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.7、独立费用概算表"
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overloads Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_独立费用概算表.cll"
        End Get

    End Property

    ''' <summary>
    ''' Returns True when all sections are written and False when filling throws. If work outside
    ''' the inner block throws, the message goes to debug output and no result is set, so the caller
    ''' gets False.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim dt, dtSortTotal As DataTable
            Dim bResult As Boolean

            Dim pb As New frmReportPB()
            pb.Show()

            Try
                Dim sql As String
                sql = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal " _
                     & " FROM ProjTableSort where sortid =5"
                dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
                ' The detail procedure gets the same sort ID as the header query. Its rows must
                ' carry sortID for the view filter below, and priceId wherever the template uses a
                ' decode field.
                dtSortTotal = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "PR_Report_ProjTable @sortid= 5").Tables(0)

                With cell
                    Dim nRows, nNextRows, nStartRows, nCols, nPrimaryCols As Integer 'n将影响当前行
                    Dim strFields() As String
                    Dim intNumDigital() As Integer


                    Dim SortCount As Integer
                    Dim cellSheet As Short = beginSheetIndex
                    ReportCommon.ReportGetTableProperty(cell, cellSheet, nRows, nNextRows, nCols, nPrimaryCols, strFields, intNumDigital, True)

                    Dim strTemp As String
                    strTemp = ""
                    Dim iPubCostPriceCount As Integer
                    ' This is the same unit rewrite as the caption rows: RMB becomes 元 when the
                    ' calculation unit is within 0.00001 of 1, and 万元 otherwise.
                    For iPubCostPriceCount = 1 To .GetCols(cellSheet) - 1
                        For idx As Integer = nPrimaryCols - 2 To nPrimaryCols
                            strTemp = .GetCellString(iPubCostPriceCount, idx, cellSheet)
                            If strTemp.IndexOf("RMB") >= 0 Then
                                If System.Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strTemp = strTemp.Replace("RMB", "元")
                                Else
                                    strTemp = strTemp.Replace("RMB", "万元")
                                End If
                                .SetCellString(iPubCostPriceCount, idx, cellSheet, strTemp)
                            End If
                        Next
                    Next

                    ' The progress range is the number of sort rows. PBAdd returning True ends the
                    ' section loop early, and cells already written stay as they are.
                    pb.setPB(dt.Rows.Count, 0)
                    Dim dtRow As DataRow
                    Dim curSort As Integer
                    For Each dtRow In dt.Rows
                        If pb.PBAdd(1) = True Then
                            Exit For
                        End If
                        curSort = CType(dtRow("Sortid"), Integer)

                        ReportCommon.InsertCopy(cell, cellSheet, SortCount, -1, nRows, nNextRows, nPrimaryCols, nCols, True)

                        ReportCommon.ReportFillHeadBotton(_module, cell, cellSheet, dtRow, SortCount * nRows + 1, SortCount * nRows + nPrimaryCols, SortCount * nRows + nPrimaryCols + nNextRows, (SortCount + 1) * nRows)

                        ' Each section spans nRows template rows from SortCount * nRows + 1, and
                        ' its data starts nPrimaryCols rows into that span. With SortCount 1,
                        ' nRows 20 and nPrimaryCols 4, the section starts at row 21 and its data
                        ' at row 24.
                        nStartRows = SortCount * nRows + nPrimaryCols

                        cell.ClearArea(1, nStartRows, nCols, nStartRows + nNextRows - 1, cellSheet, 1)

                        ' Filtering the default view by the current ID, here sortID =5, limits the
                        ' loop to that section's detail rows. Each one is copied in at nStartRows
                        ' and filled, and then nStartRows moves down one.
                        dtSortTotal.DefaultView.RowFilter = "sortID =" & curSort
                        For i As Integer = 0 To dtSortTotal.DefaultView.Count - 1
                            ReportCommon.InsertCopy(cell, cellSheet, SortCount, nStartRows, nRows, nNextRows, nPrimaryCols, nCols, False)
                            FillCellData(_module, cell, cellSheet, dtSortTotal.DefaultView(i).Row, nStartRows, nCols, strFields, intNumDigital)
                            nStartRows = nStartRows + 1
                        Next

                        nStartRows = nStartRows + 1
                    Next

                    If SortCount > 0 Then cell.DeleteRow(1, nRows, 0)

                End With
                bResult = True
            Catch ex As Exception
                Debug.Write(ex.Message)
                bResult = False
            Finally
            End Try
            pb.Close()
            pb = Nothing
            Return bResult
        Catch ex As Exception
            Debug.Write(ex.Message)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Writes one sheet row from DtRow across columns 1 to ColCount, using the template's field
    ''' codes and digit counts indexed from 1. Codes of two characters or fewer are skipped. Any
    ''' exception goes to debug output and leaves the row partly written.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As Business.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Try
            With cell
                Dim iis As Integer
                Dim strKey As String
                Dim noStr As String
                Dim decVaule As Decimal
                Dim hint As String
                For iis = 1 To ColCount
                    If strFiled(iis).Length > 2 Then
                        ' The two decode codes are matched exactly in upper case, and their text
                        ' comes from getDeCodeNum. Every other code names a DtRow column once its
                        ' brackets are stripped.
                        If strFiled(iis) = "[DECODEANDNUM]" Or strFiled(iis) = "[DECODE]" Then
                            hint = getDeCodeNum(item, DtRow, strFiled(iis))
                            .SetCellString(iis, curRow, curSheet, hint)
                        Else
                            strKey = strFiled(iis).Substring(1, strFiled(iis).Length - 2)
                            If DtRow.Item(strKey) IsNot DBNull.Value Then
                                ' Nonzero numbers with a positive digit count are rounded by a
                                ' format built from that count, so 4 digits turns 1.234567 into
                                ' 1.2346, and are written as numbers. Everything else is written
                                ' as text, and DBNull leaves the cell blank.
                                If IsNumeric(DtRow(strKey)) And intNumDigital(iis) > 0 Then
                                    ' A zero amount is not written, so it leaves the cell
                                    ' blank.
                                    If DtRow(strKey) <> 0 Then
                                        decVaule = CType(DtRow(strKey), Decimal)
                                        noStr = New String("0", intNumDigital(iis))
                                        decVaule = CType(Format(decVaule, "#." & noStr), Decimal)
                                        .SetCellDouble(iis, curRow, curSheet, CType(decVaule, Double))
                                    End If
                                Else
                                    noStr = CType(DtRow(strKey), String)
                                    .SetCellString(iis, curRow, curSheet, noStr)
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
    ''' Joins the ration codes linked to the row's priceId with commas. [DECODE] gives bare codes,
    ''' and [DECODEANDNUM] appends each link's amount. The key is compared in upper case. Any other
    ''' key returns Nothing, and any exception returns an empty string.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As Business.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Try
            Dim strResult As String
            Dim tmp As String
            If StrComp(strKey.ToUpper, "[DECODE]") = 0 Then
                Dim curSql As String
                curSql = "select A.rationcode , B.amount " _
                                 & " from ProjRation A, ProjPriceAndRation B " _
                                 & " where   a.rationid=B.rationid and  B.priceid=@priceId"
                Dim curdt As DataTable
                curdt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, curSql, New System.Data.SqlClient.SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                Dim dr As DataRow
                For Each dr In curdt.Rows
                    ' A code longer than two characters loses up to two leading non-digit
                    ' characters. AB123 becomes 123, X45 becomes 45 and ABC1 becomes C1, while a
                    ' two-character code such as A1 is kept.
                    tmp = Trim(CType(dr(0), String))
                    If tmp.Length > 2 Then
                        If (StrComp(Left(tmp, 1), "0") <> 0 And StrComp(Left(tmp, 1), "1") <> 0 And StrComp(Left(tmp, 1), "2") <> 0 And StrComp(Left(tmp, 1), "3") <> 0 And StrComp(Left(tmp, 1), "4") <> 0 And StrComp(Left(tmp, 1), "5") <> 0 And StrComp(Left(tmp, 1), "6") <> 0 And StrComp(Left(tmp, 1), "7") <> 0 And StrComp(Left(tmp, 1), "8") <> 0 And StrComp(Left(tmp, 1), "9") <> 0) Then
                            tmp = Right(tmp, tmp.Length - 1)
                            If (StrComp(Left(tmp, 1), "0") <> 0 And StrComp(Left(tmp, 1), "1") <> 0 And StrComp(Left(tmp, 1), "2") <> 0 And StrComp(Left(tmp, 1), "3") <> 0 And StrComp(Left(tmp, 1), "4") <> 0 And StrComp(Left(tmp, 1), "5") <> 0 And StrComp(Left(tmp, 1), "6") <> 0 And StrComp(Left(tmp, 1), "7") <> 0 And StrComp(Left(tmp, 1), "8") <> 0 And StrComp(Left(tmp, 1), "9") <> 0) Then
                                tmp = Right(tmp, tmp.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code gets a leading comma, and the first comma is cut afterwards, so
                    ' 123 and 456 give 123,456. With no rows strResult is still Nothing, so the
                    ' Length check throws and the catch returns an empty string.
                    strResult = strResult & "," & tmp
                Next
                If strResult.Length > 0 Then
                    strResult = Right(strResult, strResult.Length - 1)
                End If
            ElseIf StrComp(strKey.ToUpper, "[DECODEANDNUM]") = 0 Then
                Dim curSql As String
                curSql = "select A.rationcode , B.amount " _
                                 & " from ProjRation A, ProjPriceAndRation B " _
                                 & " where   a.rationid=B.rationid and  B.priceid=@priceId"
                Dim curdt As DataTable
                curdt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, curSql, New System.Data.SqlClient.SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                Dim dr As DataRow
                For Each dr In curdt.Rows
                    tmp = Trim(CType(dr(0), String))
                    If tmp.Length > 2 Then
                        If (StrComp(Left(tmp, 1), "0") <> 0 And StrComp(Left(tmp, 1), "1") <> 0 And StrComp(Left(tmp, 1), "2") <> 0 And StrComp(Left(tmp, 1), "3") <> 0 And StrComp(Left(tmp, 1), "4") <> 0 And StrComp(Left(tmp, 1), "5") <> 0 And StrComp(Left(tmp, 1), "6") <> 0 And StrComp(Left(tmp, 1), "7") <> 0 And StrComp(Left(tmp, 1), "8") <> 0 And StrComp(Left(tmp, 1), "9") <> 0) Then
                            tmp = Right(tmp, tmp.Length - 1)
                            If (StrComp(Left(tmp, 1), "0") <> 0 And StrComp(Left(tmp, 1), "1") <> 0 And StrComp(Left(tmp, 1), "2") <> 0 And StrComp(Left(tmp, 1), "3") <> 0 And StrComp(Left(tmp, 1), "4") <> 0 And StrComp(Left(tmp, 1), "5") <> 0 And StrComp(Left(tmp, 1), "6") <> 0 And StrComp(Left(tmp, 1), "7") <> 0 And StrComp(Left(tmp, 1), "8") <> 0 And StrComp(Left(tmp, 1), "9") <> 0) Then
                                tmp = Right(tmp, tmp.Length - 1)
                            End If
                        End If
                    End If
                    ' The amount is trimmed and passed through Val. An amount of 2.50 gives
                    ' 123*2.5, and an empty or non-numeric amount gives 0.
                    strResult = strResult & "," & tmp & "*" & CType(Val(Trim(dr(1) & "")), String)
                Next
                If strResult.Length > 0 Then
                    strResult = Right(strResult, strResult.Length - 1)
                End If
            End If
            Return strResult
        Catch ex As Exception
            Return ""
        End Try
    End Function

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
End Class
