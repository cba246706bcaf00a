Namespace My
    ''' <summary>
    ''' LordaRel's settings, read from the applicationSettings of app.config.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings), MySettings)

        ''' <summary>
        ''' The sharing help page the first-run init opens in the browser.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("https://www.filesharing.example/Help/Sharing")>
        Public ReadOnly Property ShareHelpUrl As String
            Get
                Return CStr(Me("ShareHelpUrl"))
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
