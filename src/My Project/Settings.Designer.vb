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

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property netadapter() As Integer
            Get
                Return CType(Me("netadapter"), Integer)
            End Get
            Set
                Me("netadapter") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property ministart() As Boolean
            Get
                Return CType(Me("ministart"), Boolean)
            End Get
            Set
                Me("ministart") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property minisystray() As Boolean
            Get
                Return CType(Me("minisystray"), Boolean)
            End Get
            Set
                Me("minisystray") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property mach3startup() As Boolean
            Get
                Return CType(Me("mach3startup"), Boolean)
            End Get
            Set
                Me("mach3startup") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property mach3profile() As String
            Get
                Return CType(Me("mach3profile"), String)
            End Get
            Set
                Me("mach3profile") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property mach3dir() As String
            Get
                Return CType(Me("mach3dir"), String)
            End Get
            Set
                Me("mach3dir") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property lastDir() As String
            Get
                Return CType(Me("lastDir"), String)
            End Get
            Set
                Me("lastDir") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
