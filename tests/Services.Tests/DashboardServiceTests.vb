''' <summary>
''' Checks widget catalogues filtered by security key, the saving and listing of dashboards, and
''' per-user widget placements that fall back to the shared set.
''' </summary>
Public Class DashboardServiceTests
    Private Shared Function Widgets(ParamArray ids As Integer()) As List(Of UserDashboardWidgetEntity)
        ' Positions count down, so the first id gets the highest position and reading back by
        ' Position reverses the argument order.
        Return ids.Select(Function(id, index) New UserDashboardWidgetEntity With {.WidgetId = id, .Position = ids.Length - index}).ToList()
    End Function

    <Fact>
    Public Sub WidgetCategoriesComeByNameAndAreFilteredForTheUsersKeys()
        Dim service As New DashboardService(NewDatabase("INSERT INTO WidgetCategory VALUES (1, 'Sales'), (2, 'Admin'), (3, 'Empty');
            INSERT INTO Widget VALUES (1, 1, 'Orders', ''), (2, 1, 'Bills', 'bills'), (3, 1, 'Pay', 'pay'), (4, 2, 'Users', 'users');
            INSERT INTO UserSecurityKey VALUES (7, 'bills');"))
        Dim categories = service.GetWidgetCategories(New DashboardCriteria With {.IncludeAllCategory = True, .FilterForSecurity = True})
        ' Without a UserId no widget is filtered out, and the category with no widgets does not
        ' appear.
        Assert.Equal(("All,Admin,Sales", "Bills,Orders,Pay,Users"), (Names(categories), Names(categories(0).Widgets)))
        categories = service.GetWidgetCategories(New DashboardCriteria With {.FilterForSecurity = True, .UserId = 7})
        ' User 7 holds only the 'bills' key. Orders, with a blank key, stays and Pay is dropped,
        ' while Admin loses its only widget and disappears.
        Assert.Equal(("Sales", "Bills,Orders"), (Names(categories), Names(categories(0).Widgets)))
    End Sub

    <Fact>
    Public Sub DashboardsAreSavedAndListedWithTheCountyDashboardOnlyForItsKey()
        Dim service As New DashboardService(NewDatabase("INSERT INTO UserSecurityKey VALUES (7, 'dash_view_default_dashboard');"))
        Dim zeta As New DashboardEntity With {.Name = "Mine", .Layout = "grid"}
        service.SaveDashboard(zeta)
        zeta.Name = "Zeta"
        zeta.UserId = 7
        ' The first save wrote id 1 into zeta, so this save is an update that returns the same id.
        Assert.Equal(1L, service.SaveDashboard(zeta))
        Dim saved = service.GetDashboardById(1)
        Assert.Equal(("Zeta", 7, "grid"), (saved.Name, saved.UserId.Value, saved.Layout))
        Assert.Null(service.GetDashboardById(2))
        For Each dashboard In {New DashboardEntity With {.Name = "County Dashboard"}, New DashboardEntity With {.Name = "Alpha"}, New DashboardEntity With {.Name = "Beta", .UserId = 8}}
            service.SaveDashboard(dashboard)
        Next
        ' User 7 holds the key, so the shared County Dashboard is listed, and Beta belongs to user
        ' 8.
        Assert.Equal("Alpha,County Dashboard,Zeta", Names(service.GetUserDashboardList(7, "", "")))
        ' User 8 lacks the key, so only Alpha and its own Beta show.
        Assert.Equal("Alpha,Beta", Names(service.GetUserDashboardList(8, "", "")))
    End Sub

    <Fact>
    Public Sub UserDashboardWidgetsAreTheUsersOwnOrElseTheSharedOnes()
        Dim service As New DashboardService(NewDatabase())
        service.SaveUserDashboardWidgets(Widgets(2, 1), 5, Nothing)
        service.SaveUserDashboardWidgets(Widgets(9), 5, 7)
        ' This replaces user 7's earlier set, so widget 9 is gone.
        service.SaveUserDashboardWidgets(Widgets(4, 3), 5, 7)
        Assert.Equal({3, 4}, service.GetUserDashboardWidgets(7, 5).Select(Function(widget) widget.WidgetId))
        ' User 8 has no rows for dashboard 5 and gets the shared set, read back in Position order.
        Assert.Equal({1, 2}, service.GetUserDashboardWidgets(8, 5).Select(Function(widget) widget.WidgetId))
    End Sub
End Class
