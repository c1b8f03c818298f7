' Supplies dashboard data and applies per-user security on top of what the dashboard processor
' returns. A security processor and a dashboard processor are each created lazily on first use.
' The widget-category and dashboard-list methods ask the security processor whether the user holds
' a given key and drop what the user may not see. The remaining methods forward to the dashboard
' processor unchanged.
Imports Processors

Public Class DashboardService
    #Region "Declarations"
    Private _securityProcessor As Lazy(Of SecurityProcessor)
    Private _dashboardProcessor As Lazy(Of DashboardProcessor)
    Private ReadOnly _connectionString As String = String.Empty
#End Region

#Region "Constructor"
    Sub New()
        _InitializeProcessors()
    End Sub

    Sub New(connectionString As String)
        _connectionString = connectionString
        _InitializeProcessors()
    End Sub

    Private Sub _InitializeProcessors()
        _dashboardProcessor = New Lazy(Of DashboardProcessor)(Function() _LoadDashboardProcessor())
        _securityProcessor = New Lazy(Of SecurityProcessor)(Function() _LoadSecurityProcessor())
    End Sub
#End Region

    Private Function _LoadDashboardProcessor() As DashboardProcessor
        Return If(String.IsNullOrWhiteSpace(_connectionString), New DashboardProcessor(), New DashboardProcessor(_connectionString))
    End Function
    Private Function _LoadSecurityProcessor() As SecurityProcessor
        Return If(String.IsNullOrWhiteSpace(_connectionString), New SecurityProcessor(), New SecurityProcessor(_connectionString))
    End Function

    Function GetWidgetCategories(criteria As DocuProCommon.Criteria.DashboardCriteria) As List(Of DocuProCommon.POCO.WidgetCategory)
        ' Security filtering happens only when FilterForSecurity is set and UserId has a value;
        ' otherwise every widget is kept.
        Dim output = _dashboardProcessor.Value.GetWidgetCategories(criteria.IncludeAllCategory)

        If criteria.FilterForSecurity Then
            If criteria.UserId.HasValue Then
                For Each category In output
                    Dim removeWidgets As New List(Of DocuProCommon.Entities.WidgetEntity)
                    ' Widgets with a blank ViewSecurityKeyId are never checked and are not
                    ' removed; each of the others is checked against the user.
                    For Each widget In (From widget1 In category.Widgets Where Not String.IsNullOrWhiteSpace(widget1.ViewSecurityKeyId))
                        If (Not _securityProcessor.Value.IsUserAuthorized(criteria.UserId.Value, widget.ViewSecurityKeyId)) Then
                            removeWidgets.Add(widget)
                        End If
                    Next
                    ' Removals are collected first and applied after the query finishes, because
                    ' removing from category.Widgets while the query is enumerating it would
                    ' disturb that enumeration.
                    If removeWidgets.Any Then
                        For Each removeWidget As DocuProCommon.Entities.WidgetEntity In removeWidgets
                            category.Widgets.Remove(removeWidget)
                        Next
                    End If
                Next
            End If
        End If
        ' Categories left with no widgets are dropped whether or not filtering ran, so a category
        ' whose two widgets were both unauthorized does not appear in the result.
        Return (From item In output Where item.Widgets.Any()).ToList()
    End Function
    ''' <summary>
    ''' The dashboard is passed ByRef, so the caller's variable can be replaced through this call if
    ''' the processor also takes it ByRef.
    ''' </summary>
    Function SaveDashboard(ByRef currentDashboard As DocuProCommon.Entities.DashboardEntity) As Long
        Return _dashboardProcessor.Value.SaveDashboard(currentDashboard)
    End Function
    Sub SaveUserDashboardWidgets(currentUserDashboardWidgets As List(Of DocuProCommon.Entities.UserDashboardWidgetEntity), dashboardId As Long, userId As Integer?)
        _dashboardProcessor.Value.SaveUserDashboardWidgets(currentUserDashboardWidgets, dashboardId, userId)
    End Sub
    Function GetUserDashboardList(userId As Integer, countyDashboardLayout As String, publicDashboardLayout As String) As List(Of DocuProCommon.POCO.UserDashboardList)
        Dim canViewCountyDashboard As Boolean = _securityProcessor.Value.IsUserAuthorized(userId, "dash_view_default_dashboard")
        Dim output = _dashboardProcessor.Value.GetUserDashboardList(userId)
        ' Without the dash_view_default_dashboard key, every entry named exactly "County
        ' Dashboard" is removed. The rest are sorted by name with the default string comparer.
        If Not canViewCountyDashboard Then
            output.RemoveAll(Function(x) x.Name = "County Dashboard")
        End If
        Return output.OrderBy(Function(x) x.Name).ToList()
    End Function
    Function GetUserDashboardWidgets(userId As Integer, dashboardId As Integer) As List(Of DocuProCommon.Entities.UserDashboardWidgetEntity)
        Return _dashboardProcessor.Value.GetUserDashboardWidgets(userId, dashboardId)
    End Function

    Function GetDashboardById(dashboardId As Long) As DocuProCommon.Entities.DashboardEntity
        Return _dashboardProcessor.Value.GetDashboardById(dashboardId)
    End Function
End Class
