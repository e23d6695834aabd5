Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowOnStartup() As Boolean
            Get
                Return CType(Me("ShowOnStartup"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowOnStartup") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AppEnabled() As Boolean
            Get
                Return CType(Me("AppEnabled"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppEnabled") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ActivationCompleted() As Boolean
            Get
                Return CType(Me("ActivationCompleted"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ActivationCompleted") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property DisplayVisual() As Boolean
            Get
                Return CType(Me("DisplayVisual"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DisplayVisual") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property MinimizeDialog() As Boolean
            Get
                Return CType(Me("MinimizeDialog"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("MinimizeDialog") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property DisableonMinimize() As Boolean
            Get
                Return CType(Me("DisableonMinimize"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DisableonMinimize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property EnableonRestore() As Boolean
            Get
                Return CType(Me("EnableonRestore"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("EnableonRestore") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property AutoUpdate() As Boolean
            Get
                Return CType(Me("AutoUpdate"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoUpdate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowApponShortcutKeyEnable() As Boolean
            Get
                Return CType(Me("ShowApponShortcutKeyEnable"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowApponShortcutKeyEnable") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property HideApponShortcutKeyEnable() As Boolean
            Get
                Return CType(Me("HideApponShortcutKeyEnable"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("HideApponShortcutKeyEnable") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property NumberofRuns() As Integer
            Get
                Return CType(Me("NumberofRuns"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("NumberofRuns") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property ApplicationSize() As Integer
            Get
                Return CType(Me("ApplicationSize"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ApplicationSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("100")> _
        Public Property XPos() As Integer
            Get
                Return CType(Me("XPos"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("XPos") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("100")> _
        Public Property YPos() As Integer
            Get
                Return CType(Me("YPos"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("YPos") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.IPA_Typing_Assistant.My.MySettings
            Get
                Return Global.IPA_Typing_Assistant.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
