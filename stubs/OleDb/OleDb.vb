' Stand-in for the Jet OLE DB provider, which Mono does not have: only what EngBibletoDB's Form1 calls.
' Open takes Data Source from the connection string and opens that file as an SQLite database
' through Mono.Data.Sqlite.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Public ConnectionString As String
        Friend Database As SqliteConnection

        Public Sub Open()
            Dim source As String = Regex.Match(ConnectionString, "Data Source=([^;]*)").Groups(1).Value.Trim()
            Database = New SqliteConnection("Data Source=" & source & ";FailIfMissing=True")
            Database.Open()
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand With {.Connection = Me}
        End Function
    End Class

    Public Class OleDbCommand
        Public Connection As OleDbConnection
        Public CommandText As String
        Public ReadOnly Parameters As New OleDbParameterCollection

        ''' <summary>
        ''' Values bind by position, as Jet binds them: the n-th value added fills the n-th @name.
        ''' Returns the rows affected.
        ''' </summary>
        Public Function ExecuteNonQuery() As Integer
            Using command As New SqliteCommand(Regex.Replace(CommandText, "@\w+", "?"), Connection.Database)
                For Each value As Object In Parameters.Values
                    command.Parameters.Add(New SqliteParameter With {.Value = value})
                Next
                Return command.ExecuteNonQuery()
            End Using
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(parameterName As String, value As Object)
            Values.Add(value)
        End Sub
    End Class
End Namespace
