Namespace My

    ''' <summary>The user's settings, kept by Save: the chosen language and the registration fields.</summary>
    Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the one instance so several threads can read and write it safely;
        ''' Default and My.Settings both hand out this same instance, so a value set through one is
        ''' seen through the other.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' A user-scoped setting, so each Windows user keeps their own value; "lt" is returned
        ''' until another value is saved.
        ''' </summary>
        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("lt")> _
        Public Property language() As String
            Get
                Return CType(Me("language"), String)
            End Get
            Set(ByVal value As String)
                Me("language") = value
            End Set
        End Property

        ''' <summary>
        ''' lic1, lic2 and lic3 start empty and are returned as stored, with no check on their
        ''' content.
        ''' </summary>
        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")> _
        Public Property lic1() As String
            Get
                Return CType(Me("lic1"), String)
            End Get
            Set(ByVal value As String)
                Me("lic1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")> _
        Public Property lic2() As String
            Get
                Return CType(Me("lic2"), String)
            End Get
            Set(ByVal value As String)
                Me("lic2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")> _
        Public Property lic3() As String
            Get
                Return CType(Me("lic3"), String)
            End Get
            Set(ByVal value As String)
                Me("lic3") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' HideModuleName lets callers write My.Settings instead of My.MySettingsProperty.Settings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module

End Namespace
