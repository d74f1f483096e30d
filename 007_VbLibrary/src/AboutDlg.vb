''' <summary>
''' About dialog: its two link labels pass a web address and a mailto address to Process.Start, and
''' on Load it shows the number from ADLL.U() in LabelUserId.
''' </summary>
Public Class AboutDlg
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub LinkLabelWeb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelWeb.LinkClicked
        ' A failure to launch the target is only written to debug output, and the dialog stays
        ' usable.
        Try
            Process.Start("http://www.softvendor.example")
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            Process.Start("mailto:support@softvendor.example")
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub AboutDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim userId As Integer = ADLL.U()
        ' Zero leaves the label's designer text in place.
        If Not userId = 0 Then
            LabelUserId.Text = userId.ToString
        End If
    End Sub
End Class
