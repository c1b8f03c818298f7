Imports System.IO
Imports Microsoft.Data.Sqlite

''' <summary>
''' Gives each processor one SQLite connection, opened and given its schema in the constructor, plus
''' Dapper helpers for queries, commands, scalars, insert-or-update saves, selection lists and
''' validation results.
''' </summary>
Public MustInherit Class ProcessorBase
    Protected ReadOnly Connection As SqliteConnection

    Sub New()
        ' The path is relative to the working directory.
        Me.New("Data Source=Services.db")
    End Sub

    Sub New(connectionString As String)
        Connection = New SqliteConnection(connectionString)
        Connection.Open()
        ' The script runs on every construction, also against an existing file, so it has to
        ' tolerate objects that already exist.
        Using reader As New StreamReader(GetType(ProcessorBase).Assembly.GetManifestResourceStream("Processors.schema.sql"))
            Connection.Execute(reader.ReadToEnd())
        End Using
    End Sub

    Protected Function Query(Of T)(sql As String, Optional param As Object = Nothing) As List(Of T)
        Return Connection.Query(Of T)(sql, param).AsList()
    End Function

    Protected Function Execute(sql As String, Optional param As Object = Nothing) As Integer
        Return Connection.Execute(sql, param)
    End Function

    Protected Function Scalar(Of T)(sql As String, Optional param As Object = Nothing) As T
        Return Connection.ExecuteScalar(Of T)(sql, param)
    End Function

    Protected Function Save(id As Long, insertSql As String, updateSql As String, entity As Object) As Long
        ' An id of 0 means a new row: the insert must return the new key, which is passed back.
        ' Otherwise the update runs and the id is returned unchanged.
        If id = 0 Then Return Scalar(Of Long)(insertSql, entity)
        Execute(updateSql, entity)
        Return id
    End Function

    Protected Function Selection(Of T)(sql As String, blankItem As T, includeBlank As Boolean) As List(Of T)
        Dim items = Query(Of T)(sql)
        If includeBlank Then items.Insert(0, blankItem)
        Return items
    End Function

    ''' <summary>
    ''' No messages give an empty list, which callers read as success.
    ''' </summary>
    Protected Shared Function ValidationItems(ParamArray messages As String()) As List(Of ValidationItem)
        Return messages.Select(Function(message) New ValidationItem With {.Message = message}).ToList()
    End Function
End Class
