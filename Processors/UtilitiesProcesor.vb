''' <summary>
''' Supplies state codes for selection, with the code serving as both value and text, and reads one
''' stored option string per user and key, which is Nothing when absent.
''' </summary>
Public Class UtilitiesProcesor
    Inherits ProcessorBase

    Sub New()
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Function GetStatesForSelection(includeBlank As Boolean) As List(Of StringValueComboBoxItem)
        Return Selection("SELECT Code AS Value, Code AS Text FROM State ORDER BY Code", New StringValueComboBoxItem With {.Value = "", .Text = ""}, includeBlank)
    End Function

    Function GetOption(criteria As OptionCriteria) As String
        Return Scalar(Of String)("SELECT Value FROM UserOption WHERE UserId = @UserId AND OptionKey = @OptionKey", criteria)
    End Function
End Class
