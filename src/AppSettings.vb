<Global.System.Diagnostics.DebuggerNonUserCode()>
<Global.Microsoft.VisualBasic.HideModuleName()>
Friend Module AppSettings
    ''' <summary>
    ''' Changes stay in memory until Save is called, as StartupItem_Click does.
    ''' </summary>
    Friend Function GetSettings() As My.MySettings
        Return My.MySettings.Default
    End Function
End Module
