' Two MainForm Subs with empty bodies: the display set-up of the options dialog and the clean-up
' after the uninstall steps. No code says what either shows or removes.
Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    ' Called by OpenOptionsDialog when the fifth option is not checked.
    Private Sub InicializaExibicao()
    End Sub

    ' Called by RunUninstallSequence after the uninstall steps.
    Private Sub CleanSystemTraces()
    End Sub

End Class
