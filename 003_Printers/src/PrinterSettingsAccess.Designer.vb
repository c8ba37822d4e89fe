<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Module PrinterSettingsAccess
    
    Friend Function GetPrinterSettings() As My.MySettings
        Dim settings As My.MySettings = My.MySettings.Default
        Return settings
    End Function
End Module
