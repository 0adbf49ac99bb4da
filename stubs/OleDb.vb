' Stand-in for the Jet OLE DB provider, which Mono lacks (its System.Data.OleDb throws
' NotImplementedException): the members of System.Data.OleDb that Mboard calls, handing on
' to SQLite (Mono.Data.Sqlite) on the file that the connection string's Data Source names.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As Mono.Data.Sqlite.SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim file As String = ""
            For Each part As String In connectionString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair(0).Trim().ToLower() = "data source" Then file = pair(1).Replace("\"c, IO.Path.DirectorySeparatorChar)
            Next
            Sqlite = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file)
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbParameter
        Public ReadOnly Value As Object

        ' Jet binds ? by position, so the name is not used.
        Public Sub New(ByVal name As String, ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class OleDbCommand
        Public ReadOnly Parameters As New List(Of OleDbParameter)
        Private ReadOnly Sqlite As Mono.Data.Sqlite.SqliteCommand

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            Sqlite = New Mono.Data.Sqlite.SqliteCommand(sql, connection.Sqlite)
        End Sub

        Public Function ExecuteNonQuery() As Integer
            For Each p As OleDbParameter In Parameters
                Sqlite.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter() With {.Value = p.Value})
            Next
            Try
                Return Sqlite.ExecuteNonQuery()
            Catch ex As Mono.Data.Sqlite.SqliteException
                Throw New OleDbException(ex.Message)
            End Try
        End Function

        Public Function ExecuteReader() As IDataReader
            Return Sqlite.ExecuteReader()
        End Function
    End Class

    Public Class OleDbException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
