' Stand-in for System.Data.OleDb.OleDbConnection over the Jet provider, which Mono lacks. It opens
' the file named by Data Source as an SQLite database through Mono.Data.Sqlite; a file that does not
' exist yet is made from the .sql file of the same name beside it.
Namespace OleDb
    Public Class OleDbConnection
        Private ReadOnly DataSource As String
        Friend Sqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            For Each part As String In connectionString.Split(";"c)
                Dim pair() As String = part.Split("="c)
                If pair(0).Trim.Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                    DataSource = pair(1).Trim.Replace("\"c, Path.DirectorySeparatorChar)
                End If
            Next
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        Public Sub Open()
            Dim isNew As Boolean = Not File.Exists(DataSource)
            Sqlite = New SqliteConnection("Data Source=" & DataSource)
            Sqlite.Open()
            If isNew Then
                Using cmd As New SqliteCommand(File.ReadAllText(Path.ChangeExtension(DataSource, ".sql")), Sqlite)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
            Sqlite = Nothing
        End Sub
    End Class
End Namespace
