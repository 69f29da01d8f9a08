Imports DecoLibrary

Namespace My

    ''' <summary>
    ''' The program's settings under My.Settings: the unit codes the gas analysers report (application
    ''' settings) and, forwarded to Config, the settings the workstation keeps in its configuration file.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' One instance is created when the type is first used. Synchronized wraps it so that reads
        ''' and writes from different threads go through one lock. Every My.Settings access reaches
        ''' this instance.
        ''' </summary>
        Private Shared ReadOnly defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        ''' <summary>
        ''' The same wrapped instance is returned every time. MySettingsProperty.Settings forwards
        ''' to it, so My.Settings and MySettings.Default are the same object.
        ''' </summary>
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Application-scoped settings are read-only at run time. Their value comes from the
        ''' applicationSettings section of the configuration file, and when that entry is missing
        ''' the DefaultSettingValue given here applies.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("°C")>
        Public ReadOnly Property airu_temperature() As String
            Get
                ' The indexer key must match the property name exactly. If a property is renamed
                ' without changing its key, the lookup fails at run time instead of at compile
                ' time.
                Return CType(Me("airu_temperature"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("pH2")>
        Public ReadOnly Property AirU_CurrentpH2() As String
            Get
                Return CType(Me("AirU_CurrentpH2"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("pO2")>
        Public ReadOnly Property AirU_CurrentpO2() As String
            Get
                Return CType(Me("AirU_CurrentpO2"), String)
            End Get
        End Property

        ''' <summary>
        ''' The key repeats the property name as it is spelled here, so the property and its key
        ''' must always be changed together.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ppO2")>
        Public ReadOnly Property AirU_Currentpp02() As String
            Get
                Return CType(Me("AirU_Currentpp02"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Vol")>
        Public ReadOnly Property AirU_TotalVol() As String
            Get
                Return CType(Me("AirU_TotalVol"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Depth")>
        Public ReadOnly Property AirU_Depth() As String
            Get
                Return CType(Me("AirU_Depth"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("TIDV")>
        Public ReadOnly Property AirV_TIDV() As String
            Get
                Return CType(Me("AirV_TIDV"), String)
            End Get
        End Property

        ''' <summary>
        ''' The settings from here to AirU_Unit15 follow the same pattern. Each one has its own key
        ''' and its own default text, and a value set in the configuration file takes precedence
        ''' over that default.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Unit8")>
        Public ReadOnly Property AirU_Unit8() As String
            Get
                Return CType(Me("AirU_Unit8"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Unit9")>
        Public ReadOnly Property AirU_Unit9() As String
            Get
                Return CType(Me("AirU_Unit9"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Pressure")>
        Public ReadOnly Property AirU_Pressure() As String
            Get
                Return CType(Me("AirU_Pressure"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Depth2")>
        Public ReadOnly Property AirU_Depth2() As String
            Get
                Return CType(Me("AirU_Depth2"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Unit12")>
        Public ReadOnly Property AirU_Unit12() As String
            Get
                Return CType(Me("AirU_Unit12"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Unit13")>
        Public ReadOnly Property AirU_Unit13() As String
            Get
                Return CType(Me("AirU_Unit13"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Unit14")>
        Public ReadOnly Property AirU_Unit14() As String
            Get
                Return CType(Me("AirU_Unit14"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Unit15")>
        Public ReadOnly Property AirU_Unit15() As String
            Get
                Return CType(Me("AirU_Unit15"), String)
            End Get
        End Property

        ''' <summary>
        ''' The properties from here on carry no setting attribute, so ApplicationSettingsBase does
        ''' not treat them as settings and nothing is stored for them. Each one reads Config through
        ''' A.AppState.GetAPP_Settings on every access, so a change made in Config shows up here
        ''' without a reload.
        ''' </summary>
        Public ReadOnly Property DateFormat As String
            Get
                Return A.AppState.GetAPP_Settings.DateFormat
            End Get
        End Property

        Public ReadOnly Property TimeFormat As String
            Get
                Return A.AppState.GetAPP_Settings.TimeFormat
            End Get
        End Property

        ''' <summary>
        ''' The depth unit is a DecoLibrary type, taken unchanged from Config.
        ''' </summary>
        Public ReadOnly Property DefaultDepthUnit As DepthUnit
            Get
                Return A.AppState.GetAPP_Settings.DefaultDepthUnit
            End Get
        End Property

        Public ReadOnly Property TemperatureUnit As TemperatureUnit
            Get
                Return A.AppState.GetAPP_Settings.TemperatureUnit
            End Get
        End Property

        ''' <summary>
        ''' These are the same language strings that My.Application.Strings returns. Both read them
        ''' from Config when called.
        ''' </summary>
        Public ReadOnly Property Strings As ILanguageStrings
            Get
                Return A.AppState.GetAPP_Settings.Strings
            End Get
        End Property

    End Class

    ''' <summary>
    ''' HideModuleName lets code write My.Settings instead of naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        ''' <summary>
        ''' This property is what My.Settings resolves to, and it always returns MySettings.Default.
        ''' </summary>
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property

        ''' <summary>The settings under their older name.</summary>
        Friend ReadOnly Property DaltanorBase As Config
            Get
                ' This returns the same Config object as the other forwarders, under the name
                ' DaltanorBase.
                Return A.AppState.GetAPP_Settings
            End Get
        End Property

    End Module

End Namespace
