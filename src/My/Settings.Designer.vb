Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8095/Service1.asmx")>
        Public ReadOnly Property ScanAndSave_alroza_es_GetFormaFromImagen_Service1() As String
            Get
                Return CType(Me("ScanAndSave_alroza_es_GetFormaFromImagen_Service1"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ScanAndSave.My.MySettings
            Get
                Return Global.ScanAndSave.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
