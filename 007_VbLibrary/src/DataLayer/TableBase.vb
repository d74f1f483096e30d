' Base classes that forward each edit of a DataTable to subclass save methods as it happens. A
' subclass hands its table to SetTable, which hooks RowChanged and RowDeleted. Each add, change or
' delete then calls InsertRow, UpdateRow or DeleteRow at once, or only sets NeedSave when AutoSave
' is off. A failure puts an ErrorString code in the row's RowError, and a failed change also
' raises RowErrorHandler. The three derived bases add integer column fields read through XCol
' properties.
Option Strict On
Imports System.Data.SqlClient
Namespace DataLayer

    ''' <summary>
    ''' Reason codes written into DataRow.RowError when a save in RowChanged fails.
    ''' </summary>
    Public Class ErrorString
        Public Const [PrimaryKey] As String = "KeyRepeated"
        Public Const [Relation] As String = "RelationBreak"
        Public Const [LocalNet] As String = "LocalNetworkBreak"
        Public Const [RemoteNet] As String = "RemoteNetworkBreak"
        Public Const [Synchron] As String = "SynchronWrite"
        Public Const [SqlShutDown] As String = "SqlServerShutDown"
        Public Const [Used] As String = "USED"
        Public Const [UnKnow] As String = "Don'tKnow"
    End Class

    Public MustInherit Class TableBase
        ''' <summary>
        ''' While True, every row edit is sent at once; while False, edits only set m_needSave.
        ''' </summary>
        Protected m_autoSave As Boolean = True
        Protected m_needSave As Boolean = False
        Protected m_dataTable As DataTable

        Public MustOverride Sub ReLoad()
        Public MustOverride ReadOnly Property ModuleSet() As DataSet

        Public MustOverride Function GetNextEmptyRow() As DataRow
        Public MustOverride Function GetPrimaryKey(ByVal row As DataRow) As String

        Public Overridable Function GetMaxLevel() As Integer
            Return 0
        End Function

        ''' <summary>
        ''' A subclass must call this before any edit is forwarded; calling it twice on one table
        ''' attaches each handler twice.
        ''' </summary>
        Protected Sub SetTable(ByVal table As DataTable)
            m_dataTable = table
            AddHandler m_dataTable.RowChanged, AddressOf RowChanged
            AddHandler m_dataTable.RowDeleted, AddressOf RowChanged
        End Sub

        Protected MustOverride Function UpdateRow(ByVal row As DataRow) As Boolean
        Protected MustOverride Function InsertRow(ByVal row As DataRow) As Boolean
        Protected MustOverride Function DeleteRow(ByVal row As DataRow) As Boolean

        Public Function SaveAll() As Boolean

        End Function

#Region "属性"
        Public ReadOnly Property MouduleTable() As DataTable
            Get
                Return m_dataTable
            End Get
        End Property

        Public ReadOnly Property NeedSave() As Boolean
            Get
                Return m_needSave
            End Get
        End Property

        Public Property AutoSave() As Boolean
            Get
                Return m_autoSave
            End Get
            Set(ByVal Value As Boolean)
                ' Only the switch from off to on calls SaveAll, and it does so before the flag
                ' changes.
                If Value And Not m_autoSave Then SaveAll()
                m_autoSave = Value
            End Set
        End Property

