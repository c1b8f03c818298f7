Namespace Core
    Public Class ValidationItem
        Property Message As String
    End Class

    Public Class Argument
        Shared Sub IsNumericAndGreaterThanZero(value As Object, argumentName As String)
            ' IsNumeric also accepts numeric strings, so "5" passes, while Nothing, "abc", zero
            ' and negatives throw; OrElse keeps CDec from running on non-numeric input.
            If Not IsNumeric(value) OrElse CDec(value) <= 0 Then
                Throw New ArgumentException(argumentName & " must be a number greater than zero.", argumentName)
            End If
        End Sub
    End Class
End Namespace
