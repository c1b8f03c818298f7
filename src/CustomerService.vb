' Gathers customer data for screens by forwarding calls to a customer processor and a utilities
' processor. Each processor sits in its own Lazy holder, so a call that uses only one of them
' never creates the other. Most methods pass straight through. The initialization-info methods
' combine several processor calls into one object for a form: the customer list, its saved grid
' settings and window placement, or a single customer being edited. The constructor's connection
' string is read only when a processor is first created.
Imports DocuProCommon
Imports DocuProCommon.Core
Imports Processors

Public Class CustomerService
#Region "Declarations"
    ''' <summary>
    ''' Both holders are set by _InitializeProcessors, which each constructor calls; a processor
    ''' whose factory throws rethrows that same exception on every later use.
    ''' </summary>
    Private _customerProcessor As Lazy(Of CustomerProcessor)
    Private _utilitiesProcessor As Lazy(Of UtilitiesProcesor)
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
        _customerProcessor = New Lazy(Of CustomerProcessor)(Function() _LoadCustomerProcessor())
        _utilitiesProcessor = New Lazy(Of UtilitiesProcesor)(Function() _LoadUtilitiesProcessor())
    End Sub
#End Region

    Private Function _LoadCustomerProcessor() As CustomerProcessor
        Return If(String.IsNullOrWhiteSpace(_connectionString), New CustomerProcessor(), New CustomerProcessor(_connectionString))
    End Function
    Private Function _LoadUtilitiesProcessor() As UtilitiesProcesor
        Return If(String.IsNullOrWhiteSpace(_connectionString), New UtilitiesProcesor(), New UtilitiesProcesor(_connectionString))
    End Function

