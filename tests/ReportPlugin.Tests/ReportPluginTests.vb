Imports System.Reflection
Imports AxCELL50Lib
Imports Business.DataAccess.PrjReport.ReportClass

''' <summary>
''' The report plug-in as the report page finds it in Reports/, and the rules of ReportCommon that read and copy a
''' template's blocks on a sheet.
''' </summary>
Public Class ReportPluginTests
    Shared ReadOnly Reports As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports")

    Shared Sub New()
        ' ReportPlugin.dll lies in Reports/ only; the program reaches it there by reflection.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(s, e) If(New AssemblyName(e.Name).Name = "ReportPlugin", Assembly.LoadFrom(Path.Combine(Reports, "ReportPlugin.dll")), Nothing)
    End Sub

    ''' <summary>A sheet in the Cell stand-in's text format, opened as a template is.</summary>
    Private Shared Function Sheet(ByVal ParamArray lines() As String) As AxCell
        Dim cell As New AxCell()
        Dim text As String = "CELL" & vbTab & "1" & vbLf & "sheet" & vbTab & "s" & vbLf & String.Join(vbLf, lines).Replace("|", vbTab)
        Assert.Equal(1, cell.ReadFromBuffer(Encoding.UTF8.GetBytes(text)))
        Return cell
    End Function

    <Fact>
    Public Sub TheReportListFindsEveryReportOfThePluginSortedByName()
        Dim list As ReportCollection = ReportUtility.GetReportList(Reports, Nothing)
        Dim plugin As Assembly = Assembly.LoadFrom(Path.Combine(Reports, "ReportPlugin.dll"))
        Dim classes As Integer = 0
        For Each t As Type In plugin.GetTypes()
            If t.BaseType Is GetType(ReportBase) Then classes += 1
        Next
        Assert.Equal(34, classes)
        Assert.Equal(classes, list.Count)
        Assert.Equal("1.1、工程概算总表", list(0).ToString())
        Assert.Equal("1、概算表", list(0).ReportSortName)
        Assert.Equal("2.8、工时数量汇总表", list(16).ToString())
        Assert.Equal("2、概算附表", list(16).ReportSortName)
        Assert.Equal("3、概算附件附表", list(33).ReportSortName)
        For i As Integer = 1 To list.Count - 1
            Assert.True(list(i - 1).CompareTo(list(i)) < 0, list(i - 1).ToString() & " before " & list(i).ToString())
        Next
        ' Each report's template lies beside the plug-in, under the name the report gives.
        Assert.Equal(Reports & "\概算表_工程概算总表.cll", list(0).TempletFileFullName)
        For Each r As ReportBase In list
            Assert.True(File.Exists(r.TempletFileFullName.Replace("\", "/")), r.TempletFileFullName)
        Next
        ' A folder that is not there gives an empty list.
        Assert.Empty(ReportUtility.GetReportList(Path.Combine(Reports, "none"), Nothing))
    End Sub

    <Fact>
    Public Sub TheFieldRowAndThePageBlockAreReadFromTheTemplate()
        Dim cell As New AxCell()
        Assert.True(cell.OpenFile(Path.Combine(Reports, "概算表_建筑工程概算表.cll"), "") >= 0)
        Dim pageRows, bodyRows, cols, fieldRow As Integer
        Dim fields() As String = Nothing, digits() As Integer = Nothing
        ReportCommon.ReportGetTableProperty(cell, 0, pageRows, bodyRows, cols, fieldRow, fields, digits)
        Assert.Equal(24, pageRows)     ' rows 1–24 make one page
        Assert.Equal(4, fieldRow)      ' the first row whose column 1 reads [..]
        Assert.Equal(20, bodyRows)     ' it and the numbered rows under it
        Assert.Equal(6, cols)
        Assert.Equal("[code]", fields(1))
        Assert.Equal("[total]", fields(6))
        Assert.Equal(-1, digits(1))    ' text
        Assert.Equal(2, digits(4))     ' a number with two digits
        ' The body (field row and numbered rows) is cleared for the data.
        Assert.Equal("", cell.GetCellString(1, 4, 0))
        Assert.Equal("", cell.GetCellString(6, 4, 0))
        Assert.Equal("", cell.GetCellString(1, 23, 0))

        ' Without a field row nothing is taken as the body: all rows count as text rows.
        cell = Sheet("dim|3|6", "c|1|1|t=表头", "c|1|2|t=甲", "c|2|2|t=乙")
        ReportCommon.ReportGetTableProperty(cell, 0, pageRows, bodyRows, cols, fieldRow, fields, digits, False)
        Assert.Equal(0, fieldRow)
        Assert.Equal(6, bodyRows)
        Assert.Equal("甲", cell.GetCellString(1, 2, 0))
        ' Only the first bracketed row is the field row; the body ends at the first row not numbered.
        cell = Sheet("dim|3|8", "c|1|2|t=[name]", "c|2|2|t=[amount]|n=1|d=3", "c|1|3|t=2", "c|1|4|t=合计", "c|1|5|t=[x]")
        ReportCommon.ReportGetTableProperty(cell, 0, pageRows, bodyRows, cols, fieldRow, fields, digits, False)
        Assert.Equal(2, fieldRow)
        Assert.Equal(2, bodyRows)
        Assert.Equal(3, digits(2))
    End Sub

    <Fact>
    Public Sub InsertCopyAddsAPageBlockWhenTheBodyIsFull()
        ' A page of 5 rows: title, field row, two body rows, footer.
        Dim cell As AxCell = Sheet("dim|3|6", "c|1|1|t=标题", "c|1|2|t=[name]", "c|2|2|t=值", "c|1|3|t=2", "c|1|5|t=页脚")
        Dim page As Integer = 0, row As Integer = 3
        ' Row 3 is still in the body of page 0: nothing changes.
        ReportCommon.InsertCopy(cell, 0, page, row, 5, 2, 2, 2, False)
        Assert.Equal(0, page)
        Assert.Equal(6, cell.GetRows(0))
        ' Row 4 is past it: page 0's block is copied below, on a page of its own, with its body cleared.
        row = 4
        ReportCommon.InsertCopy(cell, 0, page, row, 5, 2, 2, 2, False)
        Assert.Equal(1, page)
        Assert.Equal(7, row)
        Assert.Equal(11, cell.GetRows(0))
        Assert.Equal("标题", cell.GetCellString(1, 6, 0))
        Assert.Equal("页脚", cell.GetCellString(1, 10, 0))
        Assert.Equal("", cell.GetCellString(1, 7, 0))
        Assert.Equal("", cell.GetCellString(2, 7, 0))
        Dim buffer As Object = Nothing
        cell.SaveToBuffer(buffer)
        Assert.Matches("\nrow\t6\t\d+\t0\t1\n", Encoding.UTF8.GetString(DirectCast(buffer, Byte())))
        ' A new price (-1) always starts a page, copied from the first block.
        cell.SetCellString(1, 6, 0, "第二页")
        ReportCommon.InsertCopy(cell, 0, page, -1, 5, 2, 2, 2, True)
        Assert.Equal(2, page)
        Assert.Equal(16, cell.GetRows(0))
        Assert.Equal("标题", cell.GetCellString(1, 11, 0))
    End Sub
End Class
