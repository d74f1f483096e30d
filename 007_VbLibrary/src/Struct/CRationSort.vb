' Holds a fixed name and integer ID whose ToString returns the name, so a list control displays
' the name while ID stays readable.
Namespace Struct
Public Class CRationSort
    Private _Name As String
    Private _Id As Integer
    Public Sub New(ByVal name As String, ByVal id As Integer)
        _Name = name
        _Id = id
    End Sub
    Public Overrides Function ToString() As String
        Return _Name
    End Function
    Public ReadOnly Property ID() As Integer
        Get
            Return _Id
        End Get
    End Property
End Class
End Namespace
