' Moves the owner form's Cell1 to a typed cell on a chosen sheet, and keeps one shared default
' instance that is created on demand. On load the sheet box shows the owner's current sheet plus
' one. Locate passes the cell text and the sheet number to Cell1.GoTo.
Option Strict Off
Option Explicit On
Namespace cell
Public Class frmLocate

    Private Shared m_vb6FormDefInstance As frmLocate
    Private Shared m_InitializingDefInstance As Boolean

    Public Sub New()
        MyBase.New()
        ' Adopts itself as the default instance only while DefInstance is building it, or when
        ' this form declares the entry point. The Catch covers an assembly with no entry point.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        InitializeComponent()
    End Sub

    Public Shared Property DefInstance() As frmLocate
        Get
            ' A closed, disposed form is replaced. The flag lets the constructor adopt the new
            ' instance.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmLocate()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmLocate)
            m_vb6FormDefInstance = Value
        End Set
    End Property
	
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdLocate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLocate.Click
        Dim xlSel As Object
        Dim strCell As String
        Dim lngSheet As Integer
        ' Owner must be set and expose Cell1, or these late-bound calls fail at run time.
        xlSel = Me.Owner
        strCell = txtCell.Text
        lngSheet = CInt(txtSheet.Text)
        xlSel.Cell1.GoTo(strCell, lngSheet)
    End Sub

    Private Sub frmLocate_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim xlSel As Object
        xlSel = Me.Owner
        ' If GetCurSheet returns 0, the box shows 1.
        txtSheet.Text = CStr(xlSel.Cell1.GetCurSheet + 1)
    End Sub
End Class
End Namespace
