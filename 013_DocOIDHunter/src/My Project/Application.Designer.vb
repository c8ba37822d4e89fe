Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Doc_OID_Hunter.Frm_OIDHUnter
        End Sub
    End Class
End Namespace
