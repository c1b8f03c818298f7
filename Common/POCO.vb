Imports DocuProCommon.Entities
Imports DocuProCommon.POCO.Lookups

Namespace POCO
    Public Class WidgetCategory
        Property Name As String
        ''' <summary>
        ''' GetWidgetCategories fills this for each category by matching WidgetCategoryId; the "All"
        ''' category holds the full widget list.
        ''' </summary>
        Property Widgets As List(Of WidgetEntity)
    End Class

    Public Class UserDashboardList
        Property DashboardId As Long
        Property Name As String
    End Class

    Public Class Customer
        ''' <summary>
        ''' 0 marks a customer not yet stored; SaveCustomer then inserts it and writes the new id
        ''' back here.
        ''' </summary>
        Property CustomerId As Integer
        Property Name As String
        Property State As String
    End Class

    Public Class CustomerLookup
        Property CustomerId As Integer
        Property Name As String
    End Class

    Public Class Department
        Property DepartmentId As Integer
        Property Name As String
        ''' <summary>
        ''' The department insert does not write this and leaves it to the table default, while
        ''' updates do write it. The annual reset sets it to 1 where ResetIncrementalAnnually is
        ''' set.
        ''' </summary>
        Property NextAvailableDocumentNumber As Integer
        Property ResetIncrementalAnnually As Boolean
    End Class

    Public Class DepartmentListItem
        Property DepartmentId As Integer
        Property Name As String
    End Class

    Public Class FeeStructure
        Property BaseFee As Decimal
        Property AdditionalPageFee As Decimal
    End Class

    Public Class CustomFieldGroup
        Property CustomFieldGroupId As Integer
        Property Name As String
        ''' <summary>
        ''' Starts as an empty list; saving a group deletes its stored fields and reinserts exactly
        ''' these.
        ''' </summary>
        Property Fields As New List(Of CustomField)
    End Class

    Public Class CustomField
        Property CustomFieldId As Integer
        Property Name As String
        ''' <summary>
        ''' Must equal the Value of a row in CustomFieldDataType, which can differ from that row's
        ''' display Text.
        ''' </summary>
        Property DataType As String
        ''' <summary>
        ''' Must be unique within its group for validation to pass.
        ''' </summary>
        Property SortOrder As Integer
    End Class
End Namespace

Namespace POCO.Lookups
    Public Class StandardComboBoxItem
        ''' <summary>
        ''' Blank first items built by the processors leave this at 0.
        ''' </summary>
        Property Value As Integer
        Property Text As String
    End Class

    Public Class StringValueComboBoxItem
        Property Value As String
        Property Text As String
    End Class
End Namespace

Namespace POCO.InitializationInfo
    Public Class CustomerListInitializationInfo
        ''' <summary>
        ''' The tests expect its GroupSelections to be the same list instance as the outer
        ''' GroupSelections.
        ''' </summary>
        Property EditCustomerInitializationInfo As EditCustomerInitializationInfo
        Property Customers As List(Of Customer)
        Property GroupSelections As List(Of StandardComboBoxItem)
        Property GridViewSettings As String
    End Class

    Public Class EditCustomerInitializationInfo
        Property IsNew As Boolean
        Property Customer As Customer
        Property CustomerBalance As Decimal
        Property GroupSelections As List(Of StandardComboBoxItem)
        Property StateSelections As List(Of StringValueComboBoxItem)
    End Class

    Public Class CustomerListFormSettingsInitializationInfo
        Property FormSizeHeight As Integer
        Property FormSizeWidth As Integer
        Property FormLocationXCoordinate As Integer
        Property FormLocationYCoordinate As Integer
    End Class

    Public Class EditDepartmentInitializationInfo
        Property Department As Department
        Property Instruments As List(Of StandardComboBoxItem)
    End Class
End Namespace
