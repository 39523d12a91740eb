''' <summary>
''' A non-focus-stealing status form whose setContent shows a message and steps a progress bar that
''' wraps to zero.
''' </summary>
Public Class DownLoadState


    Private Sub DownLoadState_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub
    Public Sub setContent(ByVal text As String)
        Label1.Text = text
        ' With Maximum 100, a Value of 100 becomes 101 Mod 101 = 0.
        ProgressBar1.Value = (ProgressBar1.Value + 1) Mod (ProgressBar1.Maximum + 1)
        ' Lets the form repaint while the caller keeps the UI thread busy.
        Application.DoEvents()
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
