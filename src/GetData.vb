' Reads and writes the measurement, user profile, user settings, meter and label tables of an
' OleDb database, mostly on behalf of one user at a time. Each method that touches the database
' creates its own DBAccess_OleDB on the DataDb path, builds SQL text and passes it to
' GetDataTable, ExecuteCmd, ExecuteCmdPar or ExecuteScalar. Text inputs are written into quoted
' literals with apostrophes doubled, dates go through GT into #...# literals, and values to store
' arrive as an OleDbParameterCollection. The MResult queries filter on the UserID field set by the
' one-argument constructor, while lookups that take their own user ID argument do not use it. Most
' methods catch errors, show the message in a box and return Nothing, 0, "" or False, so callers
' must test for those results. BG statistics and per-group BG averages are computed in code after
' each value passes through chFormValue_BG, whereas the BP and thermometer ones are aggregated in
' SQL.
Imports System.Data.OleDb
Imports System.IO.StreamReader
Imports System.Text
''' <summary>
''' Keeps no connection between calls: the only state is the user ID and the database path, so one
''' instance can serve any number of calls in any order.
''' </summary>
Public Class GetData
    ''' <summary>
    ''' User whose MResult rows the measurement, chart and statistics queries read; it is assigned
    ''' only by the one-argument constructor and never changed afterwards.
    ''' </summary>
    Dim UserID As String
    ''' <summary>
    ''' Relative path handed to every DBAccess_OleDB created in this class, so all methods work on
    ''' the same database.
    ''' </summary>
    Dim DataDb As String = "TeldalorData\Result.teldalor"
    ''' <summary>
    ''' Binds the instance to one user; every MResult query below that does not take its own user ID
    ''' argument filters on this value.
    ''' </summary>
    Public Sub New(ByVal DataUser As String)
        UserID = DataUser
    End Sub
    ''' <summary>
    ''' Leaves UserID unset, which suits the user, meter, label and settings methods that take their
    ''' own arguments; the methods that read the UserID field expect the other constructor.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Removes every UserProfile row whose UP_Name equals UserName exactly, so all profiles sharing
    ''' that name go together. Returns 1 whenever the command runs without an exception, even if no
    ''' row matched, and 0 after showing the error.
    ''' </summary>
    Public Function DeleteUsers(ByVal UserName As String) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            ' Doubling each apostrophe keeps the text inside the quoted literal: a name a'b is
            ' written as 'a''b', which the database reads back as a'b. The same pattern guards
            ' every text value inlined in this class.
            Dim strSelect As String = "Delete from UserProfile where UP_Name = '" & Replace(UserName, "'", "''") & "'"
            cnn.ExecuteCmd(strSelect)
            Return 1
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the user's MResult rows with MR_Type 1, excluding MR_BGType 3, each paired with its
    ''' slot label in Lang, newest first. ifAll skips the date filter and slot 0 skips the slot
    ''' filter; MR_Value1 comes back as Single through CSng. On error the message is shown and
    ''' Nothing is returned, so callers must test for it.
    ''' </summary>
    Public Function getBGData(ByVal strDate As Date, ByVal endDate As Date, ByVal slot As Int16, ByVal Lang As String, ByVal ifAll As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            ' The comma join with MR_Slot = LI_Cde acts as an inner join: a reading whose slot has
            ' no 'slot' label in Lang is left out, and two labels with the same code and language
            ' would return the reading twice.
            Dim strSelect As String = "select MR_AutoID,MR_Date,MR_Time,MR_Slot,CSng(MR_Value1) as MR_Value1,LI_Context,MR_Note " & _
                   "   from MResult,LanguageItem " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "      and MR_Type = 1 " & _
                   " and MR_BGType <> 3 " & _
                   "   and  LI_Type = 'slot' " & _
                   "   and LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                   "      and MR_Slot =  LI_Cde  "
            ' Both bounds come from GT on the date part only and use >= and <=, so for date-only
            ' MR_Date values the range is inclusive at both ends: the 1st to the 7th of a month
            ' keeps all seven days.
            If ifAll = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & " #"
            End If
            ' Zero means every slot; any other value keeps only that slot code, written into the
            ' SQL as a plain integer.
            If slot <> 0 Then
                strSelect += " and MR_Slot =" & slot
            End If
            ' Sorting by date and then time, both descending, puts the latest reading first.
            strSelect += " Order by MR_Date Desc,MR_Time Desc"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same rows as getBGData plus MR_MProjCode, but MR_Value1 is returned as text through cstr,
    ''' and bShow_QC chooses between rows with MR_BGType 3 and all other rows instead of always
    ''' excluding 3.
    ''' </summary>
    Public Function getBGDataString(ByVal strDate As Date, ByVal endDate As Date, ByVal slot As Int16, ByVal Lang As String, ByVal ifAll As Boolean, ByVal bShow_QC As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)

            Dim sSql As String
            ' The two branches differ only in MR_BGType = 3 versus <> 3, so the result sets for
            ' true and false never share a row.
            If bShow_QC Then
                sSql = "select MR_AutoID,MR_Date,MR_Time,MR_Slot,cstr(MR_Value1) as MR_Value1 ,LI_Context,MR_Note,MR_MProjCode " & "   from MResult,LanguageItem " & " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & "      and MR_Type = 1 " & " and MR_BGType = 3 " & "   and  LI_Type = 'slot' " & "   and LI_Language = '" & Replace(Lang, "'", "''") & "' " & "      and MR_Slot =  LI_Cde  "
            Else
                sSql = "select MR_AutoID,MR_Date,MR_Time,MR_Slot,cstr(MR_Value1) as MR_Value1 ,LI_Context,MR_Note,MR_MProjCode " & "   from MResult,LanguageItem " & " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & "      and MR_Type = 1 " & " and MR_BGType <> 3 " & "   and  LI_Type = 'slot' " & "   and LI_Language = '" & Replace(Lang, "'", "''") & "' " & "      and MR_Slot =  LI_Cde  "
            End If


            If ifAll = False Then
                sSql += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & " #"
            End If
            If slot <> 0 Then
                sSql += " and MR_Slot =" & slot
            End If
            sSql += " Order by MR_Date Desc,MR_Time Desc"
            dt = cnn.GetDataTable(sSql)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the user's MR_Type 2 rows with three values and the note, newest first; MR_Value1
    ''' and MR_Value2 are cast to Single while MR_Value3 is left as stored. The date and hour
    ''' filters are independent, so either can be switched off alone.
    ''' </summary>
    Public Function getBPData(ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select MR_AutoID,MR_UserID,MR_Date,MR_Time,CSng(MR_Value1) as MR_Value1,CSng(MR_Value2) as MR_Value2,MR_Value3,MR_Note " & _
                   "   from MResult " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "      and MR_Type = 2 "
            If ifAllDate = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If ifAllTime = False Then
                ' Only the hour parts of strTime and endTime are used and both ends are inclusive:
                ' 08:30 to 10:15 keeps readings from 08:00 through 10:59. The test does not wrap
                ' past midnight, so a start hour later than the end hour matches no row.
                strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
            End If
            strSelect += " Order by MR_Date Desc,MR_Time Desc"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the user's rows whose MR_Type is 60 or 61, with the value as Single and the note,
    ''' newest first, filtered by the same date and hour rules as getBPData.
    ''' </summary>
    Public Function getThermoData(ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            ' MR_Type is not in the select list, so rows of the two type codes appear together
            ' with nothing in the output to tell them apart.
            Dim strSelect As String = "select MR_AutoID,MR_UserID,MR_Date,MR_Time,CSng(MR_Value1) as MR_Value1,MR_Note " & _
                   "   from MResult " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "      and (MR_Type = 60 or MR_Type=61) "
            If ifAllDate = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If ifAllTime = False Then
                strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
            End If
            strSelect += " Order by MR_Date Desc,MR_Time Desc"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same filter and order as getThermoData but without MR_AutoID and MR_UserID, returning only
    ''' date, time, value and note.
    ''' </summary>
    Public Function getThermoReportData(ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select MR_Date,MR_Time,CSng(MR_Value1) as MR_Value1,MR_Note " & _
                   "   from MResult " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "      and (MR_Type = 60 or MR_Type=61) "
            If ifAllDate = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If ifAllTime = False Then
                strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
            End If
            strSelect += " Order by MR_Date Desc,MR_Time Desc"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns a single row of count, average, maximum, minimum and standard deviation of MR_Value1
    ''' over the user's type 60 and 61 rows, aggregated in SQL after the date, hour and T1/T2
    ''' threshold filters.
    ''' </summary>
    Public Function getThermoReportSTData(ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean, ByVal T1 As Single, ByVal T2 As Single) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""
            ' Each IIF(IsNull(...),0,...) turns the null an aggregate gives over no rows into 0,
            ' so an empty selection still yields one row with VCOU 0 and zeros elsewhere; StDev is
            ' also null for a single row, so one reading reports VSD 0.
            strSelect = "select count(*) as VCOU, " & _
                          "       IIF(IsNull(Avg(MR_Value1)),0,Avg(MR_Value1)) as VAVG, " & _
                          "       IIF(IsNull(Max(MR_Value1)),0,Max(MR_Value1)) as VMAX, " & _
                          "       IIF(IsNull(Min(MR_Value1)),0,Min(MR_Value1)) as VMIN, " & _
                          "       IIF(IsNull(StDev(MR_Value1)),0,StDev(MR_Value1)) as VSD " & _
                          "   from MResult " & _
                          " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                          "      and (MR_Type = 60 or MR_Type=61) "
            If ifAllDate = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If ifAllTime = False Then
                strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
            End If
            ' Same threshold rule as the BG statistics: T1 alone keeps values above it, T2 alone
            ' keeps values below it, and both keep T2 through T1 inclusive.
            ' Str writes the Single with a period whatever the culture, as SQL needs.
            If T1 <> 0 AndAlso T2 = 0 Then
                strSelect += " and MR_Value1 > " & Str(T1)
            ElseIf T1 = 0 AndAlso T2 <> 0 Then
                strSelect += " and MR_Value1 < " & Str(T2)
            ElseIf T1 <> 0 AndAlso T2 <> 0 Then
                strSelect += " and MR_Value1 <= " & Str(T1) & " and MR_Value1 >= " & Str(T2)
            End If

            ' No Order By is added because an aggregate query without Group By returns exactly one
            ' row.
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes one MResult row by its MR_AutoID, whatever its MR_Type; the Int32 argument is
    ''' written into the SQL as digits.
    ''' </summary>
    Public Function delBGData(ByVal delID As Int32) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "delete from MResult where MR_AutoID = " & delID
            ' Returns the number of rows deleted, or 0 after an error message.
            Return cnn.ExecuteCmd(strSelect)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Inserts one reading with MR_Type fixed at 1 for the given user; MR_BGType and MR_MProjCode
    ''' are not among the columns written. The user ID is inlined as a quoted literal and the upload
    ''' time as Date.Now text, while date, time, slot, value and note come from Para.
    ''' </summary>
    Public Function AddGBData(ByVal MR_UserID As String, ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            ' OleDb binds parameters by position rather than by name, so Para needs its entries in
            ' the order @MR_Date, @MR_Time, @MR_Slot, @MR_Value1, @MR_Note.
            Dim sql As String = "Insert into MResult " & _
                                "        (MR_UserID,MR_Date,MR_Time,MR_Slot,MR_Type,MR_Value1,MR_Note,MR_UploadDate) " & _
                                "values ('" & Replace(MR_UserID, "'", "''") & "',@MR_Date,@MR_Time,@MR_Slot,1,@MR_Value1,@MR_Note,'" & Date.Now & "') "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Inserts a reading whose user, type and three values all come from Para, in placeholder
    ''' order: user, date, time, type, the three values, then note; the upload time is Date.Now text
    ''' as in AddGBData.
    ''' </summary>
    Public Function AddBPData(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Insert into MResult " & _
                                "        (MR_UserID,MR_Date,MR_Time,MR_Type,MR_Value1,MR_Value2,MR_Value3,MR_Note,MR_UploadDate) " & _
                                "values (@MR_UserID,@MR_Date,@MR_Time,@MR_Type,@MR_Value1,@MR_Value2,@MR_Value3,@MR_Note,'" & Date.Now & "') "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    Public Function EditBPData(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Update MResult " & _
                                "   Set MR_UserID = @MR_UserID, " & _
                                "       MR_Date   = @MR_Date, " & _
                                "       MR_Time   = @MR_Time, " & _
                                "       MR_Note   = @MR_Note " & _
                                "   Where MR_AutoID = @MR_AutoID"
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Updates date, time, slot and note of one row; the row key is inlined from autoid, so Para
    ''' holds exactly four entries in that order. Value and type are not touched.
    ''' </summary>
    Public Function EditGBData(ByVal autoid As Int32, ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Update MResult " & _
                                "   Set MR_Date = @MR_Date, MR_Time = @MR_Time, " & _
                                "      MR_Slot = @MR_Slot, MR_Note = @MR_Note " & _
                                " Where MR_AutoID = " & autoid
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Like EditGBData without the slot: Para supplies date, time and note in that order, and
    ''' autoid picks the row.
    ''' </summary>
    Public Function EditThermoData(ByVal autoid As Int32, ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Update MResult " & _
                                "   Set MR_Date = @MR_Date, MR_Time = @MR_Time, " & _
                                "     MR_Note = @MR_Note " & _
                                " Where MR_AutoID = " & autoid
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Lists slot codes and their labels in lang, ascending by code. CBType 2 drops code 0, the
    ''' value the BG queries treat as no slot filter; any other CBType keeps it.
    ''' </summary>
    Public Function getSlotItem(ByVal lang As String, ByVal CBType As Integer) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select LI_Cde, LI_Context from LanguageItem " & _
                   " where LI_Type =  'slot' " & _
                   " and LI_Language = '" & Replace(lang, "'", "''") & "'"
            If CBType = 2 Then
                strSelect += " and LI_Cde <> 0"
            End If
            strSelect += " order by LI_Cde"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as getSlotItem for LI_Type 'TimeRange', including the CBType 2 rule that removes code
    ''' 0.
    ''' </summary>
    Public Function getTimeRangeItem(ByVal lang As String, ByVal CBType As Integer) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select LI_Cde, LI_Context from LanguageItem " & _
                   " where LI_Type =  'TimeRange' " & _
                   " and LI_Language = '" & Replace(lang, "'", "''") & "'"
            If CBType = 2 Then
                strSelect += " and LI_Cde <> 0"
            End If
            strSelect += " order by LI_Cde"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns code and label pairs of one LI_Type in one language. Most types come ascending by
    ''' code, but BGUnit in language 'hu' and the HeightUnit, WeightUnit and ThermoUnit types in
    ''' every language come descending, which changes which entry is first.
    ''' </summary>
    Public Function getLanguageItem(ByVal LIType As String, ByVal Lang As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select LI_Cde, LI_Context from LanguageItem " & _
                " where LI_Type = '" & Replace(LIType, "'", "''") & "' " & _
                "  And LI_Language = '" & Replace(Lang, "'", "''") & "' "
            ' The tests compare the exact strings given, so any other spelling of these type or
            ' language names falls through to ascending order.
            If LIType = "BGUnit" AndAlso Lang = "hu" Then
                strSelect += " order by LI_Cde desc"
            ElseIf LIType = "HeightUnit" OrElse LIType = "WeightUnit" OrElse LIType = "ThermoUnit" Then
                strSelect += " order by LI_Cde desc"
            Else
                strSelect += " order by LI_Cde "
            End If
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same query as getLanguageItem but always ascending by code, whatever the type or language.
    ''' </summary>
    Public Function getLanguageItem2(ByVal LIType As String, ByVal Lang As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select LI_Cde, LI_Context from LanguageItem " & _
                " where LI_Type = '" & Replace(LIType, "'", "''") & "' " & _
                "  And LI_Language = '" & Replace(Lang, "'", "''") & "'"
            strSelect += " order by LI_Cde"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists the visible languages in OrderNo order; Visible is compared with the text '1', not a
    ''' number or Boolean.
    ''' </summary>
    Public Function getLanguageInfo() As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select LanguageName,LI_Cde from LanguageName where Visible='1' order by OrderNo"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the visible languages with names taken from LanguageItem in Lang under LIType,
    ''' keeping LanguageName's code and OrderNo order. A language with no label of that type in Lang
    ''' is dropped by the inner join.
    ''' </summary>
    Public Function getLanguageInfo(ByVal LIType As String, ByVal Lang As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select LanguageItem.Li_context as LanguageName, " & _
                        "LanguageName.li_cde as LI_Cde " & _
                        "from LanguageName ,LanguageItem  " & _
                        "where LanguageName.Li_cde=LanguageItem.Li_cde  " & _
                        "and LanguageItem.Li_Type='" & Replace(LIType, "'", "''") & "'" & _
                        " and  LanguageItem.Li_language= '" & Replace(Lang, "'", "''") & "' " & _
                        "and LanguageName.visible='1' " & _
                        "order by OrderNo"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Visible meters in OrderNo order, with name, ID and order number.
    ''' </summary>
    Public Function getMeterInfo() As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select MeterName,MeterID,OrderNo from MeterInfo where Visible='1' order by OrderNo"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the MeterID of the first visible meter with that name, or "" when none matches.
    ''' GetString needs a non-null text value; anything else throws, and the catch turns that into a
    ''' message and "".
    ''' </summary>
    Public Function getMeterID(ByVal MeterName As String) As String
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select MeterID from MeterInfo where Visible = '1' and MeterName='" & Replace(MeterName, "'", "''") & "'"
            Dim dr As OleDb.OleDbDataReader
            dr = cnn.ExecuteCmdPar(strSelect)
            Dim MeterID As String = ""
            If dr.Read = True Then
                MeterID = dr.GetString(0)
            End If
            dr.Close()
            Return MeterID
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Same lookup keyed by OrderNo, the number that UserSystemSet.US_Meter is joined against in
    ''' getUSSMeterName and GetUserNo.
    ''' </summary>
    Public Function getMeterID(ByVal OrderNo As Integer) As String
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select MeterID from MeterInfo where Visible = '1' and OrderNo=" & OrderNo
            Dim dr As OleDb.OleDbDataReader
            dr = cnn.ExecuteCmdPar(strSelect)
            Dim MeterID As String = ""
            If dr.Read = True Then
                MeterID = dr.GetString(0)
            End If
            dr.Close()
            Return MeterID
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads IsHID of the visible meter with that OrderNo; the result is False when no row matches,
    ''' when the value is null or not Boolean so GetBoolean throws, or on any other error.
    ''' </summary>
    Public Function getMeterType(ByVal OrderNo As Integer) As Boolean
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select IsHID from MeterInfo where Visible = '1' and OrderNo=" & OrderNo
            Dim dr As OleDb.OleDbDataReader
            Dim Meter_IsHID As Boolean = False
            dr = cnn.ExecuteCmdPar(strSelect)
            If dr.Read = True Then
                Meter_IsHID = dr.GetBoolean(0)
            End If
            dr.Close()
            Return Meter_IsHID
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns UserNo of the visible meter at that OrderNo, or 0 when there is none.
    ''' Convert.ToInt32 accepts numeric or numeric-text values, but a null UserNo throws and also
    ''' ends as 0 through the catch.
    ''' </summary>
    Public Function getMeterUserNo(ByVal OrderNo As Integer) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select UserNo from MeterInfo where Visible = '1' and OrderNo=" & OrderNo
            Dim dr As OleDb.OleDbDataReader
            Dim UserNo As Integer = 0
            dr = cnn.ExecuteCmdPar(strSelect)
            If dr.Read = True Then
                UserNo = Convert.ToInt32(dr.GetValue(0))
            End If
            dr.Close()
            Return UserNo
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same result as the OrderNo overload, keyed by the MeterID text instead.
    ''' </summary>
    Public Function getMeterUserNo(ByVal MeterID As String) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select UserNo from MeterInfo where Visible = '1' and MeterID='" & Replace(MeterID, "'", "''") & "'"
            Dim dr As OleDb.OleDbDataReader
            Dim UserNo As Integer = 0
            dr = cnn.ExecuteCmdPar(strSelect)
            If dr.Read = True Then
                UserNo = Convert.ToInt32(dr.GetValue(0))
            End If
            dr.Close()
            Return UserNo
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Name of the visible meter with that OrderNo, or "" when none matches.
    ''' </summary>
    Public Function getMeterName(ByVal OrderNo As Integer) As String
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select MeterName from MeterInfo where Visible = '1' and OrderNo=" & OrderNo
            Dim dr As OleDb.OleDbDataReader
            dr = cnn.ExecuteCmdPar(strSelect)
            Dim MeterName As String = ""
            If dr.Read = True Then
                MeterName = dr.GetString(0)
            End If
            dr.Close()
            Return MeterName
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Follows the user's settings row to its meter: US_Meter is matched against MeterInfo.OrderNo
    ''' and that meter's MeterID column is returned, or "" when the user has no settings row or no
    ''' meter matches. Unlike the other meter lookups, Visible is not checked. The UserID argument
    ''' shadows the field, so this works on an instance made with either constructor.
    ''' </summary>
    Public Function getUSSMeterName(ByVal UserID As String) As String
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select MeterID from MeterInfo M, UserSystemSet U where M.OrderNO=U.US_Meter and U.US_UserID='" & Replace(UserID, "'", "''") & "'"
            Dim dr As OleDb.OleDbDataReader
            dr = cnn.ExecuteCmdPar(strSelect)
            Dim meterid As String = ""
            If dr.Read = True Then
                meterid = dr.GetString(0)
            End If
            dr.Close()
            Return meterid
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the 'ShowType' label with code 1 in language 'en' only, whatever language the caller
    ''' uses; "" when absent.
    ''' </summary>
    Public Function getShowType() As String
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "Select LI_Context from LanguageItem where LI_Type='ShowType' and LI_Cde=1 and LI_Language='en' "
            Dim dr As OleDb.OleDbDataReader
            dr = cnn.ExecuteCmdPar(strSelect)
            Dim ShowType As String = ""
            If dr.Read = True Then
                ShowType = dr.GetString(0)
            End If
            dr.Close()
            Return ShowType
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns points for a BG chart: each MR_Type 1 reading except MR_BGType 3 between the two
    ''' dates, plus an XAis column holding the group key. MDate keys by date, MTime by hour 0 to 23,
    ''' MWeek by weekday label in Lang and MSlot by slot label in Lang. There is no ifAll switch, so
    ''' the date range always applies.
    ''' </summary>
    Public Function getBGChartScatterData(ByVal GroupStr As ChartGroup, ByVal strDate As Date, ByVal endDate As Date, ByVal Lang As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""

            Select Case GroupStr
                Case ChartGroup.MDate
                    strSelect = "Select MR_Date as XAis,MR_Date,MR_Time,MR_Value1 " & _
                                "  From MResult Where MR_Type = 1 " & _
                                " and MR_BGType <> 3 " & _
                                "   And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                " Order By MR_Date,MR_Time"
                ' Order By starts with Hour(MR_Time), so points of the same hour are contiguous
                ' across all days.
                Case ChartGroup.MTime
                    strSelect = "Select Hour(MR_Time) as XAis,MR_Date,MR_Time,MR_Value1 " & _
                                "  From MResult Where MR_Type = 1" & _
                                " and MR_BGType <> 3 " & _
                                "   And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                " Order By Hour(MR_Time),MR_Date,MR_Time"
                ' Access WeekDay returns 1 for Sunday through 7 for Saturday by default, so the
                ' 'WeekDayName' labels are matched under codes 1 to 7; a day whose code has no
                ' label in Lang drops out of the join.
                Case ChartGroup.MWeek
                    strSelect = "Select LI_Context as XAis,MR_Date,MR_Time,MR_Value1 " & _
                                "  From MResult,LanguageItem Where MR_Type = 1" & _
                                " and MR_BGType <> 3 " & _
                                "   And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                "   And LI_Type = 'WeekDayName' " & _
                                "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                                "  And WeekDay(MR_Date) = LI_Cde " & _
                                "Order By WeekDay(MR_Date),MR_Date,MR_Time"
                ' Ordering by MR_Slot rather than the label keeps slots in code order whatever
                ' alphabetical order their labels have in Lang.
                Case ChartGroup.MSlot
                    strSelect = "Select LI_Context as XAis,MR_Date,MR_Time,MR_Value1 " & _
                                "  From MResult,LanguageItem Where MR_Type = 1" & _
                                " and MR_BGType <> 3 " & _
                                "   And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                "   And LI_Type = 'slot' " & _
                                "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                                "  And MR_Slot = LI_Cde " & _
                                "Order By MR_Slot,MR_Date,MR_Time"
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns one SQL average of MR_Value1 per group, with the same groups, filters and XAis alias
    ''' as getBGChartScatterData, so the two tables can be matched on XAis. The MDate and MTime
    ''' cases have no Order By, leaving row order to the database.
    ''' </summary>
    Public Function getBGChartScatterAVGData(ByVal GroupStr As ChartGroup, ByVal strDate As Date, ByVal endDate As Date, ByVal Lang As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""

            Select Case GroupStr
                Case ChartGroup.MDate
                    strSelect = "Select MR_Date as XAis,AVG(MR_Value1) as MR_Avg " & _
                                "  From MResult Where MR_Type = 1" & _
                                " and MR_BGType <> 3 " & _
                                "  And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                " Group By MR_Date "
                Case ChartGroup.MTime
                    strSelect = "Select Hour(MR_Time) as XAis,AVG(MR_Value1) as MR_Avg " & _
                                "  From MResult Where MR_Type = 1" & _
                                " and MR_BGType <> 3 " & _
                                "   And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                " Group By Hour(MR_Time)"
                ' WeekDay(MR_Date) is listed in Group By so that Order By may use it; grouping by
                ' the label alone would not allow sorting from Sunday to Saturday.
                Case ChartGroup.MWeek
                    strSelect = "Select LI_Context as XAis,AVG(MR_Value1) as MR_Avg " & _
                                "  From MResult,LanguageItem Where MR_Type = 1" & _
                                " and MR_BGType <> 3 " & _
                                "  And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                "   And LI_Type = 'WeekDayName' " & _
                                "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                                "  And WeekDay(MR_Date) = LI_Cde " & _
                                "Group By LI_Context,WeekDay(MR_Date) " & _
                                " Order By WeekDay(MR_Date)"
                ' MR_Slot is grouped alongside LI_Context for the same reason, so the averages
                ' come out in slot code order.
                Case ChartGroup.MSlot
                    strSelect = "Select LI_Context as XAis,AVG(MR_Value1) as MR_Avg " & _
                                "  From MResult,LanguageItem Where MR_Type = 1" & _
                                " and MR_BGType <> 3 " & _
                                "   And MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Date >= #" & GT(strDate.Date) & "#  " & _
                                "  And MR_Date <= #" & GT(endDate.Date) & "# " & _
                                "   And LI_Type = 'slot' " & _
                                "    And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                                "  And MR_Slot = LI_Cde " & _
                                "Group By LI_Context,MR_Slot Order By MR_Slot"
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reverse of getContext: returns the code or codes whose label in Lang under LIType equals
    ''' Context exactly; the table is empty when nothing matches and has several rows when the label
    ''' repeats.
    ''' </summary>
    Public Function getCDE(ByVal Lang As String, ByVal LIType As String, ByVal Context As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select LI_Cde  " & _
                "  from LanguageItem " & _
                " where LI_Type = '" & Replace(LIType, "'", "''") & "' " & _
                "      and LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                "      and LI_Context = '" & Replace(Context, "'", "''") & "'"

            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the label or labels stored for one code of one type and language; the table is empty
    ''' for an unknown code.
    ''' </summary>
    Public Function getContext(ByVal Lang As String, ByVal LIType As String, ByVal Cde As Integer) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select LI_Context  " & _
                "  from LanguageItem " & _
                " where LI_Type =   '" & Replace(LIType, "'", "''") & "' " & _
                "      and LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                "      and LI_Cde = " & Cde
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Report version of getBGDataString with the same filters and order, MR_Value1 as stored
    ''' instead of converted, and without MR_AutoID.
    ''' </summary>
    Public Function getBGReportData(ByVal strDate As Date, ByVal endDate As Date, ByVal slot As Int16, ByVal Lang As String, ByVal ifAll As Boolean, ByVal bShow_QC As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String
            If bShow_QC Then
                strSelect = "select MR_Date,MR_Time,MR_Slot,MR_Value1,LI_Context,MR_Note,MR_MProjCode " & "   from MResult,LanguageItem " & " where MR_UserID =     '" & Replace(UserID, "'", "''") & "'" & " and MR_Type = 1" & " and MR_BGType = 3 " & "       and  LI_Type =  'slot' " & "     and LI_Language =  '" & Replace(Lang, "'", "''") & "' " & "      and MR_Slot = LI_Cde"
            Else
                strSelect = "select MR_Date,MR_Time,MR_Slot,MR_Value1,LI_Context,MR_Note,MR_MProjCode " & "   from MResult,LanguageItem " & " where MR_UserID =     '" & Replace(UserID, "'", "''") & "'" & " and MR_Type = 1" & " and MR_BGType <> 3 " & "       and  LI_Type =  'slot' " & "     and LI_Language =  '" & Replace(Lang, "'", "''") & "' " & "      and MR_Slot = LI_Cde"
            End If

            If ifAll = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= # " & GT(endDate.Date) & "# "
            End If
            If slot <> 0 Then
                strSelect += " and MR_Slot =" & slot
            End If
            strSelect += " Order by MR_Date Desc,MR_Time Desc"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Report version of getBPData without MR_AutoID and MR_UserID, and with the values as stored
    ''' instead of cast to Single.
    ''' </summary>
    Public Function getBPReportData(ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select MR_Date,MR_Time,MR_Value1,MR_Value2,MR_Value3,MR_Note " & _
                   "   from MResult " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "      and MR_Type = 2 "
            If ifAllDate = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If ifAllTime = False Then
                strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
            End If
            strSelect += " Order by MR_Date Desc,MR_Time Desc"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Extends getBGChartScatterData with ifAll, slot and bShow_QC, and adds MR_MProjCode to each
    ''' point. Every group keeps only values from 20 to 600 inclusive, so 19 or 601 never appear.
    ''' bShow_QC switches between MR_BGType 3 and everything else, as in getBGDataString.
    ''' </summary>
    Public Function getBGChartScatterData1(ByVal GroupStr As ChartGroup, ByVal strDate As Date, ByVal endDate As Date, ByVal Lang As String, ByVal slot As Int16, ByVal ifAll As Boolean, ByVal bShow_QC As Boolean) As DataTable

        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""
            Select Case GroupStr
                Case ChartGroup.MDate
                    If bShow_QC Then
                        strSelect = "Select MR_Date as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode  " & "From MResult Where MR_Type = 1 and MR_BGType = 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"
                    Else
                        strSelect = "Select MR_Date as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode  " & "From MResult Where MR_Type = 1 and MR_BGType <> 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"
                    End If

                    If ifAll = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If slot <> 0 Then
                        strSelect += " and MR_Slot =" & slot
                    End If
                    ' The bound is appended after the optional filters but before Order By, since
                    ' the sort clause has to end the statement.
                    strSelect += " and MR_Value1 >= 20 and MR_Value1 <= 600"
                    strSelect += " Order By MR_Date,MR_Time"
                Case ChartGroup.MTime
                    If bShow_QC Then
                        strSelect = "Select Hour(MR_Time) as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode   " & "From MResult Where MR_Type = 1 and MR_BGType = 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"

                    Else
                        strSelect = "Select Hour(MR_Time) as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode   " & "From MResult Where MR_Type = 1 and MR_BGType <> 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"

                    End If

                    If ifAll = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If slot <> 0 Then
                        strSelect += " and MR_Slot =" & slot
                    End If
                    strSelect += " and MR_Value1 >= 20 and MR_Value1 <= 600"
                    strSelect += " Order By Hour(MR_Time),MR_Date,MR_Time"
                Case ChartGroup.MWeek
                    If bShow_QC Then
                        strSelect = "Select LI_Context as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode   " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType = 3  " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type = 'WeekDayName' " & "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And WeekDay(MR_Date) = LI_Cde "
                    Else
                        strSelect = "Select LI_Context as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode   " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType <> 3  " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type = 'WeekDayName' " & "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And WeekDay(MR_Date) = LI_Cde "
                    End If

                    If ifAll = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If slot <> 0 Then
                        ' The slot filter applies in every group, including MWeek, where points
                        ' are keyed by weekday but can still be limited to one slot.
                        strSelect += " and MR_Slot =" & slot
                    End If
                    strSelect += " and MR_Value1 >= 20 and MR_Value1 <= 600"
                    strSelect += " Order By WeekDay(MR_Date),MR_Date,MR_Time"
                Case ChartGroup.MSlot
                    If bShow_QC Then
                        strSelect = "Select LI_Context as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode   " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType = 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type =  'slot' " & "    And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And MR_Slot = LI_Cde "
                    Else
                        strSelect = "Select LI_Context as XAis,MR_Date,MR_Time,MR_Value1, MR_MProjCode   " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType <> 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type =  'slot' " & "    And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And MR_Slot = LI_Cde "
                    End If
                    If ifAll = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If slot <> 0 Then
                        strSelect += " and MR_Slot =" & slot
                    End If
                    strSelect += " and MR_Value1 >= 20 and MR_Value1 <= 600"
                    strSelect += " Order By MR_Slot,MR_Date,MR_Time"
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Computes per-group averages in code instead of SQL so that each value first passes through
    ''' chFormValue_BG with the flag getRoundStatus derives from its MR_MProjCode. It fetches the
    ''' filtered raw values sorted by the group key, splits them into runs of equal XAis, and
    ''' averages each run with calStatistics. The result has the same XAis and MR_Avg columns as
    ''' getBGChartScatterAVGData.
    ''' </summary>
    Public Function getBGChartScatterAVGData1(ByVal GroupStr As ChartGroup, ByVal strDate As Date, ByVal endDate As Date, ByVal Lang As String, ByVal slot As Int16, ByVal ifAll As Boolean, ByVal bShow_QC As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""
            ' strFirst holds the select and the filters while strSelect holds only the Order By,
            ' so the shared filters after the Select Case can be appended once and the sort still
            ' ends the statement.
            Dim strFirst As String = ""
            Select Case GroupStr
                Case ChartGroup.MDate
                    If bShow_QC Then
                        strFirst = "Select MR_Date as XAis, MR_Value1, MR_MProjCode  " & "From MResult Where MR_Type = 1 and MR_BGType = 3  " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"
                    Else
                        strFirst = "Select MR_Date as XAis, MR_Value1, MR_MProjCode  " & "From MResult Where MR_Type = 1 and MR_BGType <> 3  " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"
                    End If
                    ' Sorting by MR_Date alone is enough, because the run detection below only
                    ' needs equal XAis values to sit next to each other.
                    strSelect = " Order By MR_Date "
                Case ChartGroup.MTime
                    If bShow_QC Then
                        strFirst = "Select Hour(MR_Time) as XAis, MR_Value1, MR_MProjCode  " & "From MResult Where MR_Type = 1 and MR_BGType = 3  " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"
                    Else
                        strFirst = "Select Hour(MR_Time) as XAis, MR_Value1, MR_MProjCode  " & "From MResult Where MR_Type = 1 and MR_BGType <> 3  " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'"
                    End If
                    strSelect = " Order By Hour(MR_Time)"
                Case ChartGroup.MWeek
                    If bShow_QC Then
                        strFirst = "Select LI_Context as XAis,MR_Value1, MR_MProjCode   " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType = 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type = 'WeekDayName' " & "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And WeekDay(MR_Date) = LI_Cde "
                    Else
                        strFirst = "Select LI_Context as XAis,MR_Value1, MR_MProjCode   " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType <> 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type = 'WeekDayName' " & "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And WeekDay(MR_Date) = LI_Cde "

                    End If
                    ' Rows are sorted by weekday number but grouped by label text, so each weekday
                    ' forms one run as long as no two weekdays share a label in Lang.
                    strSelect = " Order By WeekDay(MR_Date)"
                Case ChartGroup.MSlot
                    If bShow_QC Then
                        strFirst = "Select LI_Context as XAis,MR_Value1, MR_MProjCode  " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType = 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type =  'slot' " & "    And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And MR_Slot = LI_Cde "

                    Else
                        strFirst = "Select LI_Context as XAis,MR_Value1, MR_MProjCode  " & "From MResult,LanguageItem Where MR_Type = 1 and MR_BGType <> 3   " & " And MR_UserID = '" & Replace(UserID, "'", "''") & "'" & "   And LI_Type =  'slot' " & "    And LI_Language = '" & Replace(Lang, "'", "''") & "' " & "  And MR_Slot = LI_Cde "

                    End If
                    strSelect = " Order By MR_Slot"
            End Select
            If ifAll = False Then
                strFirst += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If slot <> 0 Then
                strFirst += " and MR_Slot =" & slot
            End If
            strFirst += " and MR_Value1 >= 20 and MR_Value1 <= 600"
            ' An empty result leaves both lists empty, and the returned table then has its two
            ' columns but no rows.
            Dim dtOri As DataTable = cnn.GetDataTable(strFirst + strSelect)
            Dim ifFirst As Boolean = True
            ' tmpList(i) collects the converted values of the i-th run and tmpListStr(i) holds
            ' that run's XAis key; COUNT_AVG is the index of the run being filled.
            Dim tmpList As New List(Of List(Of Single))
            Dim tmpListStr As New List(Of String)
            Dim COUNT_AVG As Integer = 0

            ' With XAis values A, A, B in that order, the first row opens run 0 for A, the second
            ' matches the last key and joins run 0, and the third differs, so COUNT_AVG becomes 1
            ' and run 1 opens for B; the lists end as [A, B] and [[a1, a2], [b1]].
            For Each row1 As DataRow In dtOri.Rows
                If ifFirst Then
                    tmpListStr.Add(row1.Item("XAis").ToString)
                    tmpList.Add(New List(Of Single))
                    ' Convert.ToSingle throws on a null MR_Value1, which sends the whole call to
                    ' the catch and a Nothing result.
                    tmpList(0).Add(chFormValue_BG(Convert.ToSingle(row1.Item("MR_Value1")), getRoundStatus(row1.Item("MR_MProjCode").ToString)))
                Else
                    ' Only the most recent key is compared, so a key that came back after a
                    ' different key would open a second run with the same label.
                    If tmpListStr(tmpListStr.Count - 1) = row1.Item("XAis").ToString Then
                        tmpList(COUNT_AVG).Add(chFormValue_BG(Convert.ToSingle(row1.Item("MR_Value1")), getRoundStatus(row1.Item("MR_MProjCode").ToString)))

                    Else
                        COUNT_AVG += 1
                        tmpListStr.Add(row1.Item("XAis").ToString)
                        tmpList.Add(New List(Of Single))
                        tmpList(COUNT_AVG).Add(chFormValue_BG(Convert.ToSingle(row1.Item("MR_Value1")), getRoundStatus(row1.Item("MR_MProjCode").ToString)))
                    End If
                End If
                ifFirst = False
            Next

            ' XAis is stored as the text ToString produced, so date keys appear in the current
            ' culture's date format and hour keys as digits.
            Dim dtNew As New DataTable
            Dim dr As DataRow
            Dim dc As DataColumn
            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.String")
            dc.ColumnName = "XAis"
            dtNew.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "MR_Avg"
            dtNew.Columns.Add(dc)

            For j As Integer = 0 To tmpListStr.Count - 1
                dr = dtNew.NewRow
                dr.Item("XAis") = tmpListStr(j)
                ' The average is taken over the values chFormValue_BG returned, not over the raw
                ' MR_Value1 the SQL version averages.
                dr.Item("MR_Avg") = calStatistics(tmpList(j)).AVG
                dtNew.Rows.Add(dr)
            Next
            Return dtNew
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns MR_Type 2 points with MR_Value1 and MR_Value2 and an XAis group key, filtered by the
    ''' optional date and hour ranges and ordered by group, then date and time. Only MDate, MTime
    ''' and MWeek build a query; any other group value leaves the text empty.
    ''' </summary>
    Public Function getBPChartScatterData1(ByVal GroupStr As ChartGroup, ByVal Lang As String, ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""

            Select Case GroupStr
                Case ChartGroup.MDate
                    strSelect = "select MR_Date as XAis,MR_Date,MR_Time,MR_Value1,MR_Value2 " & _
                   "   from MResult " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "      and MR_Type = 2 "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Order By MR_Date,MR_Time"

                Case ChartGroup.MTime
                    strSelect = "select Hour(MR_Time) as XAis,MR_Date,MR_Time,MR_Value1,MR_Value2 " & _
                   "   from MResult " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "      and MR_Type = 2 "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Order By Hour(MR_Time),MR_Date,MR_Time"

                Case ChartGroup.MWeek
                    strSelect = "select LI_Context as XAis,MR_Date,MR_Time,MR_Value1,MR_Value2 " & _
                   "   from MResult,LanguageItem " & _
                   " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                   "  And MR_Type = 2 " & _
                   "   And LI_Type = 'WeekDayName' " & _
                   "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                   "  And WeekDay(MR_Date) = LI_Cde "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Order By WeekDay(MR_Date),MR_Date,MR_Time"
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Per-group SQL averages of MR_Value1 as MR_Avg and MR_Value2 as MR_Avg2, over the same
    ''' filters and groups as getBPChartScatterData1, sorted by group.
    ''' </summary>
    Public Function getBPChartScatterAVGData1(ByVal GroupStr As ChartGroup, ByVal Lang As String, ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""

            Select Case GroupStr
                Case ChartGroup.MDate
                    strSelect = "select MR_Date as XAis,AVG(MR_Value1) as MR_Avg ,AVG(MR_Value2) as MR_Avg2 " & _
                                "  from MResult " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "      and MR_Type = 2 "

                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    ' Group By and Order By are appended only after the optional filters, because
                    ' the Where conditions must come before the grouping clause.
                    strSelect += " Group By MR_Date " & _
                                " Order By MR_Date "
                Case ChartGroup.MTime
                    strSelect = "select Hour(MR_Time) as XAis,AVG(MR_Value1) as MR_Avg,AVG(MR_Value2) as MR_Avg2 " & _
                                "   from MResult " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "      and MR_Type = 2 "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Group By Hour(MR_Time) " & _
                                " Order By Hour(MR_Time) "
                Case ChartGroup.MWeek
                    strSelect = "select LI_Context as XAis,AVG(MR_Value1) as MR_Avg,AVG(MR_Value2) as MR_Avg2 " & _
                                "   from MResult,LanguageItem " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And MR_Type = 2 " & _
                                "   And LI_Type = 'WeekDayName' " & _
                                "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                                "  And WeekDay(MR_Date) = LI_Cde "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Group By LI_Context,WeekDay(MR_Date) " & _
                                " Order By WeekDay(MR_Date)"
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Thermometer counterpart of getBPChartScatterData1 for MR_Type 60 and 61, with the single
    ''' MR_Value1 per point.
    ''' </summary>
    Public Function getThermoChartScatterData1(ByVal GroupStr As ChartGroup, ByVal Lang As String, ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""
            Select Case GroupStr
                Case ChartGroup.MDate
                    strSelect = "select MR_Date as XAis,MR_Date,MR_Time,MR_Value1  " & _
                                " from MResult " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "      and (MR_Type = 60 or  MR_Type = 61) "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Order By MR_Date,MR_Time"

                Case ChartGroup.MTime
                    strSelect = "select Hour(MR_Time) as XAis,MR_Date,MR_Time,MR_Value1   " & _
                                " from MResult " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "      and (MR_Type = 60  or MR_Type = 61) "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Order By Hour(MR_Time),MR_Date,MR_Time"

                Case ChartGroup.MWeek
                    strSelect = "select LI_Context as XAis,MR_Date,MR_Time,MR_Value1   " & _
                                " from MResult,LanguageItem " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And (MR_Type = 60  or MR_Type = 61) " & _
                                "   And LI_Type = 'WeekDayName' " & _
                                "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                                "  And WeekDay(MR_Date) = LI_Cde "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Order By WeekDay(MR_Date),MR_Date,MR_Time"
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Thermometer counterpart of getBPChartScatterAVGData1 with one average column, MR_Avg, and
    ''' the same group handling.
    ''' </summary>
    Public Function getThermoChartScatterAVGData1(ByVal GroupStr As ChartGroup, ByVal Lang As String, ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""

            Select Case GroupStr
                Case ChartGroup.MDate
                    strSelect = "select MR_Date as XAis,AVG(MR_Value1) as MR_Avg  " & _
                                "  from MResult " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "      and (MR_Type = 60 or MR_Type = 61) "

                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Group By MR_Date " & _
                                " Order By MR_Date "
                Case ChartGroup.MTime
                    strSelect = "select Hour(MR_Time) as XAis,AVG(MR_Value1) as MR_Avg  " & _
                                "  from MResult " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "      and (MR_Type = 60  or MR_Type = 61)  "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Group By Hour(MR_Time) " & _
                                " Order By Hour(MR_Time) "
                Case ChartGroup.MWeek
                    strSelect = "select LI_Context as XAis,AVG(MR_Value1) as MR_Avg  " & _
                                "  from MResult,LanguageItem " & _
                                " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                                "  And (MR_Type = 60  or MR_Type = 61) " & _
                                "   And LI_Type = 'WeekDayName' " & _
                                "   And LI_Language = '" & Replace(Lang, "'", "''") & "' " & _
                                "  And WeekDay(MR_Date) = LI_Cde "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    strSelect += " Group By LI_Context,WeekDay(MR_Date) " & _
                                " Order By WeekDay(MR_Date)"
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the target columns from the profile of the given user ID, which shadows the field; an
    ''' unknown ID yields an empty table, not Nothing.
    ''' </summary>
    Public Function getTarget(ByVal UserID As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select UP_TargetU,UP_TargetU1,UP_TargetL,UP_TargetL1,UP_Sys_TargetU,UP_Sys_TargetL,UP_Dia_TargetU,UP_Dia_TargetL " & _
                                      ",UP_ThermoTargetU,UP_ThermoTargetL " & _
                                       "   from UserProfile " & _
                                       " where UP_UserID = '" & Replace(UserID, "'", "''") & "'"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' All profile columns of the given user ID; an empty table when no profile has it.
    ''' </summary>
    Public Function getUserDataTable(ByVal UserID As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select *  " & _
                                          "  from UserProfile " & _
                                          " where UP_UserID = '" & Replace(UserID, "'", "''") & "'"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Group keys for the chart queries; each chart method switches on these values to choose the
    ''' XAis expression, the join and the sort. MSlot is handled only by the BG chart methods.
    ''' </summary>
    Public Enum ChartGroup
        MDate = 0
        MTime = 1
        MWeek = 2
        MSlot = 3
    End Enum
    ''' <summary>
    ''' Builds one row of statistics for the user's MR_Type 1 readings: the raw values are read with
    ''' SQL filters, each is passed through chFormValue_BG, and calStatistics supplies count,
    ''' average, maximum, minimum and standard deviation. iMode picks the threshold test directly
    ''' instead of inferring it from which of T1 and T2 are zero, so 0 can still serve as a
    ''' threshold.
    ''' </summary>
    Public Function getBGReportSTData(ByVal strDate As Date, ByVal endDate As Date, ByVal slot As Int16, ByVal ifAll As Boolean, ByVal T1 As Int32, ByVal T2 As Int32, ByVal bShow_QC As Boolean, ByVal iMode As Integer) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim tmpList As New List(Of Single)
            Dim strSelect As String = ""
            Dim tmpDt As New DataTable
            Dim dr As DataRow
            Dim dc As DataColumn
            ' The result table is built by hand with five Single columns, including the count
            ' VCOU, because the figures come from calStatistics rather than the query.
            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VCOU"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VAvg"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VMAX"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VMIN"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VSD"
            tmpDt.Columns.Add(dc)
            If bShow_QC Then
                ' IIF supplies 0 for a null value, and 0 lies below the 20 lower bound added
                ' later, so a row with no value cannot enter the statistics either way.
                strSelect = "select IIF(IsNull(MR_Value1),0,MR_Value1) as MR_Value1, MR_MProjCode from MResult where MR_UserID='" & Replace(UserID, "'", "''") & "' and MR_Type=1 and MR_BGType = 3"
            Else
                strSelect = "select IIF(IsNull(MR_Value1),0,MR_Value1) as MR_Value1, MR_MProjCode from MResult where MR_UserID='" & Replace(UserID, "'", "''") & "' and MR_Type=1 and MR_BGType <> 3"
            End If
            If ifAll = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If slot <> 0 Then
                strSelect += " and MR_Slot =" & slot
            End If
            ' Mode 1 keeps values above T1, mode 2 keeps T2 through T1 inclusive, mode 3 keeps
            ' values below T2, and any other mode adds no threshold. For example iMode 2 with T1
            ' 180 and T2 70 keeps 70 to 180.
            Select Case iMode
                Case 1
                    strSelect += " and MR_Value1 > " & T1
                Case 2
                    strSelect += " and MR_Value1 <= " & T1 & " and MR_Value1 >= " & T2
                Case 3
                    strSelect += " and MR_Value1 < " & T2
            End Select
            ' The fixed 20 to 600 bound applies on top of the thresholds, so mode 1 with T1 500
            ' counts only values above 500 and up to 600.
            strSelect += " and MR_Value1 >= 20 and MR_Value1 <= 600"
            dt = cnn.GetDataTable(strSelect)
            For Each row As DataRow In dt.Rows
                tmpList.Add(chFormValue_BG(Convert.ToSingle(row.Item("MR_Value1")), getRoundStatus(row.Item("MR_MProjCode").ToString)))
            Next
            dr = tmpDt.NewRow
            Dim tstatistics As Statistics = calStatistics(tmpList)
            dr.Item("VCOU") = tstatistics.Count
            ' Only the average and standard deviation go through Round4To5; count, maximum and
            ' minimum are stored as calStatistics returned them.
            dr.Item("VAvg") = Round4To5(tstatistics.AVG)
            dr.Item("VMAX") = tstatistics.MAX
            dr.Item("VMIN") = tstatistics.MIN
            dr.Item("VSD") = Round4To5(tstatistics.STD)
            tmpDt.Rows.Add(dr)
            Return tmpDt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same statistics as the iMode overload, but the threshold test is inferred from which of T1
    ''' and T2 are nonzero, so 0 cannot act as a threshold and both zero means no threshold.
    ''' </summary>
    Public Function getBGReportSTData(ByVal strDate As Date, ByVal endDate As Date, ByVal slot As Int16, ByVal ifAll As Boolean, ByVal T1 As Int32, ByVal T2 As Int32, ByVal bShow_QC As Boolean) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim tmpList As New List(Of Single)
            Dim strSelect As String = ""
            Dim tmpDt As New DataTable
            Dim dr As DataRow
            Dim dc As DataColumn
            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VCOU"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VAvg"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VMAX"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VMIN"
            tmpDt.Columns.Add(dc)

            dc = New DataColumn
            dc.DataType = System.Type.GetType("System.Single")
            dc.ColumnName = "VSD"
            tmpDt.Columns.Add(dc)
            If bShow_QC Then
                strSelect = "select IIF(IsNull(MR_Value1),0,MR_Value1) as MR_Value1, MR_MProjCode from MResult where MR_UserID='" & Replace(UserID, "'", "''") & "' and MR_Type=1 and MR_BGType = 3"
            Else
                strSelect = "select IIF(IsNull(MR_Value1),0,MR_Value1) as MR_Value1, MR_MProjCode from MResult where MR_UserID='" & Replace(UserID, "'", "''") & "' and MR_Type=1 and MR_BGType <> 3"
            End If
            If ifAll = False Then
                strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
            End If
            If slot <> 0 Then
                strSelect += " and MR_Slot =" & slot
            End If
            ' For example T1 180 with T2 0 keeps values above 180, T1 0 with T2 70 keeps values
            ' below 70, and both set keeps 70 through 180 inclusive.
            If T1 <> 0 AndAlso T2 = 0 Then
                strSelect += " and MR_Value1 > " & T1
            ElseIf T1 = 0 AndAlso T2 <> 0 Then
                strSelect += " and MR_Value1 < " & T2
            ElseIf T1 <> 0 AndAlso T2 <> 0 Then
                strSelect += " and MR_Value1 <= " & T1 & " and MR_Value1 >= " & T2
            End If
            strSelect += " and MR_Value1 >= 20 and MR_Value1 <= 600"
            dt = cnn.GetDataTable(strSelect)
            For Each row As DataRow In dt.Rows
                tmpList.Add(chFormValue_BG(Convert.ToSingle(row.Item("MR_Value1")), getRoundStatus(row.Item("MR_MProjCode").ToString)))
            Next
            dr = tmpDt.NewRow
            Dim tstatistics As Statistics = calStatistics(tmpList)
            dr.Item("VCOU") = tstatistics.Count
            dr.Item("VAvg") = Round4To5(tstatistics.AVG)
            dr.Item("VMAX") = tstatistics.MAX
            dr.Item("VMIN") = tstatistics.MIN
            dr.Item("VSD") = Round4To5(tstatistics.STD)
            tmpDt.Rows.Add(dr)
            Return tmpDt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Statistics over the user's MR_Type 2 readings aggregated in SQL, returned as one row with
    ''' VCOU, VAVG, VMAX, VMIN and VSD. QType picks the column: 1 for MR_Value1, 2 for MR_Value2, 3
    ''' for MR_Value3; any other value leaves the query text empty.
    ''' </summary>
    Public Function getBPReportSTData(ByVal strDate As Date, ByVal endDate As Date, ByVal strTime As Date, ByVal endTime As Date, ByVal ifAllDate As Boolean, ByVal ifAllTime As Boolean, ByVal T1 As Int32, ByVal T2 As Int32, ByVal QType As Int16) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = ""
            Select Case QType

                Case 1
                    strSelect = "select count(*) as VCOU, " & _
                          "       IIF(IsNull(Avg(MR_Value1)),0,Avg(MR_Value1)) as VAVG, " & _
                          "       IIF(IsNull(Max(MR_Value1)),0,Max(MR_Value1)) as VMAX, " & _
                          "       IIF(IsNull(Min(MR_Value1)),0,Min(MR_Value1)) as VMIN, " & _
                          "       IIF(IsNull(StDev(MR_Value1)),0,StDev(MR_Value1)) as VSD " & _
                          "   from MResult " & _
                          " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                          "      and MR_Type = 2 "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    ' Thresholds follow the nonzero rule of the BG overload and are tested against
                    ' the column being summarized, MR_Value1 here and MR_Value2 in case 2.
                    If T1 <> 0 AndAlso T2 = 0 Then
                        strSelect += " and MR_Value1 > " & T1
                    ElseIf T1 = 0 AndAlso T2 <> 0 Then
                        strSelect += " and MR_Value1 < " & T2
                    ElseIf T1 <> 0 AndAlso T2 <> 0 Then
                        strSelect += " and MR_Value1 <= " & T1 & " and MR_Value1 >= " & T2
                    End If
                Case 2
                    strSelect = "select count(*) as VCOU, " & _
                          "       IIF(IsNull(Avg(MR_Value2)),0,Avg(MR_Value2)) as VAVG, " & _
                          "       IIF(IsNull(Max(MR_Value2)),0,Max(MR_Value2)) as VMAX, " & _
                          "       IIF(IsNull(Min(MR_Value2)),0,Min(MR_Value2)) as VMIN, " & _
                          "       IIF(IsNull(StDev(MR_Value2)),0,StDev(MR_Value2)) as VSD " & _
                          "   from MResult " & _
                          " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                          "      and MR_Type = 2 "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
                    If T1 <> 0 AndAlso T2 = 0 Then
                        strSelect += " and MR_Value2 > " & T1
                    ElseIf T1 = 0 AndAlso T2 <> 0 Then
                        strSelect += " and MR_Value2 < " & T2
                    ElseIf T1 <> 0 AndAlso T2 <> 0 Then
                        strSelect += " and MR_Value2 <= " & T1 & " and MR_Value2 >= " & T2
                    End If
                ' Case 3 has no threshold step, so T1 and T2 do not affect the MR_Value3 figures.
                Case 3
                    strSelect = "select count(*) as VCOU, " & _
                          "       IIF(IsNull(Avg(MR_Value3)),0,Avg(MR_Value3)) as VAVG, " & _
                          "       IIF(IsNull(Max(MR_Value3)),0,Max(MR_Value3)) as VMAX, " & _
                          "       IIF(IsNull(Min(MR_Value3)),0,Min(MR_Value3)) as VMIN, " & _
                          "       IIF(IsNull(StDev(MR_Value3)),0,StDev(MR_Value3)) as VSD " & _
                          "   from MResult " & _
                          " where MR_UserID = '" & Replace(UserID, "'", "''") & "' " & _
                          "      and MR_Type = 2 "
                    If ifAllDate = False Then
                        strSelect += " and MR_Date >= #" & GT(strDate.Date) & "#  and MR_Date <= #" & GT(endDate.Date) & "# "
                    End If
                    If ifAllTime = False Then
                        strSelect += " and hour(MR_Time) >= " & strTime.Hour & "  and hour(MR_Time) <= " & endTime.Hour & " "
                    End If
            End Select
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reports whether a reading with the same user, date, time and values already exists by
    ''' counting matches. ValCount up to 1 compares MR_Value1 only, 2 adds MR_Value2, 3 or more adds
    ''' MR_Value3; Para must hold user, date, time and exactly the compared values in that order,
    ''' since OleDb binds by position. An error returns False, which a caller reads the same as no
    ''' match.
    ''' </summary>
    Public Function ifExist(ByVal ValCount As Integer, ByVal Para As OleDb.OleDbParameterCollection) As Boolean
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Select Count(*)   From MResult  Where MR_UserID = @MR_UserID   " & " And MR_Date = @MR_Date    " & "And MR_Time = @MR_Time    " & "And MR_Value1 = @MR_Value1 "

            If ValCount > 1 Then
                sql += "   And MR_Value2 = @MR_Value2 "
            End If
            If ValCount > 2 Then
                sql += "   And MR_Value3 = @MR_Value3 "
            End If
            Dim dr As OleDb.OleDbDataReader = cnn.ExecuteCmdPar(sql, Para)
            Dim ValueCountEx As Int16 = 0
            ' Count(*) yields one row, so the Read branch normally runs; the starting 0 covers a
            ' reader that returns no row.
            If dr.Read = True Then
                ValueCountEx = Convert.ToInt16(dr.GetValue(0))
            End If
            dr.Close()
            If ValueCountEx > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("aaa" & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' True when any profile has UP_Name equal to the trimmed argument; spaces around the argument
    ''' are ignored, but stored names are compared as they are.
    ''' </summary>
    Public Function ifUserNameExist(ByVal username As String) As Boolean
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Select Count(*)   From UserProfile  Where UP_Name = '" & Replace(username.Trim, "'", "''") & "'"
            Dim dr As OleDb.OleDbDataReader = cnn.ExecuteCmdPar(sql)
            Dim ValueCountEx As Int16 = 0
            If dr.Read = True Then
                ValueCountEx = Convert.ToInt16(dr.GetValue(0))
            End If
            dr.Close()
            If ValueCountEx > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("check user name error: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Checks a rename: returns False when profile userautoid already has this name, and otherwise
    ''' True only when some profile holds it. For example, profile 5 keeping its own name gives
    ''' False, while profile 5 taking a name owned by profile 7 gives True.
    ''' </summary>
    Public Function ifUserIDExist2(ByVal userautoid As Int32, ByVal username As String) As Boolean
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Select Count(*)   From UserProfile  Where UP_Name = '" & Replace(username.Trim, "'", "''") & "' and UP_AutoID=" & userautoid
            Dim dr As OleDb.OleDbDataReader = cnn.ExecuteCmdPar(sql)
            Dim ValueCountEx As Int16 = 0
            If dr.Read = True Then
                ValueCountEx = Convert.ToInt16(dr.GetValue(0))
            End If
            dr.Close()
            If ValueCountEx > 0 Then
                Return False
            Else
                If ifUserNameExist(username.Trim) = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("check edit user error: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True when a profile with the trimmed ID exists. An empty UserProfile table short-circuits to
    ''' False without a lookup, and because ifFirstLogin reports False on error, the lookup still
    ''' runs in that case.
    ''' </summary>
    Public Function ifUserIDExist(ByVal userid As String) As Boolean
        If ifFirstLogin() = False Then
            Try
                Dim cnn As New DBAccess_OleDB(Me.DataDb)
                Dim sql As String = "Select Count(*)   From UserProfile  Where UP_UserID = '" & Replace(userid.Trim, "'", "''") & "'"
                Dim dr As OleDb.OleDbDataReader = cnn.ExecuteCmdPar(sql)
                Dim ValueCountEx As Int16 = 0
                If dr.Read = True Then
                    ValueCountEx = Convert.ToInt16(dr.GetValue(0))
                End If
                dr.Close()
                If ValueCountEx > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show("aaa" & ex.Message)
                Return False
            End Try
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' True only when UserProfile has no rows; an error reports False, the same answer as when
    ''' profiles exist.
    ''' </summary>
    Public Function ifFirstLogin() As Boolean
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Select Count(*)   From UserProfile "
            Dim dr As OleDb.OleDbDataReader = cnn.ExecuteCmdPar(sql)
            Dim ValueCountEx As Int32 = 0
            If dr.Read = True Then
                ValueCountEx = Convert.ToInt32(dr.GetValue(0))
            End If
            dr.Close()
            If ValueCountEx > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show("aaa" & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Counts all profiles: ClearConnect is called on a first DBAccess_OleDB, then a second
    ''' instance runs the count. Convert.ToInt16 throws above 32767, which the catch turns into 0.
    ''' </summary>
    Public Function getUserNum() As Int16
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            cnn.ClearConnect()
            cnn = New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Select Count(*)   From UserProfile "
            Dim dr As OleDb.OleDbDataReader = cnn.ExecuteCmdPar(sql)
            Dim ValueCountEx As Int16 = 0
            If dr.Read = True Then
                ValueCountEx = Convert.ToInt16(dr.GetValue(0))
            End If
            dr.Close()
            Return ValueCountEx
        Catch ex As Exception
            MessageBox.Show("aaa" & ex.Message)
            Return 0
        End Try
    End Function
    Public Function AddResult(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Insert into MResult         (MR_UserID,MR_Date,MR_Time,MR_Slot,MR_Type,MR_Value1,MR_Value2,MR_Value3,MR_BGType,MR_Note,MR_UploadDate,MR_MProjCode) " & _
                                                   "values (@MR_UserID,@MR_Date,@MR_Time,@MR_Slot,@MR_Type,@MR_Value1,@MR_Value2,@MR_Value3,@MR_BGType,@MR_Note,@MR_Now,@MR_MProjCode ) "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Inserts a profile from Para's 25 entries in placeholder order, ending with the two
    ''' thermometer targets; UP_AutoID is not supplied here.
    ''' </summary>
    Public Function AddUser(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Insert into UserProfile         (UP_UserID,UP_Name,UP_Birthdat,UP_Sex,UP_Height,UP_Height1,UP_Height2,UP_Weight,UP_TargetU,UP_TargetU1,UP_TargetL,UP_TargetL1,UP_Time1,UP_Time2,UP_Time3,UP_Time4,UP_Time5,UP_Time6,UP_Time7,UP_Sys_TargetU,UP_Sys_TargetL,UP_Dia_TargetU,UP_Dia_TargetL,UP_ThermoTargetU,UP_ThermoTargetL) " & _
                                                " values (@UP_UserID,@UP_Name,@UP_Birthdat,@UP_Sex,@UP_Height,@UP_Height1,@UP_Height2,@UP_Weight,@UP_TargetU,@UP_TargetU1,@UP_TargetL,@UP_TargetL1,@UP_Time1,@UP_Time2,@UP_Time3,@UP_Time4,@UP_Time5,@UP_Time6,@UP_Time7 ,@UP_Sys_TargetU,@UP_Sys_TargetL,@UP_Dia_TargetU,@UP_Dia_TargetL,@UP_ThermoTargetU,@UP_ThermoTargetL) "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    Public Function EditUser(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Update UserProfile   " & _
                                " Set UP_UserID   = @UP_UserID, " & _
                                "       UP_Name     = @UP_Name, " & _
                                "       UP_Birthdat = @UP_Birthdat, " & _
                                "       UP_Sex      = @UP_Sex, " & _
                                "       UP_Height   = @UP_Height, " & _
                                "       UP_Height1   = @UP_Height1, " & _
                                "       UP_Height2   = @UP_Height2, " & _
                                "       UP_Weight   = @UP_Weight, " & _
                                "       UP_TargetU  = @UP_TargetU, " & _
                                "       UP_TargetU1  = @UP_TargetU1, " & _
                                "       UP_TargetL  = @UP_TargetL, " & _
                                "       UP_TargetL1  = @UP_TargetL1, " & _
                                "       UP_ThermoTargetU  = @UP_ThermoTargetU, " & _
                                "       UP_ThermoTargetL  = @UP_ThermoTargetL, " & _
                                "       UP_Time1    = @UP_Time1, " & _
                                "       UP_Time2    = @UP_Time2, " & _
                                "       UP_Time3    = @UP_Time3, " & _
                                "       UP_Time4    = @UP_Time4, " & _
                                "       UP_Time5    = @UP_Time5, " & _
                                "       UP_Time6    = @UP_Time6, " & _
                                "       UP_Time7    = @UP_Time7, " & _
                                "       UP_Sys_TargetU = @UP_Sys_TargetU, " & _
                                "       UP_Sys_TargetL = @UP_Sys_TargetL, " & _
                                "       UP_Dia_TargetU = @UP_Dia_TargetU, " & _
                                "       UP_Dia_TargetL = @UP_Dia_TargetL " & _
                                " Where UP_AutoID   = @UP_AutoID "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' All user IDs, sorted by profile name rather than by ID.
    ''' </summary>
    Public Function getUserID() As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select UP_UserID from UserProfile "
            strSelect += " order by UP_Name"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the ID of the first profile with exactly that name. When none matches, reading row 0
    ''' throws, the catch shows the message and "" is returned.
    ''' </summary>
    Public Function getUserID(ByVal UserName As String) As String
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select UP_UserID from UserProfile where UP_Name ='" & Replace(UserName, "'", "''") & "'"
            dt = cnn.GetDataTable(strSelect)
            Return Convert.ToString(dt.Rows.Item(0).Item("UP_UserID"))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' All profile names in ascending order; duplicates are kept.
    ''' </summary>
    Public Function getUserName() As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select UP_Name from UserProfile "
            strSelect += " order by UP_Name"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserts a settings row from ten Para entries in placeholder order, with the thermometer unit
    ''' last.
    ''' </summary>
    Public Function AddUserSystemSet(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Insert into UserSystemSet (US_UserID,US_Lang,US_BGUnit,US_Meter,US_UserNo,US_COM,US_BPUnit,US_HeightUnit,US_WeightUnit,US_ThermoUnit) " & _
                                                   "values (@US_UserID,@US_Lang,@US_BGUnit,@US_Meter,@US_UserNo,@US_COM,@US_BPUnit,@US_HeightUnit,@US_WeightUnit,@US_ThermoUnit) "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    Public Function EditUserSystemSet(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Update UserSystemSet   " & _
                                " Set US_UserID   = @US_UserID, " & _
                                "       US_Lang     = @US_Lang, " & _
                                "       US_BGUnit   = @US_BGUnit, " & _
                                "       US_Meter    = @US_Meter, " & _
                                "       US_UserNo    = @US_UserNo, " & _
                                "       US_COM      = @US_COM, " & _
                                "       US_BPUnit   = @US_BPUnit, " & _
                                "       US_ThermoUnit   = @US_EARUnit, " & _
                                "       US_HeightUnit  = @US_HeightUnit, " & _
                                "       US_WeightUnit  = @US_WeightUnit " & _
                                " Where US_AutoID   = @US_AutoID "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    Public Function EditUSSMeter(ByVal Para As OleDb.OleDbParameterCollection) As Integer
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim sql As String = "Update UserSystemSet Set  US_Meter    = @US_Meter,   US_COM      = @US_COM,   US_UserNo      = @US_UserNo   Where US_UserID   = @US_UserID "
            Return cnn.ExecuteCmd(sql, Para)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Joins the user's settings with the meter its US_Meter points to, returning the stored
    ''' US_UserNo, the meter's UserNo and US_Meter; the table is empty when either side is missing.
    ''' </summary>
    Public Function GetUserNo(ByVal UserID As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select US_UserNo, UserNo, US_Meter   " & _
                                      " from MeterInfo A,UserSystemSet B " & _
                                      " where US_UserID = '" & Replace(UserID, "'", "''") & "' and A.OrderNo=B.US_Meter"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' All settings columns for the given user ID; an empty table when none exists.
    ''' </summary>
    Public Function getUserSystemSetTable(ByVal UserID As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select *   " & _
                                      " from UserSystemSet " & _
                                      " where US_UserID = '" & Replace(UserID, "'", "''") & "'"
            dt = cnn.GetDataTable(strSelect)
            Return dt
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes a date as year/month/day from its integer parts, without padding and without the
    ''' current culture's date format, so the 5th of March comes out as year/3/5. Callers wrap it in
    ''' # marks as an Access date literal, and any time of day is dropped.
    ''' </summary>
    Public Function GT(ByVal dDate As DateTime) As String
        Dim sDate As String
        sDate = dDate.Year.ToString & "/" & dDate.Month.ToString & "/" & dDate.Day.ToString
        Return sDate
    End Function
    ''' <summary>
    ''' Returns UP_RemotePath of the LiveUpdate row with the lowest UP_AutoID; an empty table makes
    ''' row 0 throw, and the catch returns Nothing.
    ''' </summary>
    Public Function GetLiveUpdateRemotePath() As String
        Dim tmpDt As New DataTable
        Try
            Dim cnn As New DBAccess_OleDB(Me.DataDb)
            Dim strSelect As String = "select UP_RemotePath from LiveUpdate "
            strSelect += " order by UP_AutoID"
            tmpDt = cnn.GetDataTable(strSelect)
            Return Convert.ToString(tmpDt.Rows.Item(0).Item("UP_RemotePath"))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function
   
    ''' <summary>
    ''' True when the ID is already present in UserProfile; unlike ifUserIDExist the ID is not
    ''' trimmed. There is no Try here, so a database error reaches the caller instead of a message
    ''' box.
    ''' </summary>
    Public Function CheckNewUserID(ByVal userid As String) As Boolean
        Dim cnn As New DBAccess_OleDB(Me.DataDb)
        Dim strSelect As String = "select count(*) from UserProfile where UP_UserID='" & Replace(userid, "'", "''") & "'"
        Dim dr As OleDb.OleDbDataReader = cnn.ExecuteCmdPar(strSelect)
        Dim ValueCountEx As Int16 = 0
        If dr.Read = True Then
            ValueCountEx = Convert.ToInt16(dr.GetValue(0))
        End If
        dr.Close()
        If ValueCountEx > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Has no Try either, so a failing query reaches the caller.
    ''' </summary>
    Public Function getMProjCode(ByVal autoid As String) As String
        Dim tStr As String = ""
        Dim cnn As New DBAccess_OleDB(Me.DataDb)
        ' autoid is inlined as the MR_AutoID to match, so it must be numeric text. No row is
        ' turned into an empty string.
        tStr = cnn.ExecuteScalar("select MR_MProjCode from MResult where MR_AutoID=" & autoid)
        If tStr Is Nothing Then
            tStr = ""
        End If
        Return tStr
    End Function
End Class
