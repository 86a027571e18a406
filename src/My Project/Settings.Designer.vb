Namespace My

    ''' <summary>
    ''' The user settings: what the ECU offers (set on connect), the temperature unit and the print
    ''' page setup.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandler As Boolean

        ' Settings changed without an explicit Save, such as the page setup, are kept on exit.
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    addedHandler = True
                    AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property hasReplacer() As Boolean
            Get
                Return CType(Me("hasReplacer"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("hasReplacer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property hasTemperature() As Boolean
            Get
                Return CType(Me("hasTemperature"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("hasTemperature") = value
            End Set
        End Property

        ''' <summary>False: Celsius, True: Fahrenheit.</summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property unitTemperature() As Boolean
            Get
                Return CType(Me("unitTemperature"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("unitTemperature") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100")> _
        Public Property printMarginLeft() As Integer
            Get
                Return CType(Me("printMarginLeft"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("printMarginLeft") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100")> _
        Public Property printMarginRight() As Integer
            Get
                Return CType(Me("printMarginRight"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("printMarginRight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100")> _
        Public Property printMarginTop() As Integer
            Get
                Return CType(Me("printMarginTop"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("printMarginTop") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100")> _
        Public Property printMarginBottom() As Integer
            Get
                Return CType(Me("printMarginBottom"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("printMarginBottom") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property printLandscape() As Boolean
            Get
                Return CType(Me("printLandscape"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("printLandscape") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.EllaRen.My.MySettings
            Get
                Return Global.EllaRen.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
