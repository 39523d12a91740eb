''' <summary>
''' Checks GetData's blood pressure and thermometer queries for user U1: lists, edits, report
''' statistics and chart groups, plus the hour filter. Pressure stores systolic, diastolic and pulse
''' in one row. Temperature stores a reading as a thermometer download does. A fresh instance per
''' xUnit test runs Fresh before each test, and the counts assume only that test's rows.
''' </summary>
Public Class PressureThermometerTests
    Private ReadOnly gd As New GetData("U1")
    Private ReadOnly Monday As Date = #3/2/2026#
    Private ReadOnly Tuesday As Date = #3/3/2026#

    Public Sub New()
        Fresh()
    End Sub

    Private Sub Pressure(ByVal time As Date, ByVal systolic As Integer, ByVal diastolic As Integer, ByVal pulse As Integer)
        ' The date part and the full time go in separately, as the hour filter test depends on
        ' both.
        gd.AddBPData(Para("U1", time.Date, time, 2, systolic, diastolic, pulse, ""))
    End Sub

    ''' <summary>A thermometer reading as a download stores it: MR_Type 60 or 61.</summary>
    Private Sub Temperature(ByVal time As Date, ByVal type As Integer, ByVal value As Double)
        gd.AddResult(Para("U1", time.Date, time, 0, type, value, 0, 0, 0, "", Now, ""))
    End Sub

    <Fact>
    Public Sub PressureReadingsAreListedEditedChartedAndSummedUp()
        Pressure(Monday.AddHours(8), 120, 80, 70)
        Pressure(Tuesday.AddHours(9), 140, 90, 60)
        ' With Nothing for both hours and False, no hour filter applies; the newest reading is
        ' listed first.
        Dim list As DataTable = gd.getBPData(Monday, Tuesday, Nothing, Nothing, False, True)
        Assert.Equal({"140", "120"}, Column(list, "MR_Value1"))
        ' The row's id travels as the last value of Para, after the new date, time and note.
        gd.EditBPData(Para("U1", Monday, Monday.AddHours(7), "after a walk", list.Rows(1)("MR_AutoID")))
        Assert.Equal({"", "after a walk"}, Column(gd.getBPReportData(Monday, Tuesday, Nothing, Nothing, False, True), "MR_Note"))

        ' The last argument 1 selects systolic: 120 and 140 give a count of 2, a mean of 130 and a
        ' sample deviation of √((100 + 100) / 1) = √200.
        Dim systolic As DataRow = gd.getBPReportSTData(Monday, Tuesday, Nothing, Nothing, False, True, 0, 0, 1).Rows(0)
        Assert.Equal(2L, systolic("VCOU"))
        Assert.Equal(130.0, systolic("VAVG"))
        Assert.Equal(Math.Sqrt(200), CDbl(systolic("VSD")), 6)
        Assert.Equal(90.0, gd.getBPReportSTData(Monday, Tuesday, Nothing, Nothing, False, True, 85, 0, 2).Rows(0)("VMAX"))
        ' Argument 3 selects pulse: (70 + 60) / 2 = 65.
        Assert.Equal(65.0, gd.getBPReportSTData(Monday, Tuesday, Nothing, Nothing, False, True, 0, 0, 3).Rows(0)("VAVG"))

        Assert.Equal({"Monday", "Tuesday"}, Column(gd.getBPChartScatterData1(GetData.ChartGroup.MWeek, "en", Monday, Tuesday, Nothing, Nothing, False, True), "XAis"))
        Dim average As DataTable = gd.getBPChartScatterAVGData1(GetData.ChartGroup.MTime, "en", Monday, Tuesday, Nothing, Nothing, False, True)
        ' Monday's reading now sits at 7 after the edit, and MR_Avg2 holds the diastolic averages.
        Assert.Equal({"7", "9"}, Column(average, "XAis"))
        Assert.Equal({"80", "90"}, Column(average, "MR_Avg2"))
    End Sub

    <Fact>
    Public Sub ThermometerReadingsAreListedEditedChartedAndSummedUp()
        Temperature(Monday.AddHours(8), 60, 36.5)
        Temperature(Tuesday.AddHours(20), 61, 37.5)
        ' A pressure reading at the same time must not show up in the thermometer list below.
        Pressure(Tuesday.AddHours(20), 120, 80, 70)
        Dim list As DataTable = gd.getThermoData(Monday, Tuesday, Nothing, Nothing, False, True)
        Assert.Equal({"37.5", "36.5"}, Column(list, "MR_Value1"))
        gd.EditThermoData(CInt(list.Rows(0)("MR_AutoID")), Para(Tuesday, Tuesday.AddHours(21), "evening"))
        Assert.Equal({"evening", ""}, Column(gd.getThermoReportData(Monday, Tuesday, Nothing, Nothing, False, True), "MR_Note"))

        Dim fever As DataRow = gd.getThermoReportSTData(Monday, Tuesday, Nothing, Nothing, False, True, 37, 0).Rows(0)
        ' Threshold 37 keeps only 37.5, so the count is 1 and the deviation is 0.
        Assert.Equal(New Object() {1L, 37.5, 37.5, 37.5, 0L}, fever.ItemArray)
        Dim band As DataTable = Nothing
        ' The culture is set on a separate thread so the test thread keeps its own. hu-HU uses a
        ' comma as its decimal separator, and the band must still count the 37.5 reading.
        Dim hungarian As New Threading.Thread(Sub()
                                                   Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("hu-HU")
                                                   band = gd.getThermoReportSTData(Monday, Tuesday, Nothing, Nothing, False, True, 37.6F, 36.6F)
                                               End Sub) With {.IsBackground = True}
        hungarian.Start()
        ' The timeout makes the test fail rather than hang.
        Assert.True(hungarian.Join(20000))
        Assert.Equal(1L, band.Rows(0)("VCOU"))
        Assert.Equal({"21"}, Column(gd.getThermoChartScatterData1(GetData.ChartGroup.MTime, "en", Tuesday, Tuesday, Nothing, Nothing, False, True), "XAis"))
        Dim average As DataTable = gd.getThermoChartScatterAVGData1(GetData.ChartGroup.MWeek, "en", Monday, Tuesday, Nothing, Nothing, False, True)
        Assert.Equal({"Monday", "Tuesday"}, Column(average, "XAis"))
        Assert.Equal({"36.5", "37.5"}, Column(average, "MR_Avg"))
    End Sub

    <Fact>
    Public Sub HourFilterKeepsWholeHoursFromStartThroughEnd()
        ' Both kinds of reading are stored at 7:59, 8:00, 10:59 and 11:00.
        For Each time As Date In {Monday.AddMinutes(479), Monday.AddHours(8), Monday.AddMinutes(659), Monday.AddHours(11)}
            Pressure(time, 120, 80, 70)
            Temperature(time, 60, 36.5)
        Next
        ' 525 minutes is 8:45 and 615 is 10:15. Only their hours count, so 8:00 and 10:59 are
        ' kept, and 7:59 and 11:00 are dropped.
        Dim from As Date = Monday.AddMinutes(525)
        Dim till As Date = Monday.AddMinutes(615)
        Assert.Equal(2, gd.getBPData(Monday, Monday, from, till, True, False).Rows.Count)
        Assert.Equal(2, gd.getThermoData(Monday, Monday, from, till, True, False).Rows.Count)
    End Sub
End Class
