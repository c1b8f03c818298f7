''' <summary>
''' Stores custom field groups and their fields. Listing reads every group by name, then runs one
''' query per group to load its fields in SortOrder. Saving can first validate the group name and
''' each field against its siblings, and it returns every message without writing if any arise.
''' Otherwise it inserts or updates the group row, deletes the group's field rows and reinserts the
''' current Fields list, so field rows never keep their old ids. Deleting removes the fields and
''' then the group in one batch.
''' </summary>
Public Class CustomeFieldsProcessor
    Inherits ProcessorBase

    Sub New()
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Function GetCustomFieldsGroupList() As List(Of CustomFieldGroup)
        Dim groups = Query(Of CustomFieldGroup)("SELECT * FROM CustomFieldGroup ORDER BY Name")
        ' The group object itself is the parameter, so @CustomFieldGroupId binds to its property.
        groups.ForEach(Sub(group) group.Fields = Query(Of CustomField)("SELECT * FROM CustomField WHERE CustomFieldGroupId = @CustomFieldGroupId ORDER BY SortOrder", group))
        Return groups
    End Function

    Function GetFieldDataTypes(includeBlankFirstItem As Boolean) As List(Of StringValueComboBoxItem)
        Return Selection("SELECT * FROM CustomFieldDataType ORDER BY rowid", New StringValueComboBoxItem With {.Value = "", .Text = ""}, includeBlankFirstItem)
    End Function

    Function ValidateCustomField(customField As CustomField, otherFieldsList As List(Of String), otherSortList As List(Of Integer)) As List(Of ValidationItem)
        Dim messages As New List(Of String)
        If String.IsNullOrWhiteSpace(customField.Name) Then messages.Add("A field name is required.")
        ' The comparison ignores case, so "acres" clashes with "Acres".
        If otherFieldsList.Contains(customField.Name, StringComparer.OrdinalIgnoreCase) Then messages.Add("Another field has this name.")
        If otherSortList.Contains(customField.SortOrder) Then messages.Add("Another field has this sort order.")
        ' The check uses the list without its blank item, so an empty DataType fails, and the data
        ' types are queried again on every call.
        If Not GetFieldDataTypes(False).Any(Function(dataType) dataType.Value = customField.DataType) Then messages.Add("The data type is not valid.")
        Return ValidationItems(messages.ToArray())
    End Function

    Function SaveCustomFieldGroup(fieldGroup As CustomFieldGroup, doValidation As Boolean) As List(Of ValidationItem)
        If doValidation Then
            Dim items = If(String.IsNullOrWhiteSpace(fieldGroup.Name), ValidationItems("A group name is required."), ValidationItems())
            For Each field In fieldGroup.Fields
                ' Siblings are excluded by reference, so two distinct fields with the same name
                ' each report the other.
                Dim others = fieldGroup.Fields.Where(Function(other) other IsNot field).ToList()
                items.AddRange(ValidateCustomField(field, others.Select(Function(other) other.Name).ToList(), others.Select(Function(other) other.SortOrder).ToList()))
            Next
            If items.Any() Then Return items
        End If
        ' This has to run before the field rows are rewritten, because a new group only gets its
        ' id here.
        fieldGroup.CustomFieldGroupId = CInt(Save(fieldGroup.CustomFieldGroupId,
            "INSERT INTO CustomFieldGroup (Name) VALUES (@Name) RETURNING CustomFieldGroupId",
            "UPDATE CustomFieldGroup SET Name = @Name WHERE CustomFieldGroupId = @CustomFieldGroupId", fieldGroup))
        Execute("DELETE FROM CustomField WHERE CustomFieldGroupId = @CustomFieldGroupId", fieldGroup)
        ' Dapper runs the insert once per element, and each anonymous row carries the group id
        ' just assigned.
        Execute("INSERT INTO CustomField (CustomFieldGroupId, Name, DataType, SortOrder) VALUES (@CustomFieldGroupId, @Name, @DataType, @SortOrder)",
                fieldGroup.Fields.Select(Function(field) New With {fieldGroup.CustomFieldGroupId, field.Name, field.DataType, field.SortOrder}))
        Return ValidationItems()
    End Function

    Sub DeleteCustomFieldGroup(fieldGroup As CustomFieldGroup)
        Execute("DELETE FROM CustomField WHERE CustomFieldGroupId = @CustomFieldGroupId; DELETE FROM CustomFieldGroup WHERE CustomFieldGroupId = @CustomFieldGroupId", fieldGroup)
    End Sub
End Class