#Region "CRUD"
    Sub AddCustomerGroup(customerId As Integer, groupId As Integer)
        _customerProcessor.Value.AddCustomerGroup(customerId, groupId)
    End Sub
    Function DeleteCustomer(customerId As Integer) As List(Of ValidationItem)
        Return _customerProcessor.Value.DeleteCustomer(customerId)
    End Function
    Sub DeleteCustomerGroup(customerId As Integer, groupId As Integer)
        _customerProcessor.Value.DeleteCustomerGroup(customerId, groupId)
    End Sub
    Function GetCustomerBalance(customerId As Integer, asOfDate As DateTime) As Decimal
        Return _customerProcessor.Value.GetCustomerBalance(customerId, asOfDate)
    End Function
    Function GetCustomerListInitializationInfo(userId As Integer) As POCO.InitializationInfo.CustomerListInitializationInfo
        ' Builds the list screen's data: groups headed by an "All Customers" entry, states, every
        ' customer matched by an empty criteria object, and the user's saved grid view settings.
        Dim initializationInfo As New POCO.InitializationInfo.CustomerListInitializationInfo()
        initializationInfo.EditCustomerInitializationInfo = New POCO.InitializationInfo.EditCustomerInitializationInfo()
        initializationInfo.EditCustomerInitializationInfo.GroupSelections = _customerProcessor.Value.GetGroupsForSelection(True, "All Customers")
        initializationInfo.EditCustomerInitializationInfo.StateSelections = _utilitiesProcessor.Value.GetStatesForSelection(True)
        initializationInfo.Customers = _customerProcessor.Value.GetCustomers(New Criteria.CustomerCriteria())
        ' Reuses the group list already fetched for the edit info instead of asking the processor
        ' a second time, so both parts show the same entries.
        initializationInfo.GroupSelections = initializationInfo.EditCustomerInitializationInfo.GroupSelections

        initializationInfo.GridViewSettings = _utilitiesProcessor.Value.GetOption(New Criteria.OptionCriteria() With {.OptionKey = "customer_grid_view_settings", .UserId = userId})
        Return initializationInfo
    End Function

    Function GetCustomerListFormSettingsInitializationInfo(userID As Int64) As POCO.InitializationInfo.CustomerListFormSettingsInitializationInfo
        Dim initializationInfo As New POCO.InitializationInfo.CustomerListFormSettingsInitializationInfo()
        ' There are four separate option reads, and CInt on the 64-bit id throws OverflowException
        ' when the id lies outside the Int32 range, before any option is read.
        Dim height = _utilitiesProcessor.Value.GetOption(New DocuProCommon.Criteria.OptionCriteria() With {.OptionKey = "customer_grid_size_height", .UserId = CInt(userID)})
        Dim width = _utilitiesProcessor.Value.GetOption(New DocuProCommon.Criteria.OptionCriteria() With {.OptionKey = "customer_grid_size_width", .UserId = CInt(userID)})
        Dim x = _utilitiesProcessor.Value.GetOption(New DocuProCommon.Criteria.OptionCriteria() With {.OptionKey = "customer_grid_location_x", .UserId = CInt(userID)})
        Dim y = _utilitiesProcessor.Value.GetOption(New DocuProCommon.Criteria.OptionCriteria() With {.OptionKey = "customer_grid_location_y", .UserId = CInt(userID)})
        ' Size and location are each applied only as a pair. If height is "600" but width is
        ' missing or not numeric, neither size property is set and the form keeps its defaults.
        If IsNumeric(height) AndAlso IsNumeric(width) Then
            ' CInt rounds fractional text to the nearest even integer, so "600.5" becomes 600 and
            ' "601.5" becomes 602.
            initializationInfo.FormSizeHeight = CInt(height)
            initializationInfo.FormSizeWidth = CInt(width)
        End If
        If IsNumeric(x) AndAlso IsNumeric(y) Then
            initializationInfo.FormLocationXCoordinate = CInt(x)
            initializationInfo.FormLocationYCoordinate = CInt(y)
        End If
        Return initializationInfo
    End Function

    Function GetCustomers(criteria As Criteria.CustomerCriteria) As List(Of POCO.Customer)
        Return _customerProcessor.Value.GetCustomers(criteria)
    End Function
    Function GetEditCustomerInitializationInfo(customerId As Integer?) As POCO.InitializationInfo.EditCustomerInitializationInfo
        Dim initializationInfo As New POCO.InitializationInfo.EditCustomerInitializationInfo()
        ' A Nothing id means a new customer, so an empty Customer is supplied and IsNew is True.
        If customerId.HasValue Then
            initializationInfo.IsNew = False
            initializationInfo.Customer = _customerProcessor.Value.GetCustomer(customerId.Value)
        Else
            initializationInfo.IsNew = True
            initializationInfo.Customer = New POCO.Customer()
        End If

        ' The balance is read only for an existing customer, as of the current local time; for a
        ' new customer, CustomerBalance keeps its default.
        If customerId.HasValue Then
            initializationInfo.CustomerBalance = _customerProcessor.Value.GetCustomerBalance(customerId.Value, Now)
        End If
        ' Unlike the list screen, the edit screen asks for groups with no leading entry.
        initializationInfo.GroupSelections = _customerProcessor.Value.GetGroupsForSelection(False, "")
        initializationInfo.StateSelections = _utilitiesProcessor.Value.GetStatesForSelection(True)

        Return initializationInfo
    End Function
    Function GetGroupsForSelection(includeBlankEntry As Boolean, initialEntryText As String) As List(Of POCO.Lookups.StandardComboBoxItem)
        Return _customerProcessor.Value.GetGroupsForSelection(includeBlankEntry, initialEntryText)
    End Function

    Function SaveCustomer(customer As POCO.Customer, ignoreValidation As Boolean) As List(Of ValidationItem)
        Return _customerProcessor.Value.SaveCustomer(customer, ignoreValidation)
    End Function
#End Region

    Function GetCustomerLookup(userId As Integer) As List(Of POCO.CustomerLookup)
        Return _customerProcessor.Value.GetCustomerLookup(userId)
    End Function
End Class
