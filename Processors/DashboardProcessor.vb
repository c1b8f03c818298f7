''' <summary>
''' Loads widget catalogues and stores dashboards and the widgets placed on them. Placements are
''' kept per dashboard and user, and a NULL user means the shared set. Saving replaces the whole set
''' for that pair. Reading returns the user's own set when it exists, otherwise the shared one.
''' </summary>
Public Class DashboardProcessor
    Inherits ProcessorBase

    Sub New()
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Function GetWidgetCategories(includeAllCategory As Boolean) As List(Of WidgetCategory)
        Dim widgets = Query(Of WidgetEntity)("SELECT * FROM Widget ORDER BY Name")
        ' The value tuple is filled from the columns in order, so Id and Name depend on the
        ' table's column order.
        Dim categories = Query(Of (Id As Long, Name As String))("SELECT * FROM WidgetCategory ORDER BY Name")
        Dim output = categories.Select(Function(c) New WidgetCategory With {.Name = c.Name, .Widgets = widgets.Where(Function(w) w.WidgetCategoryId = c.Id).ToList()}).ToList()
        ' The "All" entry goes first and holds every widget, including any whose category is not
        ' listed.
        If includeAllCategory Then output.Insert(0, New WidgetCategory With {.Name = "All", .Widgets = widgets})
        Return output
    End Function

    Function SaveDashboard(ByRef dashboard As DashboardEntity) As Long
        dashboard.DashboardId = Save(dashboard.DashboardId,
            "INSERT INTO Dashboard (Name, UserId, Layout) VALUES (@Name, @UserId, @Layout) RETURNING DashboardId",
            "UPDATE Dashboard SET Name = @Name, UserId = @UserId, Layout = @Layout WHERE DashboardId = @DashboardId", dashboard)
        Return dashboard.DashboardId
    End Function

    Sub SaveUserDashboardWidgets(widgets As List(Of UserDashboardWidgetEntity), dashboardId As Long, userId As Integer?)
        ' IS, unlike =, matches NULL, so a Nothing userId clears only the shared rows.
        Execute("DELETE FROM UserDashboardWidget WHERE DashboardId = @dashboardId AND UserId IS @userId", New With {dashboardId, userId})
        Execute("INSERT INTO UserDashboardWidget VALUES (@dashboardId, @userId, @WidgetId, @Position)",
                widgets.Select(Function(w) New With {dashboardId, userId, w.WidgetId, w.Position}))
    End Sub

    Function GetUserDashboardList(userId As Integer) As List(Of UserDashboardList)
        Return Query(Of UserDashboardList)("SELECT * FROM Dashboard WHERE UserId = @userId OR UserId IS NULL", New With {userId})
    End Function

    Function GetUserDashboardWidgets(userId As Integer, dashboardId As Integer) As List(Of UserDashboardWidgetEntity)
        ' The subquery yields the user's id only if that user has rows for this dashboard,
        ' otherwise NULL, and IS then selects the shared rows.
        Return Query(Of UserDashboardWidgetEntity)("SELECT * FROM UserDashboardWidget WHERE DashboardId = @dashboardId AND UserId IS " &
            "(SELECT UserId FROM UserDashboardWidget WHERE DashboardId = @dashboardId AND UserId = @userId LIMIT 1) ORDER BY Position", New With {dashboardId, userId})
    End Function

    Function GetDashboardById(dashboardId As Long) As DashboardEntity
        Return Query(Of DashboardEntity)("SELECT * FROM Dashboard WHERE DashboardId = @dashboardId", New With {dashboardId}).FirstOrDefault()
    End Function
End Class
