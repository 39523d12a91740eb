' Stand-in for System.Data.OleDb.OleDbCommand and its parameters, which Mono lacks. It turns the Jet
' SQL that it is given into SQLite's: #y/m/d# date literals become text in the form in which
' DateTime parameters are stored, and @name placeholders outside quoted text are bound by position,
' in the order of the parameter collection, as OleDb binds them. IsNull, a keyword in SQLite, is
' called as JetIsNull.
Namespace OleDb
    Public Class OleDbCommand
        Public CommandText As String
        Public Connection As OleDbConnection
        Public ReadOnly Parameters As New OleDbParameterCollection
        Private Shared ReadOnly JetTokens As New Regex("'(?:[^']|'')*'|#\s*(\d+)/(\d+)/(\d+)\s*#|@\w+|\bIsNull(?=\s*\()", RegexOptions.IgnoreCase)

        Public Sub New(Optional ByVal sql As String = "", Optional ByVal connection As OleDbConnection = Nothing)
            CommandText = sql
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = CreateSqliteCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = CreateSqliteCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Reads every row at once, so the reader holds no lock on the file. With CloseConnection,
        ''' closing the reader closes the connection.
        ''' </summary>
        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Dim dt As New DataTable
            Fill(dt)
            Return New OleDbDataReader(dt, If(behavior = CommandBehavior.CloseConnection, Connection, Nothing))
        End Function

        Friend Function Fill(ByVal dt As DataTable) As Integer
            Using cmd As SqliteCommand = CreateSqliteCommand()
                Using da As New SqliteDataAdapter(cmd)
                    Return da.Fill(dt)
                End Using
            End Using
        End Function

        Private Function CreateSqliteCommand() As SqliteCommand
            Dim cmd As New SqliteCommand(JetTokens.Replace(CommandText, AddressOf ToSqlite), Connection.Sqlite)
            For Each p As OleDbParameter In Parameters
                cmd.Parameters.Add(New SqliteParameter With {.Value = StoredValue(p.Value)})
            Next
            Return cmd
        End Function

        Private Shared Function ToSqlite(ByVal token As Match) As String
            If token.Value.StartsWith("@") Then Return "?"
            If token.Value.Equals("IsNull", StringComparison.OrdinalIgnoreCase) Then Return "JetIsNull"
            If token.Value.StartsWith("#") Then
                Return "'" & StoredValue(New DateTime(CInt(token.Groups(1).Value), CInt(token.Groups(2).Value), CInt(token.Groups(3).Value))).ToString & "'"
            End If
            Return token.Value
        End Function

        ''' <summary>Dates are stored as sortable text, so that they compare in SQL as in Jet.</summary>
        Private Shared Function StoredValue(ByVal value As Object) As Object
            If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Return value
        End Function
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Add(p)
            Return p
        End Function
    End Class

    Public Class OleDbParameter
        Public ParameterName As String
        Public Value As Object
    End Class
End Namespace
