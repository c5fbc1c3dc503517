Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property StartWithWindows() As Boolean
            Get
                Return CType(Me("StartWithWindows"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("StartWithWindows") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName(),
     Global.System.Diagnostics.DebuggerNonUserCode()>
    Friend Module MySettingsProperty
        ''' <summary>
        ''' Changes stay in memory until Save is called, as StartupItem_Click does.
        ''' </summary>
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
