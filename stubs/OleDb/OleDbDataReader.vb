' Stand-in for System.Data.OleDb.OleDbDataReader and OleDbDataAdapter, which Mono lacks. The reader
' walks rows that its command has already read.
Namespace OleDb
    Public Class OleDbDataReader
        Private ReadOnly Rows As DataRowCollection
        Private ReadOnly ClosesConnection As OleDbConnection
        Private Index As Integer = -1

        Friend Sub New(ByVal dt As DataTable, ByVal closesConnection As OleDbConnection)
            Rows = dt.Rows
            Me.ClosesConnection = closesConnection
        End Sub

        ''' <summary>
        ''' Closing here only closes the connection when that was asked for. The reader itself stays
        ''' usable, so Read still returns rows, unlike OleDb, which throws once a reader is closed.
        ''' </summary>
        Public Sub Close()
            If ClosesConnection IsNot Nothing Then ClosesConnection.Close()
        End Sub

        Public Function Read() As Boolean
            Index += 1
            Return Index < Rows.Count
        End Function

        Public Function GetValue(ByVal ordinal As Integer) As Object
            Return Rows(Index)(ordinal)
        End Function

        Public Function GetString(ByVal ordinal As Integer) As String
            Return DirectCast(GetValue(ordinal), String)
        End Function

        Public Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return DirectCast(GetValue(ordinal), Boolean)
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Command As OleDbCommand

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            Command = New OleDbCommand(sql, connection)
        End Sub

        ''' <summary>Opens the connection when it is closed and closes it again, as OleDb does.</summary>
        Public Function Fill(ByVal dt As DataTable) As Integer
            Dim wasClosed As Boolean = Command.Connection.State = ConnectionState.Closed
            If wasClosed Then Command.Connection.Open()
            Try
                Return Command.Fill(dt)
            Finally
                If wasClosed Then Command.Connection.Close()
            End Try
        End Function
    End Class
End Namespace
