''' <summary>
''' Checks GetData's blood glucose queries for user U1: storing readings, listing, editing and
''' deleting them, keeping QC readings apart, bounding lists by date and slot, summing readings up
''' with thresholds, and grouping them for charts. Download stores a reading as a meter download
''' does, with project code P1. AddGBData stores a typed reading without a code, so the two kinds
''' differ in rounding. xUnit builds a new instance for each test, so Fresh runs before every test,
''' and each test's counts assume only the readings that test adds.
''' </summary>
Public Class BloodGlucoseTests
    Private ReadOnly gd As New GetData("U1")
    ''' <summary>
    ''' VB date literals put the month first, so this one is a Monday; the weekday labels in the
    ''' chart test rely on that.
    ''' </summary>
    Private ReadOnly Monday As Date = #3/2/2026#

    Public Sub New()
        Fresh()
    End Sub

    ''' <summary>A reading as a download from a meter stores it, with the meter's project code.</summary>
    Private Sub Download(ByVal day As Date, ByVal hour As Integer, ByVal slot As Integer, ByVal value As Double, Optional ByVal bgType As Integer = 0)
        ' P1 is a non-empty project code, so getRoundStatus treats the reading as rounded for
        ' display; bgType 3 is how the QC test stores a control reading.
        gd.AddResult(Para("U1", day, day.AddHours(hour), slot, 1, value, 0, 0, bgType, "", Now, "P1"))
    End Sub

    <Fact>
    Public Sub ReadingsAreAddedListedEditedAndDeleted()
        Dim tuesday As Date = Monday.AddDays(1)
        gd.AddGBData("U1", Para(tuesday, tuesday.AddHours(9), 2, 130.6, "typed"))
        Download(Monday, 8, 1, 101)
        ' The match depends on the value as well as the time: the same user, date and time with
        ' 102 finds nothing.
        Assert.True(gd.ifExist(1, Para("U1", Monday, Monday.AddHours(8), 101)))
        Assert.False(gd.ifExist(1, Para("U1", Monday, Monday.AddHours(8), 102)))

        Dim list As DataTable = gd.getBGData(Monday, tuesday, 0, "en", False)
        ' Newest first: Tuesday's slot 2 reading comes before Monday's slot 1, and each row
        ' carries its slot's label.
        Assert.Equal({"After breakfast", "Before breakfast"}, Column(list, "LI_Context"))
        ' A typed reading keeps its decimal.
        Assert.Equal(130.6, CDbl(list.Rows(0)("MR_Value1")))
        Dim id As Integer = CInt(list.Rows(1)("MR_AutoID"))
        Assert.Equal("P1", gd.getMProjCode(id.ToString))

        gd.EditGBData(id, Para(Monday, Monday.AddHours(7), 3, "edited"))
        Dim report As DataTable = gd.getBGReportData(Monday, tuesday, 3, "en", False, False)
        Assert.Equal({"edited"}, Column(report, "MR_Note"))
        Assert.Equal({"P1"}, Column(report, "MR_MProjCode"))

        Assert.Equal(1, gd.delBGData(id))
        ' Once the row is deleted, its id has no project code, and that comes back as an empty
        ' string.
        Assert.Equal("", gd.getMProjCode(id.ToString))
        Assert.Equal({"130.6"}, Column(gd.getBGDataString(Monday, tuesday, 0, "en", True, False), "MR_Value1"))
    End Sub

    <Fact>
    Public Sub ListsKeepQCApartEndOnTheLastDayAndTakeSlotZeroAsAll()
        Dim lastDay As Date = Monday.AddDays(2)
        Download(Monday, 8, 1, 100)
        Download(Monday, 9, 2, 110, bgType:=3)
        Download(lastDay, 8, 2, 120)
        ' A date with a time part is after the last day's literal, as in Jet.
        gd.AddResult(Para("U1", lastDay.AddHours(10), lastDay.AddHours(10), 2, 1, 130, 0, 0, 0, "", Now, "P1"))

        ' The 130 stored on the last day at 10:00 is left out, and so is the QC reading 110, which
        ' only the QC lists return.
        Assert.Equal({"120", "100"}, Column(gd.getBGDataString(Monday, lastDay, 0, "en", False, False), "MR_Value1"))
        Assert.Equal({"110"}, Column(gd.getBGDataString(Monday, lastDay, 0, "en", False, True), "MR_Value1"))
        Assert.Equal({"110"}, Column(gd.getBGReportData(Monday, lastDay, 0, "en", False, True), "MR_Value1"))
        ' Slot 2 also holds 110, but that is QC, so only 120 remains.
        Assert.Equal({"120"}, Column(gd.getBGData(Monday, lastDay, 2, "en", False), "MR_Value1"))
        ' With the last argument True the count is 3: both measurements and the QC reading, still
        ' without the late 130.
        Assert.Equal(3, gd.getBGData(Monday, lastDay, 0, "en", True).Rows.Count)
    End Sub

    <Fact>
    Public Sub StatisticsRoundDownloadedReadingsAndSumThemUp()
        ' Even with no readings a row comes back, holding five Single zeros.
        Assert.Equal(New Object() {0F, 0F, 0F, 0F, 0F}, gd.getBGReportSTData(Monday, Monday, 0, False, 0, 0, False).Rows(0).ItemArray)
        Download(Monday, 8, 1, 100.4)
        ' The download 100.4 counts as 100, and a single value gives a deviation of 0.
        Assert.Equal(New Object() {1F, 100F, 100F, 100F, 0F}, gd.getBGReportSTData(Monday, Monday, 0, False, 0, 0, False).Rows(0).ItemArray)
        ' 120.5 rounds half up to 121.
        Download(Monday, 9, 1, 120.5)
        gd.AddGBData("U1", Para(Monday, Monday.AddHours(10), 1, 90.25, ""))
        ' 100, 121 and 90.25: mean 103.75, sample deviation 15.71.
        Assert.Equal(New Object() {3F, 103.8F, 121F, 90.25F, 15.7F}, gd.getBGReportSTData(Monday, Monday, 0, False, 0, 0, False, 0).Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub ThresholdsPickTheirBandWithinTwentyToSixHundred()
        For Each value As Double In {15, 70, 120, 180, 250, 700}
            Download(Monday, 8, 1, value)
        Next
        Dim byMode = Function(t1 As Integer, t2 As Integer, mode As Integer) gd.getBGReportSTData(Monday, Monday, 0, False, t1, t2, False, mode).Rows(0)("VCOU")
        ' Only 70, 120, 180 and 250 lie within 20 to 600, so mode 0 counts 4. Mode 1 counts values
        ' above 180 (250). Mode 2 counts 70 through 180 (70, 120, 180). Mode 3 counts values below
        ' 70, and none of those is in range.
        Assert.Equal(1F, byMode(180, 70, 1))
        Assert.Equal(3F, byMode(180, 70, 2))
        Assert.Equal(0F, byMode(180, 70, 3))
        Assert.Equal(4F, byMode(180, 70, 0))
        Dim byValue = Function(t1 As Integer, t2 As Integer) gd.getBGReportSTData(Monday, Monday, 0, False, t1, t2, False).Rows(0)("VCOU")
        ' Without a mode, a zero threshold drops that side. 180 alone counts only 250, 120 alone
        ' counts only 70, both give the band 70 to 180, and neither gives all 4.
        Assert.Equal(1F, byValue(180, 0))
        Assert.Equal(1F, byValue(0, 120))
        Assert.Equal(3F, byValue(180, 70))
        Assert.Equal(4F, byValue(0, 0))
    End Sub

    <Fact>
    Public Sub ChartsGroupReadingsByDateHourWeekdayAndSlot()
        Dim tuesday As Date = Monday.AddDays(1)
        Download(Monday, 8, 1, 100.4)
        gd.AddGBData("U1", Para(Monday, Monday.AddHours(8), 1, 101, ""))
        Download(tuesday, 9, 2, 200)
        Download(tuesday, 9, 2, 700)

        ' The scatter keeps all four readings, including 700.
        Assert.Equal({"Monday", "Monday", "Tuesday", "Tuesday"}, Column(gd.getBGChartScatterData(GetData.ChartGroup.MWeek, Monday, tuesday, "en"), "XAis"))
        Dim average As DataTable = gd.getBGChartScatterAVGData(GetData.ChartGroup.MSlot, Monday, tuesday, "en")
        Assert.Equal({"Before breakfast", "After breakfast"}, Column(average, "XAis"))
        ' (200 + 700) / 2 = 450, so this average counts the 700.
        Assert.Equal(450.0, average.Rows(1)("MR_Avg"))
        ' Only three points come back: the 700 reading is not among them.
        Assert.Equal({"8", "8", "9"}, Column(gd.getBGChartScatterData1(GetData.ChartGroup.MTime, Monday, tuesday, "en", 0, False, False), "XAis"))
        ' Per group, as the list shows the values: the download 100.4 as 100, the typed 101 as it is.
        Dim perDay As DataTable = gd.getBGChartScatterAVGData1(GetData.ChartGroup.MDate, Monday, tuesday, "en", 0, False, False)
        Assert.Equal({Monday.ToString, tuesday.ToString}, Column(perDay, "XAis"))
        ' Monday is (100 + 101) / 2 = 100.5, and Tuesday is 200 alone, without the 700.
        Assert.Equal({"100.5", "200"}, Column(perDay, "MR_Avg"))
    End Sub
End Class
