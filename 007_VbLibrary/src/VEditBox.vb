Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' Text box that edits one column of a DataRow through IRowControl and also works as an in-cell
''' editor for C1 controls. XDataType drives key filtering, formatting on Leave, and conversion to
''' and from the row.
''' </summary>
Public Class VEditBox
    Implements IRowControl, C1.Win.IC1EmbeddedEditor

    Public Enum DataTypeEnum
        numeric
        text
        int
    End Enum

    ''' <summary>
    ''' The default is text, which ShouldSerializeXDataType relies on.
    ''' </summary>
    Private m_DataType As DataTypeEnum = DataTypeEnum.text

    Private m_CanEmpty As Boolean = False

    Private m_Key As String = ""

    ''' <summary>
    ''' Number of decimal places shown when numeric values use the "N" format.
    ''' </summary>
    Private m_DecimalDigits As Integer = 4

    '用于表格数据缓冲
    Private m_Value As Object

    ''' <summary>
    ''' Column index in the DataRow that ValidateGetData writes and ValidateSetData reads.
    ''' </summary>
    Private m_RowIndex As Integer

    ''' <summary>
    ''' A space means no prefix. Any other character is kept as the first character of the text, for
    ''' the text type only.
    ''' </summary>
    Private m_Prefix As Char = " "c
    ''' <summary>
    ''' Text captured in C1EditorInitialize and put back when Escape ends editing.
    ''' </summary>
    Private m_OldValue As String
    Private m_Refresh As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <DefaultValue(4)> _
    Public Property XDecimalDigits() As Integer
        Get
            Return m_DecimalDigits
        End Get
        Set(ByVal value As Integer)
            m_DecimalDigits = value
        End Set
    End Property

    Public Property XRefresh() As Boolean Implements IRowControl.XRefresh
        Get
            Return m_Refresh
        End Get
        Set(ByVal Value As Boolean)
            m_Refresh = Value
        End Set
    End Property

    Public Property XDataType() As DataTypeEnum
        Get
            Return m_DataType
        End Get
        Set(ByVal value As DataTypeEnum)
            m_DataType = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the designer's ShouldSerialize convention, so the property is written to designer
    ''' code only when it differs from text.
    ''' </summary>
    Public Function ShouldSerializeXDataType() As Boolean
        If m_DataType = DataTypeEnum.text Then
            Return False
        Else
            Return True
        End If
    End Function

    <DefaultValue(False)> _
    Public Property XCanEmpty() As Boolean
        Get
            Return m_CanEmpty
        End Get
        Set(ByVal value As Boolean)
            m_CanEmpty = value
        End Set
    End Property

    Public Property XKey() As String
        Get
            Return m_Key
        End Get
        Set(ByVal value As String)
            m_Key = value
        End Set
    End Property

    Public Property XRowIndex() As Integer
        Get
            Return m_RowIndex
        End Get
        Set(ByVal value As Integer)
            m_RowIndex = value
        End Set
    End Property

    <DefaultValue(" "c)> _
    Public Property XPrifix() As Char
        Get
            Return m_Prefix
        End Get
        Set(ByVal value As Char)
            ' The prefix is ignored unless the type is already text, so XDataType must be set
            ' before XPrifix.
            If m_DataType <> DataTypeEnum.text Then
                Return
            End If
            ' A null character clears both the prefix and the text.
            If value = ChrW(0) Then
                m_Prefix = " "c
                Me.Text = ""
                Return
            End If
            m_Prefix = value
            ' A real prefix replaces the whole current text with just the prefix.
            If m_Prefix <> " "c Then
                Me.Text = m_Prefix.ToString()
            End If
        End Set
    End Property

    Private Sub ValidateEditBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Leave
        If m_DataType = DataTypeEnum.numeric Then
            Try
                ' A blank box stays blank rather than being turned into 0.
                If Me.Text.Trim().Length = 0 Then
                    Return
                End If
                Dim oNumberInfo As New System.Globalization.NumberFormatInfo()
                oNumberInfo.NumberDecimalDigits = m_DecimalDigits
                ' Reformats with grouping and the set number of decimals, so with 4 digits 1234.5
                ' becomes 1,234.5000. Text that does not parse is cleared.
                Me.Text = Decimal.Parse(Text).ToString("N", oNumberInfo)
            Catch ex As Exception
                Me.Text = ""
            End Try
        ElseIf m_DataType = DataTypeEnum.text Then
            Me.Text = Me.Text.Trim()
            If Me.m_Prefix <> " "c Then
                If Not Me.Text.StartsWith(m_Prefix.ToString()) Then
                    Me.Text = Me.m_Prefix.ToString() & Me.Text
                End If
            End If
        ElseIf m_DataType = DataTypeEnum.int Then
            Try
                ' Integer text is normalized, so 007 becomes 7. Blank or invalid text fails to
                ' parse and becomes empty.
                Me.Text = Integer.Parse(Text).ToString()
            Catch ex As Exception
                Me.Text = ""
            End Try
        End If
    End Sub

    Private Sub VEditBoxTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.TextChanged
        If m_DataType = DataTypeEnum.text Then
            If Me.m_Prefix <> " "c Then
                ' Puts the prefix back when an edit removed it. The assignment raises TextChanged
                ' again, which then finds the prefix and stops.
                If Not Me.Text.StartsWith(m_Prefix.ToString()) Then
                    Me.Text = Me.m_Prefix.ToString() & Me.Text
                End If
            End If
        End If
    End Sub

    Private Sub VEditBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If m_DataType <> DataTypeEnum.text Then
            Return
        End If
        ' Moves the caret past the prefix so typing cannot land in front of it.
        If SelectionStart = 0 AndAlso m_Prefix <> " "c Then
            SelectionStart = 1
        End If
    End Sub

    Private Sub VEditBoxGG_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        If m_DataType = DataTypeEnum.int Then
            ' For int, only digits and control keys such as Backspace get through. Numeric also
            ' allows '.', so a minus sign cannot be typed, and text with two dots passes here but
            ' is cleared on Leave.
            If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        ElseIf m_DataType = DataTypeEnum.numeric Then
            If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> Convert.ToChar(".") AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        End If
    End Sub

#Region "供外部调用的函数"
    Public Sub VClear() Implements IRowControl.VClear
        ' A text box with a prefix resets to the prefix instead of to empty.
        If m_DataType = DataTypeEnum.text And m_Prefix <> " "c Then
            Me.Text = m_Prefix.ToString()
            Return
        End If
        Me.Text = ""
    End Sub

    Public Function ValidateGetData(ByVal row As DataRow, ByRef sTip As String) As Boolean Implements IRowControl.ValidateGetData
        Me.Text = Me.Text.Trim()
        ' Emptiness is checked after trimming but before the prefix is added, so text made of the
        ' prefix alone passes. The message names the field by m_Key.
        If Not m_CanEmpty And Me.Text.Length = 0 Then
            sTip = """" & m_Key & """的值不能为空!"
            Return False
        End If

        Select Case m_DataType
            Case DataTypeEnum.text
                If m_Prefix <> " "c Then
                    If Not Me.Text.StartsWith(m_Prefix.ToString()) Then
                        Me.Text = m_Prefix.ToString() & Me.Text
                    End If
                End If
                row(m_RowIndex) = Me.Text
                Return True

            Case DataTypeEnum.int
                ' Reached only when XCanEmpty is True; a blank value becomes 0 in the row.
                If Me.Text.Length = 0 Then
                    row(m_RowIndex) = 0
                    Return True
                End If
                Try
                    row(m_RowIndex) = Integer.Parse(Me.Text)
                    Return True
                Catch ex As Exception
                    sTip = """" & m_Key & """的值必须为有效的整数!"
                    Return False
                End Try

            Case DataTypeEnum.numeric
                Try
                    If Me.Text.Trim().Length = 0 Then
                        row(m_RowIndex) = 0
                        Return True
                    End If
                    ' Decimal.Parse uses the current culture, so grouped text from the Leave
                    ' formatting parses back only when that culture uses the same separators.
                    row(m_RowIndex) = Decimal.Parse(Me.Text)
                    Return True
                Catch ex As Exception
                    sTip = """" & m_Key & """的值必须为有效的小数!"
                    Return False
                End Try

            Case Else
                Return False
        End Select
    End Function

    Public Function ValidateSetData(ByVal row As DataRow) As Boolean Implements IRowControl.ValidateSetData
        Select Case m_DataType
            Case DataTypeEnum.text
                ' DBNull becomes empty text for text and int columns through ToString.
                Me.Text = row(m_RowIndex).ToString()

            Case DataTypeEnum.numeric
                Dim oNumberInfo As New System.Globalization.NumberFormatInfo()
                oNumberInfo.NumberDecimalDigits = m_DecimalDigits
                ' Null numeric cells show as empty; other values use the same "N" format as Leave.
                If row.IsNull(m_RowIndex) Then
                    Me.Text = ""
                Else
                    Me.Text = CDec(row(m_RowIndex)).ToString("N", oNumberInfo)
                End If

            Case DataTypeEnum.int
                Me.Text = row(m_RowIndex).ToString()

            Case Else
        End Select
        Return False
    End Function
#End Region

#Region "IC1EmbeddedEditor 成员"

    Public Function C1EditorFormat(ByVal value As Object, ByVal mask As String) As String Implements C1.Win.IC1EmbeddedEditor.C1EditorFormat
        Return ""
    End Function

    Public Function C1EditorGetStyle() As UITypeEditorEditStyle Implements C1.Win.IC1EmbeddedEditor.C1EditorGetStyle
        ' None means the grid shows no drop-down or dialog button for this editor.
        Return UITypeEditorEditStyle.None
    End Function

    Public Function C1EditorGetValue() As Object Implements C1.Win.IC1EmbeddedEditor.C1EditorGetValue
        Dim value As Object = Nothing

        Select Case m_DataType
            Case DataTypeEnum.text
                ' Text values are returned trimmed, with the prefix kept.
                value = Me.Text.Trim()

            Case DataTypeEnum.int
                ' NumberStyles.Number accepts group separators, so in a culture that groups with
                ' commas 1,234 returns 1234. Blank text returns Nothing, and invalid text throws.
                If Text.Trim().Length > 0 Then value = Integer.Parse(Text, System.Globalization.NumberStyles.Number)

            Case DataTypeEnum.numeric
                If Text.Trim().Length > 0 Then value = Decimal.Parse(Text)
        End Select
        Return value
    End Function

    Public Sub C1EditorInitialize(ByVal value As Object, ByVal editorAttributes As System.Collections.IDictionary) Implements C1.Win.IC1EmbeddedEditor.C1EditorInitialize
        ' Nothing becomes an empty string, and the same text is saved for Escape.
        Me.Text = Convert.ToString(value)
        m_OldValue = Convert.ToString(value)
        Me.BackColor = CType(editorAttributes("BackColor"), System.Drawing.Color)
        Me.ForeColor = CType(editorAttributes("ForeColor"), System.Drawing.Color)
    End Sub

    ''' <summary>
    ''' Enter and Escape end editing, and Escape first restores the text saved at initialization.
    ''' Other keys leave the decision to the grid.
    ''' </summary>
    Public Function C1EditorKeyDownFinishEdit(ByVal e As KeyEventArgs) As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorKeyDownFinishEdit
        Select Case e.KeyCode
            Case Keys.Enter
                Return True
            Case Keys.Escape
                Me.Text = m_OldValue
                Return True
        End Select
        Return False
    End Function

    Public Sub C1EditorSetValue(ByVal value As Object) Implements C1.Win.IC1EmbeddedEditor.C1EditorSetValue
        ' Acts only for the text type with a prefix; in every other case the current text stays
        ' unchanged.
        If m_DataType = DataTypeEnum.text And m_Prefix <> " "c Then
            If value.ToString().StartsWith(m_Prefix.ToString()) Then
                Me.Text = value.ToString()
            Else
                Me.Text = m_Prefix.ToString() & value.ToString()
            End If
        End If
    End Sub

    Public Sub C1EditorUpdateBounds(ByVal rc As System.Drawing.Rectangle) Implements C1.Win.IC1EmbeddedEditor.C1EditorUpdateBounds
        Me.SetBounds(rc.X, rc.Y, rc.Width, rc.Height)
    End Sub

    Public Function C1EditorValueIsValid() As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorValueIsValid
        ' The value is valid when there is no prefix or the text begins with it; the data type is
        ' not checked here.
        Return m_Prefix = " "c OrElse Me.Text.StartsWith(m_Prefix.ToString())
    End Function

#End Region
End Class
