Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The library's settings. A caller's config file overrides them in its applicationSettings
    ''' section, under TelsaTo.My.MySettings.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The address of the WS-FI service that PrFI.FI_TFD calls. The default is the stand-in
        ''' of stubs/PacService; a deployment puts the PAC's address here.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8733/WS-FI")>  _
        Public ReadOnly Property TelsaTo_PrFI_FI_TFD() As String
            Get
                Return CType(Me("TelsaTo_PrFI_FI_TFD"), String)
            End Get
        End Property
    End Class

End Namespace
