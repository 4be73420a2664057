Option Strict On
Option Explicit On

Namespace My

    ''' <summary>Les réglages de RaoVB (Settings.settings) ; RepertoireBible est un réglage de l'utilisateur.</summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\Pelvimex\Authentic\Fichiers\")>
        Public ReadOnly Property RepertoireTravail() As String
            Get
                Return CType(Me("RepertoireTravail"), String)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\Pelvimex\Authentic\Bible\")>
        Public Property RepertoireBible() As String
            Get
                Return CType(Me("RepertoireBible"), String)
            End Get
            Set(value As String)
                Me("RepertoireBible") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public ReadOnly Property OptionNewExportINTSUC() As Boolean
            Get
                Return CType(Me("OptionNewExportINTSUC"), Boolean)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.RaoVB.My.MySettings
            Get
                Return Global.RaoVB.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
