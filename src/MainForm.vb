Public Class MainForm
    ''' <summary>
    ''' The program's texts, read by the screens through GetString.
    ''' </summary>
    Public Shared rm As New Resources.ResourceManager("Teldalor.Strings", GetType(MainForm).Assembly)

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BGDataCondition1.addComboBoxData()
    End Sub
End Class
