' The help window that MainForm opens (OpenHelpForm, ShowReadme). The project holds no help text,
' so it is an empty form.
Public Class HelpForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Help"
    End Sub

End Class
