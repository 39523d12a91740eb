''' <summary>
''' Helpers shared by the screens and GetData: date picker format, language labels, and the forms in
''' which blood glucose values are shown and summed up.
''' </summary>
Public Module PublicFunction
    Public Structure Statistics
        Public Count As Integer
        Public AVG As Single
        Public MAX As Single
        Public MIN As Single
        Public STD As Single
    End Structure
    ''' <summary>
    ''' Year first, the order in which GetData.GT writes dates.
    ''' </summary>
    Public Sub setDateTimePickerFormat(ByVal dtp As DateTimePicker)
        dtp.Format = DateTimePickerFormat.Custom
        dtp.CustomFormat = "yyyy/MM/dd"
    End Sub
    ''' <summary>
    ''' The label of code Cde in group LIType and language Lang, or an empty string when there is none.
    ''' </summary>
    Public Function getGroupContext(ByVal Lang As String, ByVal LIType As String, ByVal Cde As Integer) As String
        Dim dt As DataTable = New GetData().getContext(Lang, LIType, Cde)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return ""
        End If
        Return dt.Rows(0).Item("LI_Context").ToString
    End Function
    ''' <summary>
    ''' STD is the sample deviation (n - 1), as StDev in SQL. An empty list gives zeros, and a single
    ''' value a deviation of 0.
    ''' </summary>
    Public Function calStatistics(ByVal values As List(Of Single)) As Statistics
        Dim result As New Statistics
        result.Count = values.Count
        If values.Count = 0 Then
            Return result
        End If
        Dim mean As Double = values.Average(Function(v) CDbl(v))
        result.AVG = CSng(mean)
        result.MAX = values.Max
        result.MIN = values.Min
        If values.Count > 1 Then
            result.STD = CSng(Math.Sqrt(values.Sum(Function(v) (v - mean) ^ 2) / (values.Count - 1)))
        End If
        Return result
    End Function
    ''' <summary>
    ''' Rounds half up to one decimal on the decimal value that the Single shows, so 6.65 gives 6.7.
    ''' </summary>
    Public Function Round4To5(ByVal value As Single) As Single
        Return CSng(Math.Round(CDec(value), 1, MidpointRounding.AwayFromZero))
    End Function
    ''' <summary>
    ''' A reading downloaded from a meter carries the meter's project code and is rounded; one typed in
    ''' has none.
    ''' </summary>
    Public Function getRoundStatus(ByVal MProjCode As String) As Boolean
        Return MProjCode <> ""
    End Function
    ''' <summary>
    ''' The value as the list shows it: rounded half up to a whole number when bRound.
    ''' </summary>
    Public Function chFormValue_BG(ByVal value As Single, ByVal bRound As Boolean) As Single
        If bRound Then
            Return CSng(Math.Round(CDec(value), 0, MidpointRounding.AwayFromZero))
        End If
        Return value
    End Function
End Module
