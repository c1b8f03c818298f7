''' <summary>
''' Covers customer saving, lookup, filtering, group membership, balances and the data for the list
''' and edit screens, each on a fresh database seeded by SQL.
''' </summary>
Public Class CustomerServiceTests
    ''' <summary>
    ''' The group ids are 1 and 2, and Retail sorts before Wholesale.
    ''' </summary>
    Private Const GroupRows = "INSERT INTO CustomerGroup VALUES (1, 'Wholesale'), (2, 'Retail');"

    <Fact>
    Public Sub SavedCustomersAreReadBackListedAndGroupedAndABlankNameIsRefused()
        Dim service As New CustomerService(NewDatabase(GroupRows))
        Dim smith As New Customer With {.Name = "Smith", .State = "TX"}
        ' Saving writes id 1 back into smith, so the later save updates the same row.
        Assert.Empty(service.SaveCustomer(smith, False))
        service.SaveCustomer(New Customer With {.Name = "Jones"}, False)
        service.AddCustomerGroup(1, 2)
        ' The repeated add must not fail.
        service.AddCustomerGroup(1, 2)
        smith.State = "NM"
        service.SaveCustomer(smith, False)
        Dim edit = service.GetEditCustomerInitializationInfo(1)
        ' The edit screen's groups carry no blank entry, hence a count of 2.
        Assert.Equal((False, "NM", 2), (edit.IsNew, edit.Customer.State, edit.GroupSelections.Count))
        ' Nothing as the id gives a new customer with id 0.
        edit = service.GetEditCustomerInitializationInfo(Nothing)
        Assert.Equal((True, 0), (edit.IsNew, edit.Customer.CustomerId))
        Assert.Equal("Jones,Smith", Names(service.GetCustomerLookup(1)))
        ' Only Jones contains "one".
        Assert.Equal("Jones", Names(service.GetCustomers(New CustomerCriteria With {.Name = "one"})))
        Assert.Equal("Smith", Names(service.GetCustomers(New CustomerCriteria With {.GroupId = 2})))
        service.DeleteCustomerGroup(1, 2)
        Assert.Empty(service.GetCustomers(New CustomerCriteria With {.GroupId = 2}))
        ' A whitespace name counts as blank, and the next assertion shows that it was not stored.
        Assert.Single(service.SaveCustomer(New Customer With {.Name = " "}, False))
        Assert.Equal("Jones,Smith", Names(service.GetCustomers(New CustomerCriteria())))
        ' Skipping validation stores the whitespace name.
        Assert.Empty(service.SaveCustomer(New Customer With {.Name = " "}, True))
    End Sub

    <Fact>
    Public Sub BalanceCountsTransactionsUpToTheDateAndBlocksDelete()
        Dim service As New CustomerService(NewDatabase("INSERT INTO CustomerTransaction VALUES (1, '2026-01-10', 100.5), (1, '2026-02-01', -40), (1, '2026-03-01', 25), (2, '2026-01-01', 9);"))
        ' The cutoff is inclusive: 100.5 - 40 = 60.5, and both the later 25 and customer 2's row
        ' are left out.
        Assert.Equal(60.5D, service.GetCustomerBalance(1, #2026-02-01#))
        For Each name In {"Owes", "Owes too", "Paid"}
            service.SaveCustomer(New Customer With {.Name = name}, False)
        Next
        ' Customer 1 has a nonzero balance and is kept, while customer 3 has no transactions and
        ' is deleted.
        Assert.Equal((1, 0), (service.DeleteCustomer(1).Count, service.DeleteCustomer(3).Count))
        Assert.Equal("Owes,Owes too", Names(service.GetCustomers(New CustomerCriteria())))
    End Sub

    <Fact>
    Public Sub ListScreenSettingsComeFromTheUsersOptions()
        Dim service As New CustomerService(NewDatabase(GroupRows & "INSERT INTO UserOption VALUES (4, 'customer_grid_view_settings', 'grid'),
            (4, 'customer_grid_size_height', '480'), (4, 'customer_grid_size_width', '640'), (4, 'customer_grid_location_x', '10'), (4, 'customer_grid_location_y', 'top');"))
        Dim info = service.GetCustomerListInitializationInfo(4)
        Assert.Same(info.GroupSelections, info.EditCustomerInitializationInfo.GroupSelections)
        ' The blank entry carries "All Customers" with Value 0, followed by the groups by name.
        Assert.Equal({(0, "All Customers"), (2, "Retail"), (1, "Wholesale")}, info.GroupSelections.Select(Function(group) (group.Value, group.Text)))
        Assert.Equal((52, "grid"), (info.EditCustomerInitializationInfo.StateSelections.Count, info.GridViewSettings))
        Dim form = service.GetCustomerListFormSettingsInitializationInfo(4)
        Assert.Equal((480, 640, 0, 0), (form.FormSizeHeight, form.FormSizeWidth, form.FormLocationXCoordinate, form.FormLocationYCoordinate))
    End Sub
End Class
