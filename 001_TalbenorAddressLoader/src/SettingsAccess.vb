''' <summary>
''' Exposes the application's settings object as a module-level Settings property, fetched again on
''' every read.
''' </summary>
<HideModuleName()>
<DebuggerNonUserCode()>
Friend Module SettingsAccess

    <Global.System.ComponentModel.Design.HelpKeyword("My.Settings")>
    Friend ReadOnly Property Settings() As My.MySettings
        Get
            Return My.MySettings.GetInstance()
        End Get
    End Property

End Module
