' Pastes into the owner form's Cell1 control at its current column and row, passing a paste type
' and the two checkbox states, then closes. A shared default instance is created lazily through
' DefInstance and rebuilt once disposed. The constructor stores itself in that slot only while the
' slot is empty, and only when built by DefInstance or when this type declares the entry point.
' Owner must be set before OK is clicked, because Cell1 is reached late-bound through it.
Namespace cell
Public Class frmPasteSpecial
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' If this assembly has no entry point, EntryPoint is Nothing and the exception is
                ' swallowed, leaving the slot empty.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As frmPasteSpecial
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As frmPasteSpecial
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag makes the constructor register this new form as the default instance.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmPasteSpecial()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmPasteSpecial)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

    Dim gPasteType As Integer

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim iSamePaste As Integer
        Dim frmParent As Object
        Dim iSkipBlank As Integer
        Dim objCell As Object
        frmParent = Me.Owner
        objCell = frmParent.Cell1
        iSamePaste = chkSamePaste.CheckState
        iSkipBlank = chkSkipBlankCell.CheckState
        ' The CheckState values go through as integers (0 unchecked, 1 checked, 2 indeterminate),
        ' and gPasteType is always 0 here.
        objCell.Paste(objCell.GetCurrentCol, objCell.GetCurrentRow, gPasteType, chkSamePaste.CheckState, chkSkipBlankCell.CheckState)
        objCell = Nothing
        Me.Close()
    End Sub

    Private Sub frmPasteSpecial_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        gPasteType = 0
        ' Setting 1 (Checked) turns the same-paste option on each time the form loads.
        chkSamePaste.CheckState = 1
    End Sub

    Private Sub optPaste_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If eventSender.Checked Then
        End If
    End Sub

End Class
End Namespace
