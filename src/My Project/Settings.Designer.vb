'------------------------------------------------------------------------------
' My.Settings of the library, kept in step with Settings.settings. An application-scoped value
' is read from the host program's .config file (applicationSettings, Applications.My.MySettings);
' without one the default below applies.
'------------------------------------------------------------------------------

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>Address of the database server that WebConnect opens.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("203.0.113.10")> _
        Public ReadOnly Property WebServer() As String
            Get
                Return CType(Me("WebServer"), String)
            End Get
        End Property

        ''' <summary>SMTP server that FrmSendEmail sends its test mail to.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("smtp.rediffmail.com")> _
        Public ReadOnly Property SmtpHost() As String
            Get
                Return CType(Me("SmtpHost"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.Applications.My.MySettings
            Get
                Return Global.Applications.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
