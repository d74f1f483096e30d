' Prompts for a string or a number through one shared InputDialog, which is created on the first
' call and reused afterwards, so each call overwrites its caption, description and text. On OK,
' blank text or an unparsable number re-prompts by calling the same function again. Any other
' dialog result returns "" or NaN.
Option Explicit On

Public Class GetInput
    Private Shared m_dlg As InputDialog

    Public Shared Function GetInputString(ByVal caption As String, ByVal description As String, Optional ByVal defaultValue As String = "") As String
        If m_dlg Is Nothing Then
            m_dlg = New InputDialog
        End If

        m_dlg.Text = caption
        m_dlg.LabelDescription.Text = description
        m_dlg.TextBoxInput.Text = defaultValue
        Dim retShow As DialogResult
        retShow = m_dlg.ShowDialog()
        If retShow = DialogResult.OK Then
            If m_dlg.TextBoxInput.Text.Trim.Length = 0 Then
                ' The recursive call drops defaultValue, so the re-shown box starts empty.
                Return GetInputString(caption, description)
            Else : Return m_dlg.TextBoxInput.Text.Trim()
            End If
        Else
            Return ""
        End If
    End Function

    Public Shared Function GetInputDouble(ByVal caption As String, ByVal description As String, Optional ByVal defaultValue As Double = Double.NaN) As Double
        If m_dlg Is Nothing Then
            m_dlg = New InputDialog
        End If

        m_dlg.Text = caption
        m_dlg.LabelDescription.Text = description
        If Double.IsNaN(defaultValue) Then
            m_dlg.TextBoxInput.Text = ""
        Else
            ' 2.5 gives "2.50000000" and shows "2.5"; 3 shows "3"; 0 formats as "0.00000000" and
            ' shows "0".
            Dim val As String = defaultValue.ToString("0.00000000")
            m_dlg.TextBoxInput.Text = val.TrimEnd("0"c).TrimEnd("."c)
        End If

        ' NaN serves as the invalid marker, so both a parse failure and a parsed NaN lead to the
        ' error message and a re-prompt.
        Dim ret As Double = Double.NaN
        Dim retShow As DialogResult
        retShow = m_dlg.ShowDialog()
        If retShow = DialogResult.OK Then
            Try
                ret = Double.Parse(m_dlg.TextBoxInput.Text)
            Catch
                ret = Double.NaN
            End Try

            If Double.IsNaN(ret) Then
                Resource.ShowError("INPUT_NUN_VALUE")
                Return GetInputDouble(caption, description, Double.NaN)
            Else
                Return ret
            End If
        Else
            ' Cancel yields NaN, the same value used for no default, so callers must test it with
            ' Double.IsNaN.
            Return Double.NaN
        End If
    End Function
End Class
