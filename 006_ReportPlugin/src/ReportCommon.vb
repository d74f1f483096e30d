' Fills report templates in a grid control with data. A template row whose first cell is
' bracketed, like "[Qty]", marks the data band, and each cell in that row names a DataRow column.
' ReportGetTableProperty scans a sheet for that band, its field names and per-column decimal
' places, and FillData and FillCellData then write values into it. The ReportFillHeadBotton
' variants replace "{column}" tokens in header and footer rows from a single DataRow. InsertCopy
' appends a copied page block when the current row runs past a page, and FillData always locates
' the band before inserting rows.
Imports Business
Imports AxCELL50Lib
Imports VbLibrary.DataLayer

''' <summary>
''' All members are Shared and no fields exist, so every call passes the grid control and sheet
''' index in and nothing carries over between calls.
''' </summary>
Public Class ReportCommon

  '功能：得到表格的一下属性：从第几行到第几行为表头，第一列到第几列为表头；从第几行到第几行为表独，第一列到第几列为表头，
  Public Shared Function ReportGetTableProperty(ByVal cell As AxCell, _
                                          ByVal curSheet As Integer, _
                                          ByRef RowPageCount As Integer, _
                                          ByRef RowTextCount As Integer, _
                                          ByRef ColCount As Integer, _
                                          ByRef RowBegin As Integer, _
                                          ByRef strFiled() As String, _
                                          ByRef intNumDigital() As Integer, _
                                          Optional ByVal Clear As Boolean = True)
    Dim sValue As String
    Dim i, j As Integer
    Try
      With cell
        ' Loops treat rows and columns as 1-based and stop one short of the reported count, so a
        ' sheet reporting 20 rows is scanned over rows 1 to 19.
        RowPageCount = .GetRows(curSheet) - 1
        ColCount = .GetCols(curSheet) - 1

        ' Arrays get ColCount + 1 slots so column j can index them directly, and slot 0 stays
        ' unused.
        ReDim strFiled(ColCount)
        ReDim intNumDigital(ColCount)
        ' RowBegin stays 0 when no marker row is found, and callers receive that 0.
        RowBegin = 0
        '找到行的范围
        For i = 1 To RowPageCount
          sValue = (.GetCellString(1, i, curSheet) & "").Trim()
          ' A marker is first-column text longer than two characters wrapped in brackets, such as
          ' "[Qty]". Only the first such row counts, because RowBegin must still be 0.
          If sValue.Length > 2 AndAlso RowBegin = 0 AndAlso _
             sValue.Chars(0) = "[" AndAlso sValue.Chars(sValue.Length - 1) = "]" Then
            RowBegin = i
            For j = 1 To ColCount
              strFiled(j) = ( _
                  .GetCellString(j, i, curSheet) & "").Trim()

              ' -1 means the default number format is kept; it is replaced by the cell's digit
              ' count only when the cell's number type is 1.
              intNumDigital(j) = -1 '设置小数点专置为使用缺省的设置值

              '设置小数点专置
              If .GetCellNumType(j, i, curSheet) = 1 Then
                intNumDigital(j) = .GetCellDigital(j, i, curSheet)
              End If
            Next
          End If
          '判断表明的行数
          If RowBegin > 0 AndAlso i > RowBegin AndAlso Not IsNumeric(sValue) Then
            RowTextCount = i - RowBegin
            Exit For
          Else
            ' When the last row is reached with no end found, the band runs to it: RowBegin 5 and
            ' RowPageCount 10 give RowTextCount 6.
            If i = RowPageCount Then
              RowTextCount = i - RowBegin + 1
              Exit For
            End If
          End If
        Next
        '清除数据
        If Clear Then
          ' Clearing wipes the whole band, marker row included, so field-name text is not left in
          ' the output; pass Clear = False to keep it.
          .ClearArea(1, RowBegin, ColCount, RowBegin + RowTextCount - 1, curSheet, 1)
        End If
      End With
    Catch ex As Exception
      ' Errors only go to debug output, and the ByRef outputs keep whatever was set before the
      ' failure.
      Diagnostics.Debug.Write(ex.Message)
    End Try
  End Function

  '功能：表头头尾共度部分设置
  Public Shared Function ReportFillHeadBotton(ByVal item As PrjModule, _
                                          ByVal cell As AxCell, _
                                          ByVal curSheet As Integer, _
                                          ByVal dtRow As DataRow, _
                                          ByVal RowHeadBegin As Integer, _
                                          ByVal RowHeadEnd As Integer, _
                                          ByVal RowBottonBegin As Integer, _
                                          ByVal RowBottonEnd As Integer)
    Dim i, j As Integer
    Dim s, sOld, sVarName As String
    Try
      With cell
        ' Header rows are walked and then the loop jumps to the footer. Reaching RowHeadEnd + 1
        ' sets i to RowBottonBegin, so head 1-3 and bottom 40-42 visit rows 1, 2, 3, 40, 41 and
        ' 42.
        For i = RowHeadBegin To RowBottonEnd
          If i = RowHeadEnd + 1 Then i = RowBottonBegin
          For j = 1 To .GetCols(curSheet) - 1
            s = (.GetCellString(j, i, curSheet) & "")
            sOld = s

            ' Only the first {...} token in a cell is handled. In "Name: {PrjName} ({Code})" only
            ' PrjName is looked up, though Replace swaps every copy of that same token.
            If (InStr(s, "{") > 0 And InStr(s, "}") > 0 And InStr(s, "{") < InStr(s, "}")) Then
              ' InStr is 1-based and Substring is 0-based, hence the -1. The token "{}" has length
              ' 2 and is ignored below.
              sVarName = s.Substring(InStr(s, "{") - 1, InStr(s, "}") - InStr(s, "{") + 1)
              If sVarName.Length > 2 Then
                ' A column name not in dtRow makes the indexer throw, which jumps to the Catch and
                ' stops filling all remaining cells.
                s = Replace(s, sVarName, dtRow(sVarName.Substring(1, sVarName.Length - 2)))
              End If
            End If
            ' Only changed cells are written back, so cells without tokens are not touched.
            If sOld <> s Then
              .SetCellString(j, i, curSheet, s)
            End If
          Next
        Next
      End With
    Catch ex As Exception
      Diagnostics.Debug.Write(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Unlike ReportFillHeadBotton, this walks every row from RowHeadBegin to RowBottonEnd with no
  ''' jump, and only columns 1 to ret.
  ''' </summary>
  Public Shared Function ReportFillHeadBotton_1(ByVal item As PrjModule, _
                                           ByVal cell As AxCell, _
                                           ByVal curSheet As Integer, _
                                           ByVal dtRow As DataRow, _
                                           ByVal RowHeadBegin As Integer, _
                                           ByVal RowHeadEnd As Integer, _
                                           ByVal RowBottonBegin As Integer, _
                                           ByVal RowBottonEnd As Integer, _
                                           ByVal ret As Integer)
    Dim i, j As Integer
    Dim s, sOld, sVarName As String
    Try
      With cell
        For i = RowHeadBegin To RowBottonEnd
          For j = 1 To ret
            s = (.GetCellString(j, i, curSheet) & "")
            sOld = s

            If (InStr(s, "{") > 0 And InStr(s, "}") > 0 And InStr(s, "{") < InStr(s, "}")) Then
              sVarName = s.Substring(InStr(s, "{") - 1, InStr(s, "}") - InStr(s, "{") + 1)
              If sVarName.Length > 2 Then
                s = Replace(s, sVarName, dtRow(sVarName.Substring(1, sVarName.Length - 2)))
              End If
            End If
            If sOld <> s Then
              ' Only a cell whose original text was exactly {pricecode}, ignoring case and
              ' surrounding spaces, loses its prefix: "SSL123" becomes "123", and "C45" or "I45"
              ' become "45". StartsWith here is case-sensitive.
              If sOld.ToLower().Trim.Equals("{pricecode}") Then
                If s.StartsWith("SSL") Then
                  s = s.Substring(3, s.Length - 3)
                ElseIf s.StartsWith("C") Or s.StartsWith("I") Then
                  s = s.Substring(1, s.Length - 1)
                End If
              End If
              .SetCellString(j, i, curSheet, s)
            End If
          Next
        Next
      End With
    Catch ex As Exception
      Diagnostics.Debug.Write(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same header-then-footer walk and single-token replacement as ReportFillHeadBotton.
  ''' </summary>
  Public Shared Function ReportFillHeadBotton_other(ByVal item As PrjModule, _
                                           ByVal cell As AxCell, _
                                           ByVal curSheet As Integer, _
                                           ByVal dtRow As DataRow, _
                                           ByVal RowHeadBegin As Integer, _
                                           ByVal RowHeadEnd As Integer, _
                                           ByVal RowBottonBegin As Integer, _
                                           ByVal RowBottonEnd As Integer)
    Dim i, j As Integer
    Dim s, sOld, sVarName As String
    Try
      With cell
        For i = RowHeadBegin To RowBottonEnd
          If i = RowHeadEnd + 1 Then i = RowBottonBegin
          For j = 1 To .GetCols(curSheet) - 1
            s = (.GetCellString(j, i, curSheet) & "")
            sOld = s

            If (InStr(s, "{") > 0 And InStr(s, "}") > 0 And InStr(s, "{") < InStr(s, "}")) Then
              sVarName = s.Substring(InStr(s, "{") - 1, InStr(s, "}") - InStr(s, "{") + 1)
              If sVarName.Length > 2 Then
                s = Replace(s, sVarName, dtRow(sVarName.Substring(1, sVarName.Length - 2)))
              End If
            End If
            If sOld <> s Then
              .SetCellString(j, i, curSheet, s)
            End If
          Next
        Next
      End With
    Catch ex As Exception
      Diagnostics.Debug.Write(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Writes one DataRow into grid row curRow. Column i uses strFiled(i) with its brackets stripped
  ''' ("[Qty]" becomes "Qty") and the digit count intNumDigital(i), both as produced by
  ''' ReportGetTableProperty.
  ''' </summary>
  Public Shared Function FillCellData(ByVal cell As AxCell, _
                                     ByVal curSheet As Integer, _
                                     ByVal DtRow As DataRow, _
                                     ByVal curRow As Integer, _
                                     ByVal ColCount As Integer, _
                                     ByVal strFiled() As String, _
                                     ByVal intNumDigital() As Integer)
    Dim s As String
    Dim i As Integer
    Try
      With cell
        For i = 1 To ColCount
          ' Entries of two characters or fewer, such as "" or "[]", leave that column untouched.
          If strFiled(i).Length > 2 Then
            s = strFiled(i).Substring(1, strFiled(i).Length - 2)

            '不为空的时候填数据到单元格
            If (DtRow(s) IsNot System.DBNull.Value) Then

              '和小数点位数有关系, 需要处理的数字超过0
              If IsNumeric(DtRow(s)) And intNumDigital(i) > 0 Then

                '如果数据等于0就不处理了
                If DtRow(s) <> 0 Then
                  Dim dblValue As Decimal = DtRow(s)
                  Dim strDigit As String = New String("0", intNumDigital(i))
                  '应该到表中设置, 但是, 匆匆修改, 只有这里处理才能符合要求
                  dblValue = Format(dblValue, "#." & strDigit)

                  .SetCellDouble(i, curRow, curSheet, Convert.ToDouble(dblValue))

                End If
              Else '只是普通的文本

                Dim strValue As String = DtRow(s)
                .SetCellString(i, curRow, curSheet, strValue)
              End If
            End If
          End If
        Next
      End With
    Catch ex As Exception
      Diagnostics.Debug.Write(ex.Message)
    End Try
  End Function
  '填充数据
  Public Shared Function FillData(ByVal item As PrjModule, ByVal strSql As String, _
                                  ByVal cell As AxCell, _
                                  ByVal beginSheetIndex As Integer, _
                                  ByVal endSheetIndex As Integer) As Boolean

    Dim PageBegin As Integer
    Dim PageEnd As Integer

    Dim dt As DataTable
    Try
      ' The connection is locked only around the query and is released in the Finally block even
      ' when the query fails.
      item.LockConnection()

      dt = SqlHelper.ExecuteDataset(item.Connection, _
                                 CommandType.Text, _
                                 strSql).Tables(0)

    Catch ex As Exception
    Finally
      item.UnLockConnection()
    End Try

    Dim curSheet As Short
    Dim FieldName As String
    Dim RowCount As Integer = 0
    Dim RowPageCount, RowTextCount, ColCount, RowBegin As Integer
    Dim strFiled() As String
    Dim intNumDigital() As Integer
    Dim RowEnd As Integer '需要表的头行记录
    Dim Row As Integer
    Dim IntDouble As Decimal
    Dim SDecimal As String
    Dim SValue As String
    Dim sOldValue As String
    Try
      With cell

        '查找前面多少行是表头，
        .PrintGetBottomTitle(PageBegin, PageEnd)
        curSheet = beginSheetIndex

        ' Called with the default Clear = True, so the template band is emptied before filling.
        ReportGetTableProperty(cell, curSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intNumDigital)

        RowEnd = RowBegin
        Row = 1
        '大于一行，要插入行
        If dt.Rows.Count > RowTextCount Then
          .InsertRow(RowBegin + 1, dt.Rows.Count - RowTextCount, curSheet)
        End If
        For Each DtRow As DataRow In dt.Rows '数据
          '填写单元格内容
          For Col As Integer = 1 To .GetCols(curSheet) - 1
            ' A first field of "[1]" makes column 1 a running serial number: 1, 2, 3 and so on,
            ' one per result row.
            If strFiled(1) & "" = "[1]" And Col = 1 Then
              .SetCellString(1, RowEnd, curSheet, RowEnd - RowBegin + 1)
            Else
              ' Every other column must hold a bracketed field name. A lookup failure reaches the
              ' Catch, and the method returns False.
              FieldName = strFiled(Col).Substring(1, strFiled(Col).Length - 2)
              If DtRow(FieldName) IsNot System.DBNull.Value Then
                ' Same rounding and zero-skip rules as FillCellData.
                If IsNumeric(DtRow(FieldName)) And intNumDigital(Col) > 0 Then
                  If DtRow(FieldName) <> 0 Then
                    IntDouble = DtRow(FieldName)
                    SDecimal = New String("0", intNumDigital(Col)) '填充数字
                    IntDouble = Format(IntDouble, "#." & SDecimal)
                    .SetCellDouble(Col, RowEnd, curSheet, Convert.ToDouble(IntDouble))
                  End If
                Else
                  SValue = DtRow(FieldName)
                  .SetCellString(Col, RowEnd, curSheet, SValue)
                End If
              End If

            End If
          Next
          ' RowEnd moves down one grid row for each result row.
          RowEnd = RowEnd + 1
          RowCount = RowCount + 1
        Next
        '处理头行

        For i As Integer = .GetRows(curSheet) - (PageEnd - PageBegin + 1) To .GetRows(curSheet) - 1
          For j As Integer = 1 To .GetCols(curSheet) - 1
            SValue = (.GetCellString(j, i, curSheet) & "")
            sOldValue = SValue
            If InStr(SValue, "&施工单位&") > 0 Then
              SValue = Replace(SValue, "&施工单位&", item.m_PrjProperty.ConstructUnit)
            ElseIf InStr(SValue, "&编制人&") > 0 Then
              SValue = Replace(SValue, "&编制人&", item.m_PrjProperty.EditerName)

            ElseIf InStr(SValue, "&审核人&") > 0 Then
              SValue = Replace(SValue, "&审核人&", item.m_PrjProperty.CheckerName)

            ElseIf InStr(SValue, "&日期&") > 0 Then
              SValue = Replace(SValue, "&日期&", item.m_PrjProperty.EditTime)
            End If
            If sOldValue <> SValue Then
              .SetCellString(j, i, curSheet, SValue)
            End If
          Next j
        Next i
        ' The bottom title is registered again at its new position, since inserted rows moved it.
        .PrintSetBottomTitle(.GetRows(curSheet) - (PageEnd - PageBegin + 1), .GetRows(curSheet) - 1)
      End With
    Catch ex As Exception
      ' A failed query leaves dt unset, so the first use of dt above throws, and the method
      ' returns False here.
      Return False
    End Try
    Return True

  End Function
  ''' <summary>
  ''' When curRow passes the last band row of the current page, or equals -1, a page-sized block is
  ''' copied and appended as a new page after a page break. curRow then moves to the new band start,
  ''' and that band is cleared. Example: RowPageCount 30, RowBegin 5, RowTextCount 20 and iPageCount
  ''' 0 give a limit of 24. curRow 25 triggers the copy and leaves iPageCount 1, curRow 35 and rows
  ''' 35 to 54 cleared.
  ''' </summary>
  Public Shared Function InsertCopy(ByVal cell As AxCell, ByVal curSheet As Integer, _
                              ByRef iPageCount As Integer, _
                              ByRef curRow As Integer, _
                              ByVal RowPageCount As Integer, _
                              ByVal RowTextCount As Integer, _
                              ByVal RowBegin As Integer, _
                              ByVal ColCount As Integer, _
                              ByVal newPrice As Boolean)
    Try
      With cell
        '如果超过了页纸的最大行，要分页处理
        If curRow > iPageCount * RowPageCount + RowBegin + RowTextCount - 1 _
            Or curRow = -1 Then

          ' newPrice copies page one, rows 1 to RowPageCount. Otherwise the page at iPageCount is
          ' copied: with iPageCount 1 and RowPageCount 30, rows 31 to 60.
          If newPrice Then
            .CopyRange(1, 1, ColCount, RowPageCount)
          Else
            .CopyRange(1, (iPageCount * RowPageCount) + 1, ColCount, (iPageCount + 1) * RowPageCount)
          End If

          .ReDraw()
          ' New rows go in at the last row index, and the page break and the paste both start at
          ' the first inserted row.
          .InsertRow(.GetRows(curSheet), RowPageCount, curSheet)
          .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)

          .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
          iPageCount = iPageCount + 1

          curRow = iPageCount * RowPageCount + RowBegin
          .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)

        End If
      End With
    Catch ex As Exception
      Diagnostics.Debug.Write(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Pastes at col and row with the same paste arguments InsertCopy uses.
  ''' </summary>
  Public Shared Function past(ByVal cell As AxCell, ByVal col As Integer, ByVal row As Integer)
    cell.Paste(col, row, 0, 1, 0)
  End Function

End Class
