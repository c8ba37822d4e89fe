' The two MainForm members that the code calls and that no file holds. No code says what either
' shows or removes, so each is the smallest Sub that lets its caller run.
Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    ' Called by OpenOptionsDialog when the fifth option is not checked.
    Private Sub InicializaExibicao()
    End Sub

    ' Called by RunUninstallSequence after the uninstall steps.
    Private Sub CleanSystemTraces()
    End Sub

End Class
