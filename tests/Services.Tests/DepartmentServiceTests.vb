''' <summary>
''' Checks department saving, reading, selection lists, fees, deletion and the annual number reset
''' on fresh databases. One case uses an unreachable data source to show that a zero department id
''' is refused before any database work.
''' </summary>
Public Class DepartmentServiceTests
    <Fact>
    Public Sub SavedDepartmentsAreReadListedAndOfferedAfterABlankItem()
        Dim service As New DepartmentService(NewDatabase("INSERT INTO Instrument VALUES (1, 'Lien'), (2, 'Deed');"))
        ' The refused save stores nothing, so Vitals becomes department 1.
        Assert.Single(service.SaveDepartment(New Department With {.Name = ""}, True))
        Assert.Empty(service.SaveDepartment(New Department With {.Name = "Vitals", .ResetIncrementalAnnually = True}, True))
        service.SaveDepartment(New Department With {.Name = "Land"}, True)
        Dim info = service.GetEditDepartmentInitializationInfo(1)
        ' A new department's number is left to the database, which gives 1 here.
        Assert.Equal(("Vitals", 1, True), (info.Department.Name, info.Department.NextAvailableDocumentNumber, info.Department.ResetIncrementalAnnually))
        Assert.Equal({"Deed", "Lien"}, info.Instruments.Select(Function(instrument) instrument.Text))
        Assert.Equal(("Land,Vitals", "Vitals"), (Names(service.GetDepartmentsList()), service.GetDepartmentName(1)))
        ' With Nothing as criteria, a blank item with Value 0 comes first.
        Assert.Equal({(0, ""), (2, "Land"), (1, "Vitals")}, service.GetDepartmentsForSelection(Nothing).Select(Function(item) (item.Value, item.Text)))
        ' IncludeBlankItemFirst defaults to False, so no blank item is added.
        Assert.Equal({"Land", "Vitals"}, service.GetDepartmentsForSelection(New DepartmentCriteria()).Select(Function(item) item.Text))
    End Sub

    <Fact>
    Public Sub GetDepartmentNameRefusesZeroBeforeOpeningTheDatabase()
        Dim service As New DepartmentService("Data Source=/no/such/folder/x.db")
        Assert.Equal("departmentId", Assert.Throws(Of ArgumentException)(Function() service.GetDepartmentName(0)).ParamName)
    End Sub

    <Fact>
    Public Sub FeesAreReadAndDeletedAlongWithTheDepartment()
        ' The assertions read this row back as a base fee of 10 and a page fee of 2.5 for
        ' department 1 and instrument 2.
        Dim service As New DepartmentService(NewDatabase("INSERT INTO DepartmentInstrumentFee VALUES (1, 2, 10, 2.5);"))
        service.SaveDepartment(New Department With {.Name = "Land"}, True)
        Dim fees = service.GetFeeStructureForDepartmentAndInstrument(1, 2)
        Assert.Equal((10D, 2.5D), (fees.BaseFee, fees.AdditionalPageFee))
        Assert.Empty(service.DeleteDepartmentAlongWithOptions(1))
        Assert.Null(service.GetFeeStructureForDepartmentAndInstrument(1, 2))
        ' The second delete finds no department and returns one message.
        Assert.Single(service.DeleteDepartmentAlongWithOptions(1))
    End Sub

    <Fact>
    Public Sub ResetAppliesOnlyToDepartmentsThatResetAnnually()
        Dim service As New DepartmentService(NewDatabase())
        For Each name In {"Vitals", "Land", "Probate"}
            Dim department As New Department With {.Name = name, .ResetIncrementalAnnually = name <> "Probate"}
            service.SaveDepartment(department, True)
            department.NextAvailableDocumentNumber = 40
            ' The insert ignores the number, so the second save, an update, sets it to 40.
            service.SaveDepartment(department, True)
        Next
        Assert.Equal({"Land", "Vitals"}, service.GetDepartmentsThatResetIncrementalAnnually())
        service.ResetNextAvailableDocumentNumberForApplicableDepartments()
        ' Ids 1 to 3 are Vitals, Land and Probate in save order, and only Probate keeps 40.
        Assert.Equal({1, 1, 40}, {1, 2, 3}.Select(Function(id) service.GetEditDepartmentInitializationInfo(id).Department.NextAvailableDocumentNumber))
    End Sub
End Class
