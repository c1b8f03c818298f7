''' <summary>
''' Stores departments, their document numbering and their fees per instrument. Departments with
''' ResetIncrementalAnnually set can be listed, and their NextAvailableDocumentNumber can be reset
''' to 1 in one statement. Deleting a department first checks that it exists and removes its fee
''' rows in the same batch. Lookups return Nothing when no row matches.
''' </summary>
Public Class DepartmentProcessor
    Inherits ProcessorBase

    Sub New()
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Function SaveDepartment(department As Department, doValidation As Boolean) As List(Of ValidationItem)
        If doValidation AndAlso String.IsNullOrWhiteSpace(department.Name) Then Return ValidationItems("A department name is required.")
        ' The insert leaves NextAvailableDocumentNumber to the table default while the update
        ' writes it, so setting a new department's number takes a second save.
        department.DepartmentId = CInt(Save(department.DepartmentId,
            "INSERT INTO Department (Name, ResetIncrementalAnnually) VALUES (@Name, @ResetIncrementalAnnually) RETURNING DepartmentId",
            "UPDATE Department SET Name = @Name, NextAvailableDocumentNumber = @NextAvailableDocumentNumber, ResetIncrementalAnnually = @ResetIncrementalAnnually WHERE DepartmentId = @DepartmentId", department))
        Return ValidationItems()
    End Function

    Function GetDepartment(departmentId As Integer) As Department
        Return Query(Of Department)("SELECT * FROM Department WHERE DepartmentId = @departmentId", New With {departmentId}).FirstOrDefault()
    End Function

    Function GetDepartmentName(departmentId As Integer) As String
        ' Returns Nothing when the id has no row.
        Return Scalar(Of String)("SELECT Name FROM Department WHERE DepartmentId = @departmentId", New With {departmentId})
    End Function

    Function GetDepartmentsList() As List(Of DepartmentListItem)
        Return Query(Of DepartmentListItem)("SELECT * FROM Department ORDER BY Name")
    End Function

    Function GetDepartmentsForSelection(criteria As DepartmentCriteria) As List(Of StandardComboBoxItem)
        Return Selection("SELECT DepartmentId AS Value, Name AS Text FROM Department ORDER BY Name", New StandardComboBoxItem With {.Text = ""}, criteria.IncludeBlankItemFirst)
    End Function

    Function DeleteDepartmentAlongWithOptions(departmentId As Integer) As List(Of ValidationItem)
        ' A missing id gives one message instead of a silent no-op.
        If GetDepartment(departmentId) Is Nothing Then Return ValidationItems("The department does not exist.")
        ' Fee rows are deleted first, so none remain for the removed id.
        Execute("DELETE FROM DepartmentInstrumentFee WHERE DepartmentId = @departmentId; DELETE FROM Department WHERE DepartmentId = @departmentId", New With {departmentId})
        Return ValidationItems()
    End Function

    Function GetDepartmentsThatResetIncrementalAnnually() As List(Of String)
        ' SQLite treats a nonzero ResetIncrementalAnnually as true, so the flag works as a bare
        ' condition.
        Return Query(Of String)("SELECT Name FROM Department WHERE ResetIncrementalAnnually ORDER BY Name")
    End Function

    Sub ResetNextAvailableDocumentNumberForApplicableDepartments()
        ' Departments without the flag keep their number.
        Execute("UPDATE Department SET NextAvailableDocumentNumber = 1 WHERE ResetIncrementalAnnually")
    End Sub

    Function GetFeeStructureForDepartmentAndInstrument(departmentId As Integer, instrumentId As Integer) As FeeStructure
        Return Query(Of FeeStructure)("SELECT * FROM DepartmentInstrumentFee WHERE DepartmentId = @departmentId AND InstrumentId = @instrumentId", New With {departmentId, instrumentId}).FirstOrDefault()
    End Function
End Class
