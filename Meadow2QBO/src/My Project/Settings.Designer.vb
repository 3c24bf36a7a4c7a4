Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0.0.0.0")>
        Public Property SettingsVersion() As String
            Get
                Return CType(Me("SettingsVersion"), String)
            End Get
            Set
                Me("SettingsVersion") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property CommonDataFolder() As String
            Get
                Return CType(Me("CommonDataFolder"), String)
            End Get
            Set
                Me("CommonDataFolder") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ACSIUserName() As String
            Get
                Return CType(Me("ACSIUserName"), String)
            End Get
            Set
                Me("ACSIUserName") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ACSIEncryptedPassword() As String
            Get
                Return CType(Me("ACSIEncryptedPassword"), String)
            End Get
            Set
                Me("ACSIEncryptedPassword") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ZALROVIOUserName() As String
            Get
                Return CType(Me("ZALROVIOUserName"), String)
            End Get
            Set
                Me("ZALROVIOUserName") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Meadow2QBO.My.MySettings
            Get
                Return Global.Meadow2QBO.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
