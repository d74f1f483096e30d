' Fills a cell-control report for sort 2 of ProjTableSort with its detail rows from the stored
' procedure PR_Report_ProjTableFixture. WriteWorkSheet locks the module's connection and loads
' both tables. For each sort row, it copies the template block, fills its header and footer, then
' clears the data area. It then filters the detail rows to that sort and, for each of them,
' inserts a template row and writes it with FillCellData. FillCellData maps each template column's
' bracketed field name to a value. For the special [DECODE] and [DECODEANDNUM] fields, it calls
' getDeCodeNum, which runs a further query per row to build a list of ration codes. A progress
' form tracks the sort rows and can end the loop early.
Option Strict Off
Option Explicit On

Imports VbLibrary.DataLayer
Imports Business.DataAccess

Public Class ReportProjTableFixture
    Inherits Business.DataAccess.PrjReport.ReportClass.ReportBase


    Sub New(ByVal theModule As Business.PrjModule)
        MyBase.New(theModule)

    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.4、机电设备及安装工程概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_机电设备及安装工程概算表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' The Finally at the end unlocks the connection whether the lock, the queries or the
            ' drawing fail.
            Me._module.LockConnection()


            Dim dt As DataTable
            Dim dtFixturePrice As DataTable
            Dim pb As New frmReportPB
            Dim result As Boolean

            ' Only sort 2 is loaded, and the detail query below is tied to the same sort id.
            Dim sql As String = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=2 "
            dt = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)

            ' The procedure is run as command text with a named parameter, and the result is later
            ' filtered per sort row by its sortID column.
            dtFixturePrice = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "PR_Report_ProjTableFixture  @sortid=2").Tables(0)
            pb.Show()

            Try
                With cell
                    Dim CurSheet As Short
                    CurSheet = beginSheetIndex
                    Dim TempletRows, TempletCols As Integer
                    Dim TempletRowCount, TempletColCount As Integer
                    Dim TempletCols_Fld() As String
                    Dim TempletCols_Digital() As Integer
                    Dim index As Integer
                    Dim RowNo As Integer = 1
                    Dim iRow, iCol As Integer
                    Dim i As Integer
                    ' The True argument makes this call fill TempletRowCount, TempletColCount,
                    ' TempletCols, TempletRows and the per-column field names and digit counts
                    ' used below.
                    Call ReportCommon.ReportGetTableProperty(cell, CurSheet, TempletRowCount, TempletColCount, TempletCols, TempletRows, TempletCols_Fld, TempletCols_Digital, True) '计算数据库的长度
                    Dim singleValue As String = ""
                    '====更改报表的输出单位
                    For iCol = 1 To .GetCols(CurSheet) - 1
                        ' The unit placeholder is looked for only in the three rows that end at
                        ' TempletRows, and only in columns before the last one.
                        For iRow = TempletRows - 2 To TempletRows
                            singleValue = .GetCellString(iCol, iRow, CurSheet)
                            If singleValue.IndexOf("RMB") >= 0 Then
                                If System.Math.Abs(Me._module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    singleValue = singleValue.Replace("RMB", "元")

                                Else
                                    singleValue = singleValue.Replace("RMB", "万元")
                                End If
                                .SetCellString(iCol, iRow, CurSheet, singleValue)
                            End If
                        Next
                    Next

                    ' The progress range is the number of sort rows, and each loop pass advances
                    ' it by one.
                    pb.setPB(dt.Rows.Count, 0)
                    Dim dr As DataRow
                    Dim sortID As Integer

                    For Each dr In dt.Rows
                        ' A True result ends the loop early, and the report is still returned as
                        ' successful because no exception is raised.
                        If pb.PBAdd(1) Then
                            Exit For
                        End If
                        sortID = CType(dr("Sortid"), Integer)
                        Call ReportCommon.InsertCopy(cell, CurSheet, index, -1, TempletRowCount, TempletColCount, TempletRows, TempletCols, True)
                        ' The block's rows are offset by index * TempletRowCount, e.g. index 0,
                        ' TempletRows 5, TempletColCount 10 and TempletRowCount 20 give rows 1, 5,
                        ' 15 and 20.
                        ReportCommon.ReportFillHeadBotton(Me._module, cell, CurSheet, dr, index * TempletRowCount + 1, index * TempletRowCount + TempletRows, index * TempletRowCount + TempletRows + TempletColCount, (index + 1) * TempletRowCount)
                        '插入部分工程

                        iRow = index * TempletRowCount + TempletRows
                        ' The template's data area is cleared so that only the inserted detail
                        ' rows hold values.
                        .ClearArea(1, iRow, TempletCols, iRow + TempletColCount - 1, CurSheet, 1)
                        ' The filter text is built from the number, e.g. "sortID =2", and stays
                        ' set on the table's default view after the loop.
                        dtFixturePrice.DefaultView.RowFilter = "sortID =" & sortID
                        For i = 0 To dtFixturePrice.DefaultView.Count - 1
                            ' Each detail row first gets its own copied template row at iRow, so
                            ' the rows below it move down before the values are written.
                            ReportCommon.InsertCopy(cell, CurSheet, index, iRow, TempletRowCount, TempletColCount, TempletRows, TempletCols, False)
                            FillCellData(Me._module, cell, CurSheet, dtFixturePrice.DefaultView.Item(i).Row, iRow, TempletCols, TempletCols_Fld, TempletCols_Digital)
                            iRow = iRow + 1
                        Next
                        iRow = iRow + 1
                    Next
                    ' When index is above zero, the first TempletRowCount rows are deleted.
                    If index > 0 Then .DeleteRow(1, TempletRowCount, 0)
                End With
                result = True
            Catch X As Exception
                Debug.Write(X.Message)
                result = False
            Finally
            End Try
            ' The progress form is closed after the drawing Try on both its success and failure
            ' paths.
            pb.Close()
            pb = Nothing
            Return result
        Catch ex As Exception
            ' This handler sets no result, so the function returns the Boolean default, False.
            Debug.Write(ex.Message)
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function

    Public Shared Function FillCellData(ByVal item As Business.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Try
            Dim strKey As String
            With cell
                For I As Integer = 1 To ColCount
                    ' Names of two characters or fewer, e.g. "[]", hold no field, and their column
                    ' is left untouched.
                    If strFiled(I).Length > 2 Then
                        If strFiled(I) = "[DECODEANDNUM]" Or strFiled(I) = "[DECODE]" Then
                            Dim strVal As String = getDeCodeNum(item, DtRow, strFiled(I))
                            .SetCellString(I, curRow, curSheet, strVal)

                        Else
                            strKey = strFiled(I).Substring(1, strFiled(I).Length - 2)
                            ' A null value leaves the cell as it is, and a value that is not
                            ' numeric, or has no digit count, is written as text.
                            If DtRow.Item(strKey) IsNot DBNull.Value Then
                                If IsNumeric(DtRow.Item(strKey)) And intNumDigital(I) > 0 Then
                                    ' Zero amounts are left blank.
                                    If DtRow.Item(strKey) <> 0 Then
                                        Dim db As Decimal
                                        db = DtRow.Item(strKey)
                                        Dim strDigt As String = StrDup(intNumDigital(I), "0")
                                        ' With 3 digits the format is "#.000", so 12.34567 is
                                        ' written as 12.346.
                                        db = CDec(Format(db, "#." & strDigt))
                                        .SetCellDouble(I, curRow, curSheet, db)
                                    End If
                                Else
                                    Dim strVal As String = DtRow.Item(strKey)
                                    .SetCellString(I, curRow, curSheet, strVal)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            ' Any error, such as a field name missing from the row, stops the remaining columns of
            ' this row but not the report.
            Debug.Write(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a comma-joined list of the ration codes linked to the row's priceId, matching the key
    ''' without regard to case. For "[DECODEANDNUM]" each code is followed by "*" and its amount,
    ''' and any other key returns Nothing.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As Business.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String

        Dim rslt As String
        Try
            Dim dt As DataTable
            Dim sql As String
            Dim strRationCode As String
            If strKey.ToUpper = "[DECODE]" Then

                ' The priceId is converted with CLng before it is joined into the SQL text, so a
                ' non-numeric value throws and the result becomes empty.
                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                For Each dr As DataRow In dt.Rows
                    strRationCode = Trim(dr(0))

                    If strRationCode.Length > 2 Then
                        ' Codes longer than 2 characters lose up to two leading non-digit
                        ' characters, e.g. "AB1023" gives "1023", "X12" gives "12" and "ABC12"
                        ' gives "C12".
                        If Not Left(strRationCode, 1) = "0" And Not Left(strRationCode, 1) = "1" And Not Left(strRationCode, 1) = "2" And Not Left(strRationCode, 1) = "3" And _
                            Not Left(strRationCode, 1) = "4" And Not Left(strRationCode, 1) = "5" And Not Left(strRationCode, 1) = "6" And Not Left(strRationCode, 1) = "7" And _
                            Not Left(strRationCode, 1) = "8" And Not Left(strRationCode, 1) = "9" Then
                            strRationCode = Right(strRationCode, strRationCode.Length - 1)
                            If Not Left(strRationCode, 1) = "0" And Not Left(strRationCode, 1) = "1" And Not Left(strRationCode, 1) = "2" And Not Left(strRationCode, 1) = "3" And _
                           Not Left(strRationCode, 1) = "4" And Not Left(strRationCode, 1) = "5" And Not Left(strRationCode, 1) = "6" And Not Left(strRationCode, 1) = "7" And _
                           Not Left(strRationCode, 1) = "8" And Not Left(strRationCode, 1) = "9" Then
                                strRationCode = Right(strRationCode, strRationCode.Length - 1)
                            End If
                        End If
                    End If
                    ' rslt starts as Nothing, which concatenates as empty, so every entry gets a
                    ' leading comma that is removed after the loop.
                    rslt = rslt & "," & strRationCode

                Next
                ' With no linked rows rslt stays Nothing, its Length throws, and the Catch below
                ' returns an empty string.
                If rslt.Length > 0 Then
                    rslt = Right(rslt, rslt.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)

                For Each dr As DataRow In dt.Rows
                    strRationCode = Trim(dr(0))

                    If strRationCode.Length > 2 Then
                        If Not Left(strRationCode, 1) = "0" And Not Left(strRationCode, 1) = "1" And Not Left(strRationCode, 1) = "2" And Not Left(strRationCode, 1) = "3" And _
                        Not Left(strRationCode, 1) = "4" And Not Left(strRationCode, 1) = "5" And Not Left(strRationCode, 1) = "6" And Not Left(strRationCode, 1) = "7" And _
                        Not Left(strRationCode, 1) = "8" And Not Left(strRationCode, 1) = "9" Then
                            strRationCode = Right(strRationCode, strRationCode.Length - 1)
                            If Not Left(strRationCode, 1) = "0" And Not Left(strRationCode, 1) = "1" And Not Left(strRationCode, 1) = "2" And Not Left(strRationCode, 1) = "3" And _
                          Not Left(strRationCode, 1) = "4" And Not Left(strRationCode, 1) = "5" And Not Left(strRationCode, 1) = "6" And Not Left(strRationCode, 1) = "7" And _
                          Not Left(strRationCode, 1) = "8" And Not Left(strRationCode, 1) = "9" Then
                                strRationCode = Right(strRationCode, strRationCode.Length - 1)
                            End If
                        End If
                    End If
                    ' The amount goes through Val, so "X12" with amount 3.5 gives "12*3.5", and a
                    ' null amount gives "12*0".
                    rslt = rslt & "," & strRationCode & "*" & Val(Trim(dr(1) & ""))
                Next

                If rslt.Length > 0 Then
                    rslt = Right(rslt, rslt.Length - 1)
                End If

            End If
        Catch ex As Exception
            ' Any error, including a failed query, returns an empty string rather than a partial
            ' list.
            rslt = ""
        End Try
        Return rslt
    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The body is empty, so the function returns the Boolean default, False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

    End Function
End Class
