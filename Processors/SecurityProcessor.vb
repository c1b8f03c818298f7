''' <summary>
''' Answers whether a user holds a security key. EXISTS yields 0 or 1, read as a Boolean, so an
''' unknown user or key gives False.
''' </summary>
Public Class SecurityProcessor
    Inherits ProcessorBase

    Sub New()
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Function IsUserAuthorized(userId As Integer, securityKeyId As String) As Boolean
        Return Scalar(Of Boolean)("SELECT EXISTS (SELECT 1 FROM UserSecurityKey WHERE UserId = @userId AND SecurityKeyId = @securityKeyId)", New With {userId, securityKeyId})
    End Function
End Class
