''' <summary>
''' The ways a chart groups its readings; the values are the GetData.ChartGroup codes.
''' </summary>
Public Class ChartGroupComboBox
    Public Sub addChartGroupData()
        Dim Lang As String = getGroupContext("en", "Language", My.Settings.SLang)
        Dim gs As New GetData
        ComboBox1.DataSource = gs.getLanguageItem("ChartGroup", Lang)
        ComboBox1.DisplayMember = "LI_Context"
        ComboBox1.ValueMember = "LI_Cde"
    End Sub
End Class
