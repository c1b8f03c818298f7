' Wraps a custom-fields processor so callers can delete, list and save custom field groups, list
' field data types and validate a field without building the processor themselves. Either
' constructor stores an optional connection string and sets up a Lazy holder. The processor is
' created on the first call that reads Value, and each public method then passes its arguments to
' that one instance and returns its result unchanged.
Imports Processors

Public Class CustomFieldsService
#Region "Declarations"
    ''' <summary>
    ''' With the default Lazy mode the factory runs once, even across threads, and an exception
    ''' thrown by the factory is cached and rethrown on later calls.
    ''' </summary>
    Private _customFieldsProcessor As Lazy(Of CustomeFieldsProcessor)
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
        _customFieldsProcessor = New Lazy(Of CustomeFieldsProcessor)(Function() _LoadCustomFieldsProcessor())
    End Sub
#End Region

    Private Function _LoadCustomFieldsProcessor() As CustomeFieldsProcessor
        ' A null, empty or whitespace string such as "  " selects the parameterless processor
        ' constructor.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New CustomeFieldsProcessor(), New CustomeFieldsProcessor(_connectionString))
    End Function

#Region "CRUD"
    Sub DeleteCustomFieldGroup(fieldGroup As DocuProCommon.POCO.CustomFieldGroup)
        _customFieldsProcessor.Value.DeleteCustomFieldGroup(fieldGroup)
    End Sub
    Function GetCustomFieldsGroupList() As List(Of DocuProCommon.POCO.CustomFieldGroup)
        Return _customFieldsProcessor.Value.GetCustomFieldsGroupList()
    End Function
    Function GetFieldDataTypes(includeBlankFirstItem As Boolean) As List(Of DocuProCommon.POCO.Lookups.StringValueComboBoxItem)
        Return _customFieldsProcessor.Value.GetFieldDataTypes(includeBlankFirstItem)
    End Function
    Function SaveCustomFieldGroup(fieldGroup As DocuProCommon.POCO.CustomFieldGroup, doValidation As Boolean) As List(Of DocuProCommon.Core.ValidationItem)
        Return _customFieldsProcessor.Value.SaveCustomFieldGroup(fieldGroup, doValidation)
    End Function
#End Region

    Function ValidateCustomField(customField As DocuProCommon.POCO.CustomField, otherFieldsList As List(Of String), otherSortList As List(Of Integer)) As List(Of DocuProCommon.Core.ValidationItem)
        Return _customFieldsProcessor.Value.ValidateCustomField(customField, otherFieldsList, otherSortList)
    End Function
End Class
