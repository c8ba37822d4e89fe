<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Module PrinterSettingsAccess
    
    Friend Function GetPrinterSettings() As My.MySettings
        Return My.MySettings.Default
    End Function
End Module
