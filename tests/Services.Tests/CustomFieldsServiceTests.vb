''' <summary>
''' Checks custom field groups through the service on a fresh database. The first case runs a round
''' trip of save, list, field replacement and delete. The second checks each validation rule and how
''' a failing rule stops the group save.
''' </summary>
Public Class CustomFieldsServiceTests
    Private Shared Function Group(name As String, ParamArray fields As CustomField()) As CustomFieldGroup
        Return New CustomFieldGroup With {.Name = name, .Fields = fields.ToList()}
    End Function

    Private Shared Function Field(name As String, sortOrder As Integer, Optional dataType As String = "Text") As CustomField
        Return New CustomField With {.Name = name, .SortOrder = sortOrder, .DataType = dataType}
    End Function

    <Fact>
    Public Sub SavedGroupIsListedUpdatedAndDeleted()
        Dim service As New CustomFieldsService(NewDatabase())
        ' Acres comes after Lot by SortOrder, so Parcel's fields list as Lot,Acres.
        Dim parcel = Group("Parcel", Field("Acres", 2, "Number"), Field("Lot", 1))
        Assert.Empty(service.SaveCustomFieldGroup(parcel, True))
        service.SaveCustomFieldGroup(Group("Buyer"), True)
        Dim groups = service.GetCustomFieldsGroupList()
        Assert.Equal(("Buyer,Parcel", "Lot,Acres"), (Names(groups), Names(groups(1).Fields)))
        parcel.Fields = {Field("Block", 1)}.ToList()
        ' parcel kept its id from the first save, so this save updates the group and replaces its
        ' fields.
        service.SaveCustomFieldGroup(parcel, True)
        Assert.Equal("Block", Names(service.GetCustomFieldsGroupList()(1).Fields))
        service.DeleteCustomFieldGroup(parcel)
        Assert.Equal("Buyer", Names(service.GetCustomFieldsGroupList()))
    End Sub

    <Fact>
    Public Sub EachFieldFaultGivesAnItemAndStopsTheGroupSave()
        Dim service As New CustomFieldsService(NewDatabase())
        Assert.Equal({"", "Text", "Number", "Date", "Yes/No"}, service.GetFieldDataTypes(True).Select(Function(dataType) dataType.Text))
        ' "YesNo" passes although the listed text is "Yes/No", because the check compares Value.
        Assert.Empty(service.ValidateCustomField(Field("Lot", 2, "YesNo"), {"Acres"}.ToList(), {1}.ToList()))
        ' The faults are, in turn, a blank name, a name clash that differs only in case, a sort
        ' clash and an unknown type, and each gives exactly one message.
        For Each faulty In {Field("", 2), Field("acres", 2), Field("Lot", 1), Field("Lot", 2, "Money")}
            Assert.Single(service.ValidateCustomField(faulty, {"Acres"}.ToList(), {1}.ToList()))
        Next
        ' Lot and LOT each report the other, so two items come back.
        Assert.NotEmpty(service.SaveCustomFieldGroup(Group("Parcel", Field("Lot", 1), Field("LOT", 2)), True))
        Assert.NotEmpty(service.SaveCustomFieldGroup(Group("Parcel", Field("Lot", 1), Field("Acres", 1)), True))
        Assert.Single(service.SaveCustomFieldGroup(Group(""), True))
        Assert.Empty(service.GetCustomFieldsGroupList())
    End Sub
End Class
