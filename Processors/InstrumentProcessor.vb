''' <summary>
''' Offers instruments as combo box items ordered by name, optionally after a blank item with Value
''' 0 and empty text.
''' </summary>
Public Class InstrumentProcessor
    Inherits ProcessorBase

    Sub New()
    End Sub

    Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Function GetInstrumentsForSelection(criteria As InstrumentCriteria) As List(Of StandardComboBoxItem)
        Return Selection("SELECT InstrumentId AS Value, Name AS Text FROM Instrument ORDER BY Name", New StandardComboBoxItem With {.Text = ""}, criteria.IncludeBlankItemFirst)
    End Function
End Class