#End Region

        Private Sub RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
            Dim bSaveValid As Boolean
            Dim strReason As String

            ' AcceptChanges below raises a Commit action, so without this filter a successful save
            ' would re-enter this handler; Nothing and Rollback carry no edit to send.
            If e.Action = DataRowAction.Commit Or e.Action = DataRowAction.Nothing Or e.Action = DataRowAction.Rollback Then Exit Sub

            ' With AutoSave off, the edit stays pending in the table and only NeedSave reports it.
            If Not m_autoSave Then
                m_needSave = True
                Exit Sub
            End If

            bSaveValid = False
            Try
                ' Actions outside these three, such as ChangeOriginal, reach Finally with
                ' bSaveValid False and no reason, so the row gets the Synchron code.
                Select Case e.Action
                    Case DataRowAction.Change
                        bSaveValid = UpdateRow(e.Row)
                    Case DataRowAction.Add
                        bSaveValid = InsertRow(e.Row)
                    Case DataRowAction.Delete
                        bSaveValid = DeleteRow(e.Row)
                End Select
            Catch ex As SqlException
                ' Only the first error in the collection decides the code, e.g. number 547 gives
                ' RelationBreak; unlisted numbers fall through to the message check.
                Select Case ex.Errors(0).Number
                    Case 2627
                        strReason = ErrorString.PrimaryKey
                    Case 547
                        strReason = ErrorString.Relation
                    Case 11
                        strReason = ErrorString.LocalNet
                    Case -2
                        strReason = ErrorString.RemoteNet
                    Case 17
                        strReason = ErrorString.SqlShutDown
                    Case Else
                        ' A message of USED in any letter case gets its own code (the error's own
                        ' text: Mono's SqlException.Message repeats it).
                        If ex.Errors(0).Message.ToUpper = "USED" Then
                            strReason = ErrorString.Used
                        Else
                            strReason = ErrorString.UnKnow
                        End If
                End Select
                Debug.WriteLine(ex.Number.ToString + ":" + ex.Message)
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
                strReason = ErrorString.UnKnow
            Finally
                ' On success, AcceptChanges makes the row Unchanged so it is not sent again; for a
                ' delete it also removes the row from the table.
                If bSaveValid Then
                    e.Row.AcceptChanges()
                Else
                    ' A subclass method that returns False without throwing leaves strReason
                    ' unset, so Synchron is used.
                    If strReason Is Nothing Then
                        strReason = ErrorString.Synchron
                    End If
                    e.Row.RowError = strReason
                    ' Only failed changes raise the event; failed adds and deletes keep just the
                    ' RowError.
                    If e.Action = DataRowAction.Change Then
                        ' Recovery data
                        RaiseEvent RowErrorHandler(sender, e)
                    End If
                    Debug.WriteLine("Action=" + e.Action.ToString + " State=" + e.Row.RowState.ToString + _
                                    " Succ=" + bSaveValid.ToString)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Raised with the table's own sender and DataRowChangeEventArgs, so a handler can read
        ''' e.Row and its RowError.
        ''' </summary>
        Public Event RowErrorHandler As RowError
    End Class

    ''' <summary>
    ''' The m_Col fields stay 0 until a derived class assigns them; the XCol properties only read
    ''' them.
    ''' </summary>
    Public MustInherit Class SortTableBase
        Inherits TableBase
        Protected m_ColTreeId As Integer
        Protected m_ColTreeCode As Integer
        Protected m_ColUserCode As Integer

        Public ReadOnly Property XColTreeId() As Integer
            Get
                Return m_ColTreeId
            End Get
        End Property

        Public ReadOnly Property XColTreeCode() As Integer
            Get
                Return m_ColTreeCode
            End Get
        End Property

        Public ReadOnly Property XColUserCode() As Integer
            Get
                Return m_ColUserCode
            End Get
        End Property

        Public MustOverride ReadOnly Property RationSort() As Object
    End Class

    ' Maybe ItemType is Key:
    '   1. subitem of 人工单价 材料预算价格 施工机械台班单价 不是树结构
    '   2. Item of 定额表
    '   3. subitem entity 人工 材料 机械 也不是树结构
    Public MustInherit Class ItemTableBase
        Inherits TableBase
        Protected m_ColTreeId As Integer
        Protected m_ColGljCode As Integer
        Protected m_ColName As Integer

        Public ReadOnly Property XColTreeId() As Integer
            Get
                Return m_ColTreeId
            End Get
        End Property

        Public ReadOnly Property XColGljCode() As Integer
            Get
                Return m_ColGljCode
            End Get
        End Property

        Public ReadOnly Property XColName() As Integer
            Get
                Return m_ColName
            End Get
        End Property

        Public MustOverride Property TreeId() As Object
    End Class

    ''' <summary>
    ''' Adds two integer column fields, filled by derived classes, and an abstract GljCode to the
    ''' save behaviour of TableBase.
    ''' </summary>
    Public MustInherit Class DetailTableBase
        Inherits TableBase
        Protected m_ColGljCode As Integer
        Protected m_ColDetailCode As Integer

        Public ReadOnly Property XColGljCode() As Integer
            Get
                Return m_ColGljCode
            End Get
        End Property

        Public ReadOnly Property XColDetailCode() As Integer
            Get
                Return m_ColDetailCode
            End Get
        End Property

        Public MustOverride ReadOnly Property GljCode() As Object
    End Class
End Namespace
