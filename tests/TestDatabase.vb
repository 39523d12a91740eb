''' <summary>
''' Each test starts from the shipped database: GetData opens TeldalorData\Result.teldalor in the
''' current folder, and a missing file is made anew from Result.sql.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Public Module TestDatabase
    Public Const DataDb As String = "TeldalorData\Result.teldalor"

    Public Sub Fresh()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        IO.File.Delete(IO.Path.Combine("TeldalorData", "Result.teldalor"))
    End Sub

    ''' <summary>A parameter collection as the screens build one: values in placeholder order.</summary>
    Public Function Para(ByVal ParamArray values() As Object) As OleDb.OleDbParameterCollection
        Dim cmd As New OleDb.OleDbCommand
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd.Parameters
    End Function

    ''' <summary>A column of a result as text, row by row.</summary>
    Public Function Column(ByVal dt As DataTable, ByVal name As String) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) r(name).ToString).ToArray
    End Function

    ''' <summary>Rows that no GetData method writes (meters, extra labels, live update).</summary>
    Public Sub Insert(ByVal sql As String, ByVal ParamArray values() As Object)
        Call New DBAccess_OleDB(DataDb).ExecuteCmd(sql, Para(values))
    End Sub
End Module
