''' <summary>
''' Drives the screens through their controls: the start form's condition panel, the same panel in
''' chart mode, and the download progress window. Each test makes its controls visible with Show
''' before it reads them.
''' </summary>
Public Class ScreenTests
    Public Sub New()
        Fresh()
    End Sub

    <Fact>
    Public Sub StartOpensMainFormWithItsConditionPanelFilled()
        ' The VB application framework's class is the entry point, and it starts MainForm.
        Assert.Equal("Teldalor.My.MyApplication", GetType(MainForm).Assembly.EntryPoint.DeclaringType.FullName)
        Using form As New MainForm
            form.Show()
            Dim panel As BGDataCondition = form.BGDataCondition1
            Assert.Equal("Date range", panel.RadioButton1.Text)
            ' Four preset ranges.
            Assert.Equal(4, panel.ComboBox1.Items.Count)
            Assert.Equal("All slots", DirectCast(panel.SlotComboBox1.ComboBox1.Items(0), DataRowView)("LI_Context"))
            ' The default preset starts one month back.
            Assert.Equal(Today.AddMonths(-1), panel.DTP_BGFrom.Value.Date)
            ' The chart group list stays hidden outside chart mode.
            Assert.False(panel.ChartGroupComboBox1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ChartModePanelOffersChartGroupsAndPresetsSetThePickers()
        Using form As New Form
            ' ConditionType is set before addComboBoxData fills the lists.
            Dim panel As New BGDataCondition With {.ConditionType = BGDataCondition.DataConditionType.Chart}
            form.Controls.Add(panel)
            form.Show()
            panel.addComboBoxData()
            Assert.Equal(4, panel.ChartGroupComboBox1.ComboBox1.Items.Count)
            Assert.Equal(GetData.ChartGroup.MDate, CType(panel.ChartGroupComboBox1.ComboBox1.SelectedValue, GetData.ChartGroup))
            Assert.True(panel.ChartGroupComboBox1.Visible AndAlso panel.SlotComboBox1.Visible)
            Assert.Equal("Measure", panel.cb_Measure_QC.Text)
            ' cb_Measure_QC sits 33 pixels below the chart group list.
            Assert.Equal(panel.ChartGroupComboBox1.Top + 33, panel.cb_Measure_QC.Top)
            Assert.Equal(panel.DTP_BGFrom.Right + 10, panel.Label3.Left)
            ' Presets 0, 2 and 3 go back one month, six months and a year, each ending today;
            ' preset 1 is not checked.
            For Each preset In {New With {.Index = 0, .From = Today.AddMonths(-1)}, New With {.Index = 2, .From = Today.AddMonths(-6)}, New With {.Index = 3, .From = Today.AddYears(-1)}}
                panel.ComboBox1.SelectedIndex = preset.Index
                Assert.Equal(preset.From, panel.DTP_BGFrom.Value.Date)
                Assert.Equal(Today, panel.DTP_BGTo.Value.Date)
            Next
            ' While a preset is chosen, the date pickers are disabled; choosing RadioButton2
            ' enables them and disables the preset list.
            Assert.False(panel.DTP_BGFrom.Enabled)
            panel.RadioButton2.Checked = True
            Assert.True(panel.DTP_BGFrom.Enabled AndAlso panel.DTP_BGTo.Enabled)
            Assert.False(panel.ComboBox1.Enabled)
            panel.DTP_BGFrom.Value = #1/5/2026#
            panel.cb_Measure_QC.SelectedIndex = 1
            ' Changing the Measure/QC choice leaves a date that was set by hand unchanged.
            Assert.Equal(#1/5/2026#, panel.DTP_BGFrom.Value.Date)
        End Using
    End Sub

    <Fact>
    Public Sub DownloadWindowMovesForEveryRecordPastOneHundred()
        Using window As New DownLoadState
            window.Show()
            ' Every one of 150 calls has to move the bar, including the calls after the 100th.
            For i As Integer = 1 To 150
                Dim before As Integer = window.ProgressBar1.Value
                window.setContent("Record " & i)
                Assert.NotEqual(before, window.ProgressBar1.Value)
            Next
            Assert.Equal("Record 150", window.Label1.Text)
        End Using
    End Sub
End Class
