Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TorneRoSearchPrinters.TorneRoSearchPrinters
        End Sub
    End Class
End Namespace
