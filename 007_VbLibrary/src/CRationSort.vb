' Pairs a name with an integer ID, both set once in the constructor; ToString returns just the
' name, and ID exposes the number read-only.
Option Strict On
Public Class CRationSort
    Public Sub New(ByVal name As String, ByVal id As Integer)
        _Name = name
        _Id = id
    End Sub

    Public Overrides Function ToString() As String
        Return _Name
    End Function

#Region "定额分类只有两种类型：1.标准间接费 2.其他直接费"

    Public ReadOnly Property ID() As Integer
        Get
            Return _Id
        End Get
    End Property

    Private _Name As String
    Private _Id As Integer
#End Region
End Class
