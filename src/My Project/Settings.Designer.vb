Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property settOQFirstInstall() As String
            Get
                Return CType(Me("settOQFirstInstall"), String)
            End Get
            Set(ByVal value As String)
                Me("settOQFirstInstall") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property settOQLastUpdateDate() As Date
            Get
                Return CType(Me("settOQLastUpdateDate"), Date)
            End Get
            Set(ByVal value As Date)
                Me("settOQLastUpdateDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property settOQVersion() As String
            Get
                Return CType(Me("settOQVersion"), String)
            End Get
            Set(ByVal value As String)
                Me("settOQVersion") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property settUpdateAvailable() As Boolean
            Get
                Return CType(Me("settUpdateAvailable"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("settUpdateAvailable") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.ISO_MAPS.My.MySettings
            Get
                Return Global.ISO_MAPS.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
