''' <summary>
''' A user control for choosing a data range, either as a preset period from ComboBox1 or as the
''' user's own From/To dates, along with a slot and, for charts, a chart group. ConditionType must
''' be set before addComboBoxData is called. That method loads localized captions and the range
''' list, shows or hides the slot and chart group controls by type, then calls AdjustObject to line
''' the inputs up after the widest caption. RadioButton1 picks preset mode and RadioButton2 the
''' user's own range. In preset mode the shared handler rewrites both dates from Today whenever
''' ComboBox1 or cb_Measure_QC changes its selection.
''' </summary>
Public Class BGDataCondition
    Private Lang As String
    ''' <summary>
    ''' Backs ConditionType; addComboBoxData reads it to choose which controls to fill and show, so
    ''' a later change takes effect only when addComboBoxData runs again.
    ''' </summary>
    Private DCType As DataConditionType
    Public Sub New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        PublicFunction.setDateTimePickerFormat(DTP_BGFrom)
        PublicFunction.setDateTimePickerFormat(DTP_BGTo)
    End Sub
    Public Enum DataConditionType
        DataList
        Chart
        Report
    End Enum
    <ComponentModel.DefaultValue("DataConditionType.DataList")> _
    <ComponentModel.Category("外觀")> _
    Public Property ConditionType() As DataConditionType
        Get
            Return DCType
        End Get
        Set(ByVal value As DataConditionType)
            DCType = value
        End Set
    End Property
    Private Sub BGDataCondition_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts in preset mode with both pickers disabled; selecting value 1 depends on ComboBox1
        ' holding an item whose LI_Cde is 1.
        RadioButton1.Checked = True
        RadioButton2.Checked = False
        ComboBox1.SelectedValue = 1
        DTP_BGFrom.Enabled = False
        DTP_BGTo.Enabled = False
        ' DateAdd clamps to the month's last day, so on 31 March the start becomes 28 or 29
        ' February.
        DTP_BGFrom.Value = DateAdd(DateInterval.Month, -1, Today)
        DTP_BGTo.Value = Today
    End Sub
    Public Sub addComboBoxData()

        ' The language code picked here selects which DataRange texts fill ComboBox1.
        Lang = getGroupContext("en", "Language", My.Settings.SLang)
        RadioButton1.Text = MainForm.rm.GetString("Condition_Range")
        RadioButton2.Text = MainForm.rm.GetString("Condition_Value")
        Label1.Text = MainForm.rm.GetString("Condition_Slot")
        Label2.Text = MainForm.rm.GetString("Condition_CharGroup")
        Dim gs As New GetData
        ComboBox1.DataSource = gs.getLanguageItem("DataRange", Lang)
        ComboBox1.DisplayMember = "LI_Context"
        ComboBox1.ValueMember = "LI_Cde"
        ' Report matches neither branch, so the slot and chart group controls keep their designer
        ' state.
        If Me.DCType = DataConditionType.DataList Then
            SlotComboBox1.addSlotData(SlotComboBox.ComboBoxType.Query)
            SlotComboBox1.Visible = True
            Label2.Visible = False
            ChartGroupComboBox1.Visible = False
        ElseIf Me.DCType = DataConditionType.Chart Then
            SlotComboBox1.addSlotData(SlotComboBox.ComboBoxType.Query)
            SlotComboBox1.Visible = True
            ChartGroupComboBox1.addChartGroupData()
            ChartGroupComboBox1.Visible = True
            Label2.Visible = True

        End If
        AdjustObject()
    End Sub
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' Returning to preset mode discards any dates the user typed and resets to value 1 with a
        ' one-month range.
        If RadioButton1.Checked Then
            ComboBox1.Enabled = True
            ComboBox1.SelectedValue = 1
            DTP_BGFrom.Enabled = False
            DTP_BGTo.Enabled = False
            DTP_BGFrom.Value = DateAdd(DateInterval.Month, -1, Today)
            DTP_BGTo.Value = Today
        End If
    End Sub
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        ' The pickers keep their current values, so the user edits from the last preset range.
        If RadioButton2.Checked Then
            ComboBox1.Enabled = False
            DTP_BGFrom.Enabled = True
            DTP_BGTo.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Also handles cb_Measure_QC, so changing it re-applies the preset range for ComboBox1's
    ''' current index; index -1 or above 3, or a range of the user's own (RadioButton2), leaves the
    ''' dates as they are.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged, cb_Measure_QC.SelectedIndexChanged
        If RadioButton2.Checked Then
            Exit Sub
        End If
        ' On 15 August, index 2 gives 15 February to 15 August and index 3 gives the previous 15
        ' August.
        Select Case ComboBox1.SelectedIndex
            Case 0
                DTP_BGFrom.Value = DateAdd(DateInterval.Month, -1, Today)
                DTP_BGTo.Value = Today
            Case 1
                DTP_BGFrom.Value = DateAdd(DateInterval.Month, -2, Today)
                DTP_BGTo.Value = Today
            Case 2
                DTP_BGFrom.Value = DateAdd(DateInterval.Month, -6, Today)
                DTP_BGTo.Value = Today
            Case 3
                DTP_BGFrom.Value = DateAdd(DateInterval.Year, -1, Today)
                DTP_BGTo.Value = Today
        End Select
    End Sub

    Private Sub ChartGroupComboBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartGroupComboBox1.Load

    End Sub
    Protected Sub AdjustObject()
        ' The input column starts 15 pixels right of the widest caption, but never left of 194: a
        ' widest caption of 150 gives 194 and one of 200 gives 215; 189 gives 194 yet 190 jumps to
        ' 205.
        Dim maxWidth As Integer = Me.selectLabelObjectMaxX()
        If maxWidth + 5 < 194 Then
            maxWidth = 194
        Else
            maxWidth = maxWidth + 5 + 10
        End If
        Me.ComboBox1.Location = New System.Drawing.Point(maxWidth, ComboBox1.Location.Y)
        DTP_BGFrom.Location = New System.Drawing.Point(maxWidth, DTP_BGFrom.Location.Y)
        ' Label3 and DTP_BGTo are chained off DTP_BGFrom's new position with 10-pixel gaps, so
        ' this order must be kept.
        Me.Label3.Location = New System.Drawing.Point(DTP_BGFrom.Location.X + DTP_BGFrom.Size.Width + 10, Label3.Location.Y)
        Me.DTP_BGTo.Location = New System.Drawing.Point(Label3.Location.X + Label3.Size.Width + 10, DTP_BGTo.Location.Y)
        Me.SlotComboBox1.Location = New System.Drawing.Point(maxWidth, SlotComboBox1.Location.Y)
        Me.ChartGroupComboBox1.Location = New System.Drawing.Point(maxWidth, ChartGroupComboBox1.Location.Y)

        ''for C2 need add Measure_QC 


        If ChartGroupComboBox1.Visible = True Then
            cb_Measure_QC.Location = New System.Drawing.Point(ChartGroupComboBox1.Location.X, ChartGroupComboBox1.Location.Y + 33)
        Else
            cb_Measure_QC.Location = New System.Drawing.Point(ChartGroupComboBox1.Location.X, ChartGroupComboBox1.Location.Y)
        End If

        ' Selects "Measure"; when the index changes, the shared handler resets the dates to the
        ' preset, unless the user's own range is chosen.
        cb_Measure_QC.SelectedIndex = 0

    End Sub

    Private Function selectLabelObjectMaxX() As Integer
        ' Always four entries, so after the ascending sort the last item is the widest of the
        ' three captions and two radio buttons.
        Dim list As New List(Of Integer)
        list.Add(RadioButton1.Size.Width)
        list.Add(RadioButton2.Size.Width)
        list.Add(Label1.Size.Width)
        list.Add(Label2.Size.Width)
        list.Sort()
        Return list.Item(list.Count - 1)
    End Function

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub
End Class
