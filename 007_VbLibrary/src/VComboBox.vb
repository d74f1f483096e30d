' Combo box that works both as a row-bound form field through IRowControl and as an in-cell editor
' for a C1 grid through IC1EmbeddedEditor. As a field it reads and writes column m_RowIndex of a
' DataRow and refuses empty text unless XCanEmpty is set. As a grid editor it treats an Integer
' cell value as a 1-based item number (map mode) and any other value as text. The same mode
' decides what is handed back.
Imports System
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports C1.Win
Imports System.Drawing.Design

Public Class VComboBox
    Implements IRowControl
    Implements C1.Win.IC1EmbeddedEditor

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' When False, empty text fails ValidateGetData and makes C1EditorGetValue return the value the
    ''' editor started with.
    ''' </summary>
    Private m_CanEmpty As Boolean = False
    <DefaultValue(False)> _
    Public Property XCanEmpty() As Boolean
        Get
            XCanEmpty = m_CanEmpty
        End Get
        Set(ByVal Value As Boolean)
            m_CanEmpty = Value
        End Set
    End Property

    Private m_Key As String
    Private m_RowIndex As Integer
    Private m_Refresh As Boolean = True
    Public Property XRefresh() As Boolean Implements IRowControl.XRefresh
        Get
            XRefresh = m_Refresh
        End Get
        Set(ByVal Value As Boolean)
            m_Refresh = Value
        End Set
    End Property
    Public Property XKey() As String
        Get
            XKey = m_Key
        End Get
        Set(ByVal Value As String)
            m_Key = Value
        End Set
    End Property
    Public Property XRowIndex() As Integer
        Get
            XRowIndex = Me.m_RowIndex
        End Get
        Set(ByVal Value As Integer)
            m_RowIndex = Value
        End Set
    End Property

    Public Sub VClear() Implements IRowControl.VClear
        Text = ""
    End Sub

    Public Function ValidateGetData(ByVal row As System.Data.DataRow, ByRef sTip As String) As Boolean Implements IRowControl.ValidateGetData
        ' The text is trimmed before the test, so whitespace-only text counts as empty. sTip then
        ' names m_Key in quotes.
        If (Not m_CanEmpty) And (Text.Trim.Length = 0) Then
            sTip = """" & Me.m_Key & """的值不能为空!"
            Return False
        Else
            ' The trimmed text goes into column m_RowIndex of the row.
            row(m_RowIndex) = Text.Trim
            Return True
        End If
    End Function

    Public Function ValidateSetData(ByVal row As System.Data.DataRow) As Boolean Implements IRowControl.ValidateSetData
        Me.Text = row(m_RowIndex).ToString
    End Function
#Region "IC1EmbeddedEditor成员"

    Private m_OldValue As Object
    ''' <summary>
    ''' True when the incoming value was an Integer; set by both C1EditorInitialize and
    ''' C1EditorSetValue.
    ''' </summary>
    Private m_WorkInMap As Boolean

    Public Function C1EditorFormat(ByVal value As Object, ByVal mask As String) As String Implements C1.Win.IC1EmbeddedEditor.C1EditorFormat
        Return ""
    End Function

    Public Function C1EditorGetStyle() As System.Drawing.Design.UITypeEditorEditStyle Implements C1.Win.IC1EmbeddedEditor.C1EditorGetStyle
        Return UITypeEditorEditStyle.DropDown
    End Function
    ''' <summary>
    ''' 获取或设置编辑器的值
    ''' </summary>
    Public Function C1EditorGetValue() As Object Implements C1.Win.IC1EmbeddedEditor.C1EditorGetValue
        ' With XCanEmpty off, empty text returns the original value unchanged, so the cell is not
        ' blanked.
        If Me.m_CanEmpty = False AndAlso Me.Text.Length = 0 Then
            Return m_OldValue
        End If
        If Me.m_WorkInMap Then
            ' Map mode turns the index back into a 1-based number. A cell value of 3 gives
            ' SelectedIndex 2 and returns 3; with no item selected, -1 returns 0.
            Return SelectedIndex + 1
        Else
            Return Text
        End If
    End Function
    Public Sub C1EditorInitialize(ByVal value As Object, ByVal editorAttributes As System.Collections.IDictionary) Implements C1.Win.IC1EmbeddedEditor.C1EditorInitialize
        m_OldValue = value
        If TypeOf value Is Integer Then
            ' An Integer value of 3 selects the third item, at index 2.
            SelectedIndex = CInt(value) - 1
            m_WorkInMap = True
        Else
            Text = If(value Is Nothing, "", value.ToString)
            m_WorkInMap = False
        End If
        BackColor = editorAttributes("BackColor")
        ForeColor = editorAttributes("ForeColor")
    End Sub
    ''' <summary>
    ''' C1Flexgrid主控件用于判断按键是否使编辑器失去焦点
    ''' </summary>
    Public Function C1EditorKeyDownFinishEdit(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorKeyDownFinishEdit
        Select Case e.KeyCode
            ' Only Enter and Escape end editing; other keys, including the arrows, stay with the
            ' combo.
            Case Keys.Enter
                Return True
            Case Keys.Escape
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' 设置前台编辑器的值
    ''' </summary>
    ''' <remarks>此事件发生在刚进入到编辑模式下</remarks>
    Public Sub C1EditorSetValue(ByVal value As Object) Implements C1.Win.IC1EmbeddedEditor.C1EditorSetValue
        m_OldValue = value
        If TypeOf value Is Integer Then
            SelectedIndex = CInt(value) - 1
            m_WorkInMap = True
        Else
            Text = If(value Is Nothing, "", value.ToString)
            m_WorkInMap = False
        End If
    End Sub

    Public Sub C1EditorUpdateBounds(ByVal rc As System.Drawing.Rectangle) Implements C1.Win.IC1EmbeddedEditor.C1EditorUpdateBounds
        ' Fits the combo to the cell rectangle the grid supplies.
        MyBase.SetBounds(rc.X, rc.Y, rc.Width, rc.Height)
    End Sub

    Public Function C1EditorValueIsValid() As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorValueIsValid
        Return True
    End Function

#End Region
End Class
