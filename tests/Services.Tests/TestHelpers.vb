Imports System.IO
Imports Microsoft.Data.Sqlite

Module TestHelpers
    Function NewDatabase(Optional rows As String = Nothing) As String
        ' Each call gets a new temp file, so tests never share database state.
        Dim connectionString = "Data Source=" & Path.GetTempFileName()
        Dim schemaApplied As New Processors.SecurityProcessor(connectionString)
        If rows IsNot Nothing Then
            Using connection As New SqliteConnection(connectionString)
                connection.Open()
                ' The whole rows string runs as one SQL batch, after the processor has been
                ' constructed on the same file.
                Call New SqliteCommand(rows, connection).ExecuteNonQuery()
            End Using
        End If
        Return connectionString
    End Function

    Function Names(items As IEnumerable(Of Object)) As String
        ' Name is looked up by late binding at runtime; items named a and b give "a,b".
        Return String.Join(",", items.Select(Function(item) item.Name))
    End Function
End Module
