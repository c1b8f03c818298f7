Namespace Entities
    Public Class WidgetEntity
        Property WidgetId As Integer
        Property WidgetCategoryId As Integer
        Property Name As String
        Property ViewSecurityKeyId As String
    End Class

    Public Class DashboardEntity
        Property DashboardId As Long
        Property Name As String
        ''' <summary>
        ''' Nothing marks a dashboard shared with every user, and GetUserDashboardList returns such
        ''' rows alongside the user's own.
        ''' </summary>
        Property UserId As Integer?
        Property Layout As String
    End Class

    Public Class UserDashboardWidgetEntity
        Property WidgetId As Integer
        ''' <summary>
        ''' Placements are read back ordered by this value.
        ''' </summary>
        Property Position As Integer
    End Class
End Namespace
