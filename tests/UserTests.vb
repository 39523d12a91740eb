''' <summary>
''' Tests GetData's profile and system-setting calls against a database that the constructor
''' deletes, so GetData rebuilds it before each test. xunit builds a new instance for each Fact, so
''' every test starts from an empty profile list. Values are bound by position through Para, so the
''' order of values, not their names, decides which column each fills. Each test writes through
''' GetData and then reads the rows back to check them.
''' </summary>
Public Class UserTests
    Private ReadOnly gd As New GetData

    Public Sub New()
        ' Without this, rows written by earlier tests would still be in the file.
        Fresh()
    End Sub

    ''' <summary>AddUser's 25 values: id, name, birthday, sex, heights, weight, BG targets, seven slot times, BP and thermo targets.</summary>
    Private Function Profile(ByVal userId As String, ByVal name As String) As OleDb.OleDbParameterCollection
        ' Each value binds by position, so inserting or dropping one shifts every later column.
        Return Para(userId, name, #1/2/1980#, 1, 170, 0, 0, 65, 180, 0, 70, 0, "07:00", "09:00", "11:00", "13:00", "17:00", "19:00", "22:00", 140, 90, 90, 60, 37.5, 35.5)
    End Function

    <Fact>
    Public Sub ProfilesAreAddedListedEditedAndDeleted()
        ' This is true only while no profile exists, and it turns false once the first AddUser
        ' runs.
        Assert.True(gd.ifFirstLogin())
        Assert.False(gd.ifUserIDExist("U1"))
        gd.AddUser(Profile("U2", "Zoe"))
        gd.AddUser(Profile("U1", "Adam"))
        Assert.False(gd.ifFirstLogin())
        Assert.Equal(2S, gd.getUserNum())
        ' Zoe was added before Adam, yet both lists come back in name and ID order, not insertion
        ' order.
        Assert.Equal({"Adam", "Zoe"}, Column(gd.getUserName(), "UP_Name"))
        Assert.Equal({"U1", "U2"}, Column(gd.getUserID(), "UP_UserID"))
        Assert.Equal("U2", gd.getUserID("Zoe"))
        ' The padded name still matches, so surrounding spaces are ignored.
        Assert.True(gd.ifUserNameExist(" Zoe "))
        Assert.True(gd.ifUserIDExist("U1"))
        ' This returns true for the taken U1 and false for the free U3.
        Assert.True(gd.CheckNewUserID("U1"))
        Assert.False(gd.CheckNewUserID("U3"))

        ' EditUser takes the thermo targets right after UP_TargetL1, and UP_AutoID last.
        Dim autoId As Object = gd.getUserDataTable("U1").Rows(0)("UP_AutoID")
        gd.EditUser(Para("U1", "Adam B", #1/2/1980#, 1, 170, 0, 0, 66, 160, 0, 80, 0, 38, 36, "07:00", "09:00", "11:00", "13:00", "17:00", "19:00", "22:00", 140, 90, 90, 60, autoId))
        Dim target As DataRow = gd.getTarget("U1").Rows(0)
        ' 160 replaced 180 and 38 replaced 37.5, so the reordered positions landed where intended.
        Assert.Equal(160.0, target("UP_TargetU"))
        Assert.Equal(38.0, target("UP_ThermoTargetU"))
        Assert.Equal(140.0, target("UP_Sys_TargetU"))
        Assert.Equal("Adam B", gd.getUserDataTable("U1").Rows(0)("UP_Name"))

        ' This takes a name rather than an ID and returns one removed row.
        Assert.Equal(1, gd.DeleteUsers("Zoe"))
        Assert.Equal(1S, gd.getUserNum())
        Assert.False(gd.ifUserIDExist("U2"))
    End Sub

    <Fact>
    Public Sub RenameCheckLetsAProfileKeepItsOwnName()
        gd.AddUser(Profile("U1", "Adam"))
        gd.AddUser(Profile("U2", "Zoe"))
        Dim adam As Integer = CInt(gd.getUserDataTable("U1").Rows(0)("UP_AutoID"))
        ' The row with Adam's AutoID is skipped, so keeping his own name is no clash, Zoe's name
        ' is, and the unused Eve is not.
        Assert.False(gd.ifUserIDExist2(adam, "Adam"))
        Assert.True(gd.ifUserIDExist2(adam, "Zoe"))
        Assert.False(gd.ifUserIDExist2(adam, "Eve"))
    End Sub

    <Fact>
    Public Sub SystemSettingsAreStoredEditedAndJoinedToTheMeter()
        Dim meter As String = "Insert into MeterInfo (MeterName,MeterID,OrderNo,Visible,IsHID,UserNo) values (@MeterName,@MeterID,@OrderNo,@Visible,@IsHID,@UserNo)"
        Insert(meter, "Meter A", "MA", 1, "1", False, 2)
        Insert(meter, "Meter B", "MB", 2, "1", True, 4)
        ' US_UserID, US_Lang, US_BGUnit, US_Meter, US_UserNo, US_COM, US_BPUnit, US_HeightUnit, US_WeightUnit, US_ThermoUnit
        gd.AddUserSystemSet(Para("U1", 1, 1, 1, 1, "COM1", 1, 1, 1, 1))
        Assert.Equal("MA", gd.getUSSMeterName("U1"))
        ' The user ID comes last here, after the meter, COM port and user number.
        gd.EditUSSMeter(Para(2, "COM3", 3, "U1"))
        Assert.Equal("MB", gd.getUSSMeterName("U1"))
        Dim userNo As DataRow = gd.GetUserNo("U1").Rows(0)
        Assert.Equal(3, userNo("US_UserNo"))
        ' The 3 comes from the settings row and the 4 from Meter B's row.
        Assert.Equal(4, userNo("UserNo"))

        ' Bound by position: the value in the place of @US_EARUnit is the thermo unit.
        Dim settings As DataRow = gd.getUserSystemSetTable("U1").Rows(0)
        gd.EditUserSystemSet(Para("U1", 1, 2, 2, 3, "COM3", 2, 5, 6, 7, settings("US_AutoID")))
        settings = gd.getUserSystemSetTable("U1").Rows(0)
        Assert.Equal(5, settings("US_ThermoUnit"))
        Assert.Equal(6, settings("US_HeightUnit"))
        Assert.Equal(7, settings("US_WeightUnit"))
        Assert.Equal("COM3", settings("US_COM"))
    End Sub
End Class
