Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.update-host.example/F12300_JZ/albumbackup_CheckVer.asmx")> _
        Public ReadOnly Property Albumbackup_CheckVer_albumbackup_CheckVer() As String
            Get
                Return CType(Me("Albumbackup_CheckVer_albumbackup_CheckVer"), String)
            End Get
        End Property
    End Class
End Namespace
