' Builds the metal-structure equipment estimate sheet in a Cell report control from the loaded
' template. WriteWorkSheet locks the module connection and loads the sort row with id 3 and its
' detail rows from a stored procedure. It reads the sheet layout through ReportCommon, localizes
' currency labels, then writes a header block followed by one row per detail record. FillCellData
' maps each record onto columns using bracketed field markers taken from the sheet, and
' getDeCodeNum builds the comma-joined code lists for the two special markers. The connection
' stays locked until WriteWorkSheet finishes, whether it succeeds or fails.
Imports VbLibrary.DataLayer
Imports Business
Imports Business.DataAccess.PrjReport.ReportClass
Imports System.Math
Imports Business.DataAccess
Imports System.Drawing
Imports CELL50Lib


''' <summary>
''' The column-to-field mapping is read from the loaded sheet by ReportGetTableProperty, so changing
''' which fields appear means editing the template's bracketed markers, not this class.
''' </summary>
Public Class ReportProjTableMMFixture
    Inherits ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
#Region " ReportPlugin Members "

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.5、金属结构设备及装工程概算表"
        End Get
    End Property


    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_金属结构设备及装工程概算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' 写表
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal Cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            ' Locked before any query; the outer Finally unlocks it on every path, including when
            ' the progress form or a query throws.
            _Module.LockConnection()
            Dim SortName As String
            Dim strSql As String
            Dim TSortDt As DataTable
            Dim TTableDt As DataTable
            Dim frmPB As frmReportPB
            Dim TSpace As Boolean

            Dim CurSheet As Short
            Dim CurRow As Integer

            Dim CurRepeatIndex As Integer
            Dim hd As Integer
            Dim Hn As Integer
            Dim ColCount As Integer
            Dim RowCount As Integer
            Dim FiledList() As String
            Dim DigitalList() As Integer
            Dim SortId As Integer
            Dim m, P, TotalRow As Integer
            Dim ValueText As String
            Try
                frmPB = New frmReportPB
                frmPB.Show()
                strSql = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal " & _
                                    " FROM ProjTableSort where sortid=3 "
                ' Only sort id 3 is selected, so the loop below runs once per matching
                ' ProjTableSort row.
                TSortDt = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, strSql).Tables(0)

                ' Detail rows for the same sort id; they are narrowed per sort later through
                ' DefaultView.RowFilter.
                TTableDt = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "PR_Report_ProjTableFixture  @sortid=3").Tables(0)
                Try
                    With Cell

                        CurSheet = beginSheetIndex
                        m = 1
                        '读取行列信息
                        ReportCommon.ReportGetTableProperty(Cell, CurSheet, hd, Hn, ColCount, RowCount, FiledList, DigitalList, True)


                        Dim I As Integer

                        ValueText = ""
                        ' Scans rows RowCount-2 to RowCount in every column except the last,
                        ' replacing the RMB placeholder with a unit chosen by CalcluteUnit: a
                        ' value of 1 (within 0.00001) gives 元, and any other value, e.g. 10000,
                        ' gives 万元.
                        For T As Integer = 1 To .GetCols(CurSheet) - 1
                            For F As Integer = RowCount - 2 To RowCount
                                ValueText = .GetCellString(T, F, CurSheet)
                                If ValueText.IndexOf("RMB") >= 0 Then
                                    If Abs(_Module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                        ValueText = ValueText.Replace("RMB", "元")
                                    Else
                                        ValueText = ValueText.Replace("RMB", "万元")
                                    End If
                                    .SetCellString(T, F, CurSheet, ValueText)
                                End If
                            Next
                        Next


                        frmPB.setPB(TSortDt.Rows.Count, 0)


                        For Each JRow As DataRow In TSortDt.Rows
                            ' When PBAdd returns True the loop stops early; the remaining sorts
                            ' are not written and the method still returns True.
                            If frmPB.PBAdd(1) = True Then
                                Exit For
                            End If

                            SortId = JRow("Sortid")
                            '插入标题
                            ReportCommon.InsertCopy(Cell, CurSheet, CurRepeatIndex, -1, hd, Hn, RowCount, ColCount, True)

                            ' The header and footer ranges are offset by CurRepeatIndex * hd, so
                            ' with CurRepeatIndex 0 they span rows 1 to RowCount and RowCount+Hn
                            ' to hd.
                            ReportCommon.ReportFillHeadBotton(_Module, Cell, CurSheet, JRow, CurRepeatIndex * hd + 1, CurRepeatIndex * hd + RowCount, CurRepeatIndex * hd + RowCount + Hn, (CurRepeatIndex + 1) * hd)


                            ' Data starts at row RowCount within the block, e.g. row 5 when
                            ' RowCount is 5 and CurRepeatIndex is 0; the Hn rows from there are
                            ' cleared of template content before filling.
                            TotalRow = CurRepeatIndex * hd + RowCount
                            .ClearArea(1, TotalRow, ColCount, TotalRow + Hn - 1, CurSheet, 1)
                            '将数据间隔添加
                            TTableDt.DefaultView.RowFilter = "sortID =" & SortId
                            For I = 0 To TTableDt.DefaultView.Count - 1

                                '判断是否要加行
                                ReportCommon.InsertCopy(Cell, CurSheet, CurRepeatIndex, TotalRow, hd, Hn, RowCount, ColCount, False)

                                FillCellData(_Module, Cell, CurSheet, TTableDt.DefaultView(I).Row, TotalRow, ColCount, FiledList, DigitalList)
                                TotalRow = TotalRow + 1
                            Next

                            ' This extra increment leaves one blank row between sorts.
                            TotalRow = TotalRow + 1
                        Next

                        If CurRepeatIndex > 0 Then
                            .DeleteRow(1, hd, 0)
                        End If
                    End With
                    TSpace = True
                Catch Ex As Exception
                    Debug.Write(Ex.Message)
                    TSpace = False

                Finally

                End Try
                frmPB.Close()
                frmPB = Nothing
                Return TSpace
            Catch ex As Exception
                Debug.Write(ex.Message)
                If Not frmPB Is Nothing Then
                    frmPB.Close()
                    frmPB = Nothing
                End If

            End Try

        Finally
            _Module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Writes one record into curRow. A marker such as "[Amount]" has its brackets stripped to give
    ''' the column name, and entries of two characters or fewer are skipped. The two code-list
    ''' markers are matched case-sensitively and go through getDeCodeNum instead of a column lookup.
    ''' Any exception, such as a missing column, ends the row and is only written to debug output.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As Business.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
        ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, _
        ByVal intNumDigital() As Integer)
        Dim T As Integer
        Dim ValueFormat As String
        Dim StrValue As String
        Dim curValue As Decimal
        Try
            With cell
                For T = 1 To ColCount
                    If strFiled(T).Length > 2 Then
                        If strFiled(T) = "[DECODEANDNUM]" Or strFiled(T) = "[DECODE]" Then
                            StrValue = getDeCodeNum(item, DtRow, strFiled(T))
                            .SetCellString(T, curRow, curSheet, StrValue)

                        Else
                            ValueFormat = strFiled(T).Substring(1, strFiled(T).Length - 2)

                            If DtRow(ValueFormat) Is DBNull.Value Then

                            Else
                                ' A positive digit count selects numeric output; zero digits or a
                                ' non-numeric value falls through to the string branch.
                                If IsNumeric(DtRow(ValueFormat)) And intNumDigital(T) > 0 Then
                                    ' Zero is not written and leaves the cell blank.
                                    If ((DtRow(ValueFormat)) <> 0) Then  ''说明要将数值填充到表格中
                                        curValue = DtRow(ValueFormat)
                                        Dim TStr As String
                                        TStr = New String("0", intNumDigital(T))
                                        ' Format returns text that is converted back to Decimal,
                                        ' which rounds to the digit count: 1234.5678 with 2 digits
                                        ' becomes "1234.57", i.e. 1234.57.
                                        curValue = Format(curValue, "#." & TStr)
                                        .SetCellDouble(T, curRow, curSheet, curValue)
                                    End If
                                Else
                                    StrValue = DtRow(ValueFormat)
                                    .SetCellString(T, curRow, curSheet, StrValue)

                                End If
                            End If

                        End If
                    End If
                Next
            End With
        Catch Ex As Exception
            Debug.Write(Ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Looks up the ration codes linked to the row's priceId and joins them with commas. Codes
    ''' longer than two characters lose up to two leading non-digit characters, e.g. "GY1234"
    ''' becomes "1234" and "A12" becomes "12". With "[DECODEANDNUM]" each code is followed by "*"
    ''' and its amount, giving for example "1234*2.5,50012*3". The key is compared in upper case.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As Business.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim RemarkStr As String
        Dim str As String
        Dim TStr As String
        Dim strSql As String
        Dim Tdt As DataTable
        Dim JRow As DataRow

        Try
            If strKey.ToUpper = "[DECODE]" Then
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                 " where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                Tdt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

                For Each JRow In Tdt.Rows
                    RemarkStr = Trim(JRow(0))
                    If RemarkStr.Length > 2 Then
                        If ((Left(RemarkStr, 1) <> "0")) And ((Left(RemarkStr, 1) <> "1")) And ((Left(RemarkStr, 1) <> "2")) And ((Left(RemarkStr, 1) <> "3")) And ((Left(RemarkStr, 1) <> "4")) And ((Left(RemarkStr, 1) <> "5")) _
                        And ((Left(RemarkStr, 1) <> "6")) And ((Left(RemarkStr, 1) <> "7")) And ((Left(RemarkStr, 1) <> "8")) And ((Left(RemarkStr, 1) <> "9")) Then
                            RemarkStr = Right(RemarkStr, RemarkStr.Length - 1)
                            If ((Left(RemarkStr, 1) <> "0")) And ((Left(RemarkStr, 1) <> "1")) And ((Left(RemarkStr, 1) <> "2")) And ((Left(RemarkStr, 1) <> "3")) And ((Left(RemarkStr, 1) <> "4")) And ((Left(RemarkStr, 1) <> "5")) _
                            And ((Left(RemarkStr, 1) <> "6")) And ((Left(RemarkStr, 1) <> "7")) And ((Left(RemarkStr, 1) <> "8")) And ((Left(RemarkStr, 1) <> "9")) Then
                                RemarkStr = Right(RemarkStr, RemarkStr.Length - 1)
                            End If
                        End If

                    End If
                    ' Each code is prefixed with a comma and the leading one is removed after the
                    ' loop; str starts as Nothing, which concatenates as an empty string.
                    str = str & "," & RemarkStr
                Next
                ' If the query returned no rows, str is still Nothing here, so reading Length
                ' throws and the Catch returns an empty string.
                If str.Length > 0 Then
                    str = Right(str, str.Length - 1)
                End If

            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                 " where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                Tdt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

                For Each JRow In Tdt.Rows
                    RemarkStr = Trim(JRow(0))
                    If RemarkStr.Length > 2 Then
                        If ((Left(RemarkStr, 1) <> "0")) And ((Left(RemarkStr, 1) <> "1")) And ((Left(RemarkStr, 1) <> "2")) And ((Left(RemarkStr, 1) <> "3")) And ((Left(RemarkStr, 1) <> "4")) And ((Left(RemarkStr, 1) <> "5")) _
                        And ((Left(RemarkStr, 1) <> "6")) And ((Left(RemarkStr, 1) <> "7")) And ((Left(RemarkStr, 1) <> "8")) And ((Left(RemarkStr, 1) <> "9")) Then
                            RemarkStr = Right(RemarkStr, RemarkStr.Length - 1)
                            If ((Left(RemarkStr, 1) <> "0")) And ((Left(RemarkStr, 1) <> "1")) And ((Left(RemarkStr, 1) <> "2")) And ((Left(RemarkStr, 1) <> "3")) And ((Left(RemarkStr, 1) <> "4")) And ((Left(RemarkStr, 1) <> "5")) _
                            And ((Left(RemarkStr, 1) <> "6")) And ((Left(RemarkStr, 1) <> "7")) And ((Left(RemarkStr, 1) <> "8")) And ((Left(RemarkStr, 1) <> "9")) Then
                                RemarkStr = Right(RemarkStr, RemarkStr.Length - 1)
                            End If
                        End If

                    End If
                    ' Val reads the leading number of the amount text, giving 0 when the amount is
                    ' empty or non-numeric.
                    TStr = str & "," & RemarkStr & "*" & Val(Trim(JRow(1) & ""))
                    str = TStr

                Next
                If str.Length > 0 Then
                    str = Right(str, str.Length - 1)
                End If

            End If

        Catch Ex As Exception
            str = ""

        End Try
        Return str

    End Function


    ''' <summary>
    ''' Paired with SetReportFormat below, whose empty body returns the default False.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

    End Function
End Class
