Option Strict On
Option Explicit On

Namespace My

    ''' <summary>The application settings of the service, read from the applicationSettings section of its .config.</summary>
    Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8081/mobile.asmx")>
        Public ReadOnly Property SimulateLsnService_WebReference_Service() As String
            Get
                Return CType(Me("SimulateLsnService_WebReference_Service"), String)
            End Get
        End Property
    End Class
End Namespace
