Imports System
Public Class FormatBool
    Implements IFormatProvider, ICustomFormatter

    Public Function GetFormat(ByVal service As System.Type) As Object Implements System.IFormatProvider.GetFormat
        If (service.ToString = GetType(System.ICustomFormatter).ToString()) Then
            Return Me
        Else
            Return Nothing
        End If
    End Function

    Public Function Format(ByVal theformat As String, ByVal arg As Object, _
                            ByVal provider As System.IFormatProvider) _
                            As String Implements System.ICustomFormatter.Format
        Dim returnValue As String

        If theformat Is Nothing Then
            returnValue = String.Format("{0}", arg)
        Else
            ' 得到用户指定的格式化的长度
            Dim len As Integer = theformat.Length

            If theformat.StartsWith("I") Then
                If arg Is Nothing Then
                    returnValue = String.Empty
                Else
                    If CBool(arg) Then
                        returnValue = "1"
                    Else
                        returnValue = "0"
                    End If
                End If
            Else
                If TypeOf arg Is IFormattable Then
                    returnValue = _
                        (CType(arg, IFormattable)).ToString(theformat, provider)
                Else
                    ' CBool throws InvalidCastException for values that cannot convert to Boolean,
                    ' such as non-numeric text.
                    If CBool(arg) Then
                        returnValue = "1"
                    Else
                        returnValue = "0"
                    End If
                End If
            End If

        End If
        Return returnValue
    End Function
End Class
