''' <summary>
''' Reads and writes customers, their group memberships and their balances through the ProcessorBase
''' helpers. Validation failures come back as ValidationItem lists, and an empty list means the
''' write happened. A delete is refused while the balance as of now is not zero; otherwise
''' memberships are removed before the customer row.
''' </summary>
Public Class CustomerProcessor
    Inherits ProcessorBase

    Sub New()
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Sub AddCustomerGroup(customerId As Integer, groupId As Integer)
        ' OR IGNORE makes SQLite skip a row that would break a constraint instead of raising an
        ' error.
        Execute("INSERT OR IGNORE INTO CustomerGroupMember (CustomerId, GroupId) VALUES (@customerId, @groupId)", New With {customerId, groupId})
    End Sub

    Sub DeleteCustomerGroup(customerId As Integer, groupId As Integer)
        Execute("DELETE FROM CustomerGroupMember WHERE CustomerId = @customerId AND GroupId = @groupId", New With {customerId, groupId})
    End Sub

    Function GetCustomerBalance(customerId As Integer, asOfDate As DateTime) As Decimal
        ' COALESCE turns no rows into 0. The cutoff is inclusive, so amounts 100.5 and -40 up to
        ' it plus 25 after it give 60.5.
        Return Scalar(Of Decimal)("SELECT COALESCE(SUM(Amount), 0) FROM CustomerTransaction WHERE CustomerId = @customerId AND TransactionDate <= @asOfDate", New With {customerId, asOfDate})
    End Function

    Function DeleteCustomer(customerId As Integer) As List(Of ValidationItem)
        ' Any nonzero balance, positive or negative, blocks the delete.
        If GetCustomerBalance(customerId, Now) <> 0 Then Return ValidationItems("A customer with a balance cannot be deleted.")
        Execute("DELETE FROM CustomerGroupMember WHERE CustomerId = @customerId; DELETE FROM Customer WHERE CustomerId = @customerId", New With {customerId})
        Return ValidationItems()
    End Function

    Function GetGroupsForSelection(includeBlankEntry As Boolean, initialEntryText As String) As List(Of StandardComboBoxItem)
        ' The blank entry has Value 0 and the caller's text.
        Return Selection("SELECT GroupId AS Value, Name AS Text FROM CustomerGroup ORDER BY Name", New StandardComboBoxItem With {.Text = initialEntryText}, includeBlankEntry)
    End Function

    Function GetCustomers(criteria As CustomerCriteria) As List(Of Customer)
        ' instr is a case-sensitive substring test, so "one" matches "Jones"; a GroupId of 0 skips
        ' the membership subquery.
        Return Query(Of Customer)("SELECT * FROM Customer WHERE (IFNULL(@Name, '') = '' OR instr(Name, @Name) > 0) " &
                                  "AND (@GroupId = 0 OR CustomerId IN (SELECT CustomerId FROM CustomerGroupMember WHERE GroupId = @GroupId)) ORDER BY Name", criteria)
    End Function

    Function GetCustomer(customerId As Integer) As Customer
        ' Returns Nothing when no row matches.
        Return Query(Of Customer)("SELECT * FROM Customer WHERE CustomerId = @customerId", New With {customerId}).FirstOrDefault()
    End Function

    Function SaveCustomer(customer As Customer, ignoreValidation As Boolean) As List(Of ValidationItem)
        ' When ignoreValidation is set, a blank name is stored.
        If Not ignoreValidation AndAlso String.IsNullOrWhiteSpace(customer.Name) Then Return ValidationItems("A customer name is required.")
        customer.CustomerId = CInt(Save(customer.CustomerId,
            "INSERT INTO Customer (Name, State) VALUES (@Name, @State) RETURNING CustomerId",
            "UPDATE Customer SET Name = @Name, State = @State WHERE CustomerId = @CustomerId", customer))
        Return ValidationItems()
    End Function

    Function GetCustomerLookup(userId As Integer) As List(Of CustomerLookup)
        Return Query(Of CustomerLookup)("SELECT * FROM Customer ORDER BY Name")
    End Function
End Class
