Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.13.0.0"),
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
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastVersion() As String
            Get
                Return CType(Me("LastVersion"), String)
            End Get
            Set(value As String)
                Me("LastVersion") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property TemplatesPath() As String
            Get
                Return CType(Me("TemplatesPath"), String)
            End Get
            Set(value As String)
                Me("TemplatesPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property AllowSilentLogIn() As Integer
            Get
                Return CType(Me("AllowSilentLogIn"), Integer)
            End Get
            Set(value As Integer)
                Me("AllowSilentLogIn") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property LastUpdateCheck() As Date
            Get
                Return CType(Me("LastUpdateCheck"), Date)
            End Get
            Set(value As Date)
                Me("LastUpdateCheck") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property UpdateCheckDays() As Integer
            Get
                Return CType(Me("UpdateCheckDays"), Integer)
            End Get
            Set(value As Integer)
                Me("UpdateCheckDays") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Light")>
        Public Property StartTheme() As String
            Get
                Return CType(Me("StartTheme"), String)
            End Get
            Set(value As String)
                Me("StartTheme") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property StartMaximised() As Boolean
            Get
                Return CType(Me("StartMaximised"), Boolean)
            End Get
            Set(value As Boolean)
                Me("StartMaximised") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property WindowBounds() As Global.System.Drawing.Rectangle
            Get
                Return CType(Me("WindowBounds"), Global.System.Drawing.Rectangle)
            End Get
            Set(value As Global.System.Drawing.Rectangle)
                Me("WindowBounds") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property CancColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("CancColor"), Global.System.Drawing.Color)
            End Get
            Set(value As Global.System.Drawing.Color)
                Me("CancColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property PostColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("PostColor"), Global.System.Drawing.Color)
            End Get
            Set(value As Global.System.Drawing.Color)
                Me("PostColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property InvalidColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("InvalidColor"), Global.System.Drawing.Color)
            End Get
            Set(value As Global.System.Drawing.Color)
                Me("InvalidColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Property WarningTextColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("WarningTextColor"), Global.System.Drawing.Color)
            End Get
            Set(value As Global.System.Drawing.Color)
                Me("WarningTextColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property UseDX() As Boolean
            Get
                Return CType(Me("UseDX"), Boolean)
            End Get
            Set(value As Boolean)
                Me("UseDX") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property DPIModeSetting() As Integer
            Get
                Return CType(Me("DPIModeSetting"), Integer)
            End Get
            Set(value As Integer)
                Me("DPIModeSetting") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property

    End Module

End Namespace
