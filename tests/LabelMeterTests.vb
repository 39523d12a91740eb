''' <summary>
''' Checks GetData's lookups of language labels, meters and the live update path. Each test inserts
''' its own rows through Insert with @ placeholders, then reads them back through GetData and
''' compares the results with the rows it inserted.
''' </summary>
Public Class LabelMeterTests
    Private ReadOnly gd As New GetData

    Public Sub New()
        Fresh()
    End Sub

    <Fact>
    Public Sub LabelsAndListsComeInTheUsersLanguage()
        Dim label As String = "Insert into LanguageItem (LI_Type,LI_Language,LI_Cde,LI_Context) values (@LI_Type,@LI_Language,@LI_Cde,@LI_Context)"
        Insert(label, "TimeRange", "en", 0, "All day")
        Insert(label, "TimeRange", "en", 1, "Morning")
        Insert(label, "ShowType", "en", 1, "Table")
        Insert(label, "LanguageName", "en", 1, "English (UK)")
        Insert(label, "ThermoUnit", "en", 1, "°C")
        Insert(label, "ThermoUnit", "en", 2, "°F")

        ' Type 1 lists the all-slots entry first.
        Assert.Equal("All slots", gd.getSlotItem("en", 1).Rows(0)("LI_Context"))
        ' Type 2 leaves that entry out and gives the 7 slots alone.
        Assert.Equal(7, gd.getSlotItem("en", 2).Rows.Count)
        ' Range 2 returns only Morning; the All day entry, code 0, is left out.
        Assert.Equal({"Morning"}, Column(gd.getTimeRangeItem("en", 2), "LI_Context"))
        ' getLanguageItem lists code 2 before code 1, while getLanguageItem2 below lists them in
        ' ascending order.
        Assert.Equal({"°F", "°C"}, Column(gd.getLanguageItem("ThermoUnit", "en"), "LI_Context"))
        Assert.Equal({"°C", "°F"}, Column(gd.getLanguageItem2("ThermoUnit", "en"), "LI_Context"))
        ' Without arguments the language name comes back as English, not the inserted label, which
        ' needs the group and language.
        Assert.Equal({"English"}, Column(gd.getLanguageInfo(), "LanguageName"))
        Assert.Equal({"English (UK)"}, Column(gd.getLanguageInfo("LanguageName", "en"), "LanguageName"))
        Assert.Equal({"3"}, Column(gd.getCDE("en", "slot", "Before lunch"), "LI_Cde"))
        Assert.Equal({"Bedtime"}, Column(gd.getContext("en", "slot", 7), "LI_Context"))
        Assert.Equal("Table", gd.getShowType())
    End Sub

    <Fact>
    Public Sub MetersAreFoundByNameOrderAndID()
        Dim meter As String = "Insert into MeterInfo (MeterName,MeterID,OrderNo,Visible,IsHID,UserNo) values (@MeterName,@MeterID,@OrderNo,@Visible,@IsHID,@UserNo)"
        ' Columns in order: name, ID, order number, Visible, IsHID, user number.
        Insert(meter, "Meter A", "MA", 1, "1", True, 2)
        Insert(meter, "Meter B", "MB", 2, "0", False, 4)
        ' Meter B has Visible "0", so it is neither listed nor found by its order number, which
        ' gives an empty string.
        Assert.Equal({"Meter A"}, Column(gd.getMeterInfo(), "MeterName"))
        Assert.Equal("MA", gd.getMeterID("Meter A"))
        Assert.Equal("MA", gd.getMeterID(1))
        Assert.Equal("", gd.getMeterID(2))
        ' IsHID True gives a meter type of True.
        Assert.True(gd.getMeterType(1))
        Assert.Equal(2, gd.getMeterUserNo(1))
        Assert.Equal(2, gd.getMeterUserNo("MA"))
        Assert.Equal("Meter A", gd.getMeterName(1))
    End Sub

    <Fact>
    Public Sub LiveUpdateReadsTheFirstRemotePath()
        Insert("Insert into LiveUpdate (UP_RemotePath) values (@UP_RemotePath)", "http://localhost/first/")
        Insert("Insert into LiveUpdate (UP_RemotePath) values (@UP_RemotePath)", "http://localhost/second/")
        ' With two rows, the path inserted first is returned.
        Assert.Equal("http://localhost/first/", gd.GetLiveUpdateRemotePath())
    End Sub
End Class
