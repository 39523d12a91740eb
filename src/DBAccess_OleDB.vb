''' <summary>
''' Runs GetData's SQL on the database file through OleDb and the Jet provider. Each instance keeps
''' one connection, opened when it is first needed.
''' </summary>
Public Class DBAccess_OleDB
    Private cnn As OleDb.OleDbConnection
    Public Sub New(ByVal dbPath As String)
        cnn = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbPath)
    End Sub
    Public Function GetDataTable(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Dim da As New OleDb.OleDbDataAdapter(sql, cnn)
        da.Fill(dt)
        Return dt
    End Function
    Public Function ExecuteCmd(ByVal sql As String) As Integer
        Return ExecuteCmd(sql, Nothing)
    End Function
    ''' <summary>
    ''' The values of Para are copied into the command in their order, which is the order OleDb binds
    ''' them in.
    ''' </summary>
    Public Function ExecuteCmd(ByVal sql As String, ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Return CreateCommand(sql, Para).ExecuteNonQuery()
        Finally
            cnn.Close()
        End Try
    End Function
    ''' <summary>
    ''' The connection stays open for the reader until the reader is closed.
    ''' </summary>
    Public Function ExecuteCmdPar(ByVal sql As String) As OleDb.OleDbDataReader
        Return ExecuteCmdPar(sql, Nothing)
    End Function
    Public Function ExecuteCmdPar(ByVal sql As String, ByVal Para As OleDb.OleDbParameterCollection) As OleDb.OleDbDataReader
        Return CreateCommand(sql, Para).ExecuteReader(CommandBehavior.CloseConnection)
    End Function
    ''' <summary>
    ''' Returns Nothing when no row comes back.
    ''' </summary>
    Public Function ExecuteScalar(ByVal sql As String) As String
        Try
            Dim value As Object = CreateCommand(sql, Nothing).ExecuteScalar()
            If value Is Nothing Then
                Return Nothing
            End If
            Return value.ToString
        Finally
            cnn.Close()
        End Try
    End Function
    Public Sub ClearConnect()
        cnn.Close()
    End Sub
    Private Function CreateCommand(ByVal sql As String, ByVal Para As OleDb.OleDbParameterCollection) As OleDb.OleDbCommand
        Dim cmd As New OleDb.OleDbCommand(sql, cnn)
        If Para IsNot Nothing Then
            For Each p As OleDb.OleDbParameter In Para
                cmd.Parameters.AddWithValue(p.ParameterName, p.Value)
            Next
        End If
        If cnn.State <> ConnectionState.Open Then
            cnn.Open()
        End If
        Return cmd
    End Function
End Class
