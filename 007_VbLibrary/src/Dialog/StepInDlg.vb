' Advances or completes a progress bar, pumping messages so it repaints.
Namespace Dialog
''' <summary>
''' 表示进入制作
''' </summary>
Public Class StepInDlg

    Public Sub New()
        MyBase.New()

        'WinForm 设计器所需要的
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' 进入时设置
    ''' </summary>
    Public Sub StepIn(ByVal i As Integer)
        '-1重置progressBar进度完成
        If i < 0 Then
            ProgressBarIn.Value = ProgressBarIn.Maximum
        ElseIf ProgressBarIn.Value + i <= ProgressBarIn.Maximum Then
            ProgressBarIn.Increment(i)
        End If
        Application.DoEvents()
    End Sub
End Class
End Namespace
