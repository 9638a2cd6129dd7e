Namespace My
''' <summary>My.Settings: the project's settings, the same object as GeometryTools.SettingsModule.Settings.</summary>
<Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module MySettingsProperty
    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.My.MySettings
        Get
            ' Each read goes straight to SettingsModule.Settings and keeps no copy here, so
            ' My.Settings always gives whatever object that property returns at the time.
            Return Global.GeometryTools.SettingsModule.Settings
        End Get
    End Property
End Module
End Namespace
