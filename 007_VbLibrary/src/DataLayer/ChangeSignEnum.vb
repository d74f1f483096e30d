Namespace DataLayer
    ''' <summary>
    ''' Index into ModuleUtility.ChangeSign: 加, 减, 乘, 除, 换.
    ''' </summary>
    Public Enum ChangeSignEnum
        Add = 0
        Minus = 1
        Times = 2
        Divide = 3
        Change = 4
    End Enum

    ''' <summary>Raised by TableBase when saving a changed row failed.</summary>
    Public Delegate Sub RowError(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
End Namespace
