''' <summary>
''' The list of measuring slots, labelled in the user's language.
''' </summary>
Public Class SlotComboBox
    ''' <summary>
    ''' Query lists code 0, all slots, first; GetData.getSlotItem leaves it out for type 2.
    ''' </summary>
    Public Enum ComboBoxType
        Query = 1
    End Enum
    Public Sub addSlotData(ByVal type As ComboBoxType)
        Dim Lang As String = getGroupContext("en", "Language", My.Settings.SLang)
        Dim gs As New GetData
        ComboBox1.DataSource = gs.getSlotItem(Lang, type)
        ComboBox1.DisplayMember = "LI_Context"
        ComboBox1.ValueMember = "LI_Cde"
    End Sub
End Class
