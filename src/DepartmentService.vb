' Exposes department operations by forwarding to a department processor, plus an instrument
' processor for the edit screen. Each processor is created lazily on first use from the optional
' connection string. Most methods pass their arguments straight through and return the processor's
' result. GetEditDepartmentInitializationInfo combines one department with the instrument choices,
' GetDepartmentName checks its id first, and GetDepartmentsForSelection substitutes default
' criteria when none is given.
Imports DocuProCommon
Imports DocuProCommon.Core
Imports Processors

Public Class DepartmentService
#Region "Declarations"
    ''' <summary>
    ''' Both holders are set by _InitializeProcessors. Only the edit-screen method creates the
    ''' instrument processor; every other method uses just the department one.
    ''' </summary>
    Private _departmentProcessor As Lazy(Of DepartmentProcessor)
    Private _instrumentProcessor As Lazy(Of InstrumentProcessor)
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
        _departmentProcessor = New Lazy(Of DepartmentProcessor)(Function() _LoadDepartmentProcessor())
        _instrumentProcessor = New Lazy(Of InstrumentProcessor)(Function() _LoadInstrumentProcessor())
    End Sub
#End Region

    Private Function _LoadDepartmentProcessor() As DepartmentProcessor
        ' An empty or whitespace string, including the default String.Empty, chooses the
        ' parameterless constructor.
        Return If(String.IsNullOrWhiteSpace(_connectionString), New DepartmentProcessor(), New DepartmentProcessor(_connectionString))
    End Function
    Private Function _LoadInstrumentProcessor() As InstrumentProcessor
        Return If(String.IsNullOrWhiteSpace(_connectionString), New InstrumentProcessor(), New InstrumentProcessor(_connectionString))
    End Function

    Function DeleteDepartmentAlongWithOptions(departmentId As Integer) As List(Of ValidationItem)
        Return _departmentProcessor.Value.DeleteDepartmentAlongWithOptions(departmentId)
    End Function
    Function GetEditDepartmentInitializationInfo(departmentId As Integer) As POCO.InitializationInfo.EditDepartmentInitializationInfo
        Dim initializationInfo As New POCO.InitializationInfo.EditDepartmentInitializationInfo()

        initializationInfo.Department = _departmentProcessor.Value.GetDepartment(departmentId)
        ' Instruments are listed with an empty criteria object, so the choices do not depend on
        ' the department being edited.
        initializationInfo.Instruments = _instrumentProcessor.Value.GetInstrumentsForSelection(New Criteria.InstrumentCriteria())

        Return initializationInfo
    End Function
    Function GetDepartmentsList() As List(Of POCO.DepartmentListItem)
        Return _departmentProcessor.Value.GetDepartmentsList()
    End Function
    Function GetDepartmentName(departmentId As Integer) As String
        ' The id passes through Argument.IsNumericAndGreaterThanZero before any processor is
        ' created or queried.
        Argument.IsNumericAndGreaterThanZero(departmentId, NameOf(departmentId))
        Return _departmentProcessor.Value.GetDepartmentName(departmentId)
    End Function
    Function GetDepartmentsThatResetIncrementalAnnually() As List(Of String)
        Return _departmentProcessor.Value.GetDepartmentsThatResetIncrementalAnnually()
    End Function
    Function GetFeeStructureForDepartmentAndInstrument(departmentId As Integer, instrumentId As Integer) As POCO.FeeStructure
        Return _departmentProcessor.Value.GetFeeStructureForDepartmentAndInstrument(departmentId, instrumentId)
    End Function
    Sub ResetNextAvailableDocumentNumberForApplicableDepartments()
        _departmentProcessor.Value.ResetNextAvailableDocumentNumberForApplicableDepartments()
    End Sub
    Function GetDepartmentsForSelection(criteria As Criteria.DepartmentCriteria) As List(Of POCO.Lookups.StandardComboBoxItem)
        ' A default object is built on every call but used only when criteria is Nothing. A
        ' caller's criteria are sent as given, so their IncludeBlankItemFirst is not overridden.
        Dim defaultCriteria = New Criteria.DepartmentCriteria
        ' Without the caller's criteria, the list sent to the processor starts with a blank item.
        defaultCriteria.IncludeBlankItemFirst = True
        Return _departmentProcessor.Value.GetDepartmentsForSelection(If(criteria, defaultCriteria))
    End Function
    Function SaveDepartment(department As POCO.Department, doValidation As Boolean) As List(Of ValidationItem)
        Return _departmentProcessor.Value.SaveDepartment(department, doValidation)
    End Function
End Class
