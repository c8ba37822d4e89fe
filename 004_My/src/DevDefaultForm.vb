' The options window that MainForm opens through My.Forms.DevDefaultForm (OpenOptionsDialog) when
' its fifth radio button is checked. No code names what it holds, so it is an empty form.
Public Class DevDefaultForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Options"
    End Sub

End Class
