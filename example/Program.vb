Imports DocuProCommon.Criteria
Imports DocuProCommon.POCO
Imports Services

Module Program
    Sub Main()
        ' Each run starts from an empty file; File.Delete does not throw when the file is missing.
        IO.File.Delete("example.db")
        Dim customers As New CustomerService("Data Source=example.db")
        ' Both services open the same file, each through its own connection.
        Dim departments As New DepartmentService("Data Source=example.db")
        customers.SaveCustomer(New Customer With {.Name = "Smith Hardware", .State = "TX"}, False)
        customers.SaveCustomer(New Customer With {.Name = "Jones Feed", .State = "OK"}, False)
        departments.SaveDepartment(New Department With {.Name = "Recording"}, True)
        ' The unnamed customer fails validation, so item 0 holds the message and nothing is saved.
        Console.WriteLine("Blank name: " & customers.SaveCustomer(New Customer(), False)(0).Message)
        ' Empty criteria apply no filter.
        For Each customer In customers.GetCustomers(New CustomerCriteria())
            Console.WriteLine($"Customer: {customer.Name} ({customer.State})")
        Next
        For Each department In departments.GetDepartmentsList()
            Console.WriteLine($"Department: {department.Name}")
        Next
    End Sub
End Module
