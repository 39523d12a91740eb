' Part of the stand-in for the Jet provider: the Jet functions that the program's SQL calls, as
' SQLite functions. Mono.Data.Sqlite binds every class here to each connection that it opens.
Namespace OleDb
    <SqliteFunction(Name:="CSng", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetCSng
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return CDbl(CDec(CSng(args(0))))
        End Function
    End Class

    <SqliteFunction(Name:="CStr", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetCStr
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return CStr(args(0))
        End Function
    End Class

    ''' <summary>Jet's IsNull, renamed in the SQL as IsNull is a keyword in SQLite. True is -1.</summary>
    <SqliteFunction(Name:="JetIsNull", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetIsNull
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return CInt(IsDBNull(args(0)))
        End Function
    End Class

    <SqliteFunction(Name:="Hour", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetHour
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return Date.Parse(CStr(args(0)), CultureInfo.InvariantCulture).Hour
        End Function
    End Class

    ''' <summary>Sunday is 1, as in Jet.</summary>
    <SqliteFunction(Name:="WeekDay", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetWeekDay
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return Date.Parse(CStr(args(0)), CultureInfo.InvariantCulture).DayOfWeek + 1
        End Function
    End Class

    ''' <summary>The sample standard deviation of the values that are not Null; Null under two.</summary>
    <SqliteFunction(Name:="StDev", Arguments:=1, FuncType:=FunctionType.Aggregate)>
    Public Class JetStDev
        Inherits SqliteFunction
        Public Overrides Sub [Step](ByVal args() As Object, ByVal stepNumber As Integer, ByRef contextData As Object)
            If contextData Is Nothing Then contextData = New List(Of Double)
            If Not IsDBNull(args(0)) Then DirectCast(contextData, List(Of Double)).Add(CDbl(args(0)))
        End Sub

        Public Overrides Function Final(ByVal contextData As Object) As Object
            Dim values As List(Of Double) = DirectCast(contextData, List(Of Double))
            If values Is Nothing OrElse values.Count < 2 Then Return DBNull.Value
            Dim mean As Double = values.Average
            Return Math.Sqrt(values.Sum(Function(v) (v - mean) ^ 2) / (values.Count - 1))
        End Function
    End Class
End Namespace
