Namespace My

    ''' <summary>
    ''' User settings: the seven criteria and the tolerance last accepted in the Parámetros dialog, and the
    ''' trial counter Ejecucion, which ships at 2 (the trial's end).
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Check1() As Boolean
            Get
                Return CType(Me("Check1"), Boolean)
            End Get
            Set
                Me("Check1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Check2() As Boolean
            Get
                Return CType(Me("Check2"), Boolean)
            End Get
            Set
                Me("Check2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Check3() As Boolean
            Get
                Return CType(Me("Check3"), Boolean)
            End Get
            Set
                Me("Check3") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Check4() As Boolean
            Get
                Return CType(Me("Check4"), Boolean)
            End Get
            Set
                Me("Check4") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Check5() As Boolean
            Get
                Return CType(Me("Check5"), Boolean)
            End Get
            Set
                Me("Check5") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Check6() As Boolean
            Get
                Return CType(Me("Check6"), Boolean)
            End Get
            Set
                Me("Check6") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Check7() As Boolean
            Get
                Return CType(Me("Check7"), Boolean)
            End Get
            Set
                Me("Check7") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Text1() As String
            Get
                Return CType(Me("Text1"), String)
            End Get
            Set
                Me("Text1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2")>
        Public Property Ejecucion() As Integer
            Get
                Return CType(Me("Ejecucion"), Integer)
            End Get
            Set
                Me("Ejecucion") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Conciliar_Mayor.My.MySettings
            Get
                Return Global.Conciliar_Mayor.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
