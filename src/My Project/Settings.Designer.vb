Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.0.0.0"),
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
        Public Property ImportType() As String
            Get
                Return CType(Me("ImportType"), String)
            End Get
            Set(ByVal value As String)
                Me("ImportType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property KeyPOS() As String
            Get
                Return CType(Me("KeyPOS"), String)
            End Get
            Set(ByVal value As String)
                Me("KeyPOS") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MSQLServer() As String
            Get
                Return CType(Me("MSQLServer"), String)
            End Get
            Set(ByVal value As String)
                Me("MSQLServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property FileTraining() As String
            Get
                Return CType(Me("FileTraining"), String)
            End Get
            Set(ByVal value As String)
                Me("FileTraining") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MSQLRemoteServer() As String
            Get
                Return CType(Me("MSQLRemoteServer"), String)
            End Get
            Set(ByVal value As String)
                Me("MSQLRemoteServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MSQLRemoteDB() As String
            Get
                Return CType(Me("MSQLRemoteDB"), String)
            End Get
            Set(ByVal value As String)
                Me("MSQLRemoteDB") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MSQLRemoteUser() As String
            Get
                Return CType(Me("MSQLRemoteUser"), String)
            End Get
            Set(ByVal value As String)
                Me("MSQLRemoteUser") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MSQLRemotePassword() As String
            Get
                Return CType(Me("MSQLRemotePassword"), String)
            End Get
            Set(ByVal value As String)
                Me("MSQLRemotePassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property MSQLVersion() As String
            Get
                Return CType(Me("MSQLVersion"), String)
            End Get
            Set(ByVal value As String)
                Me("MSQLVersion") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PosBySQLServer() As String
            Get
                Return CType(Me("PosBySQLServer"), String)
            End Get
            Set(ByVal value As String)
                Me("PosBySQLServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PosBySQLDB() As String
            Get
                Return CType(Me("PosBySQLDB"), String)
            End Get
            Set(ByVal value As String)
                Me("PosBySQLDB") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PosBySQLUser() As String
            Get
                Return CType(Me("PosBySQLUser"), String)
            End Get
            Set(ByVal value As String)
                Me("PosBySQLUser") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PosBySQLPassword() As String
            Get
                Return CType(Me("PosBySQLPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("PosBySQLPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property InviaReport() As Boolean
            Get
                Return CType(Me("InviaReport"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("InviaReport") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property EmailInvioReport() As String
            Get
                Return CType(Me("EmailInvioReport"), String)
            End Get
            Set(ByVal value As String)
                Me("EmailInvioReport") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property OrarioInvioReport() As String
            Get
                Return CType(Me("OrarioInvioReport"), String)
            End Get
            Set(ByVal value As String)
                Me("OrarioInvioReport") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property TipologiaReport() As Integer
            Get
                Return CType(Me("TipologiaReport"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("TipologiaReport") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property GiorniInvioReport() As String
            Get
                Return CType(Me("GiorniInvioReport"), String)
            End Get
            Set(ByVal value As String)
                Me("GiorniInvioReport") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property ImportOperatori() As Boolean
            Get
                Return CType(Me("ImportOperatori"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ImportOperatori") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("203.0.113.10,1793")>
        Public Property OperatoriServer() As String
            Get
                Return CType(Me("OperatoriServer"), String)
            End Get
            Set(ByVal value As String)
                Me("OperatoriServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("smtp.mail.example")>
        Public Property SmtpServer() As String
            Get
                Return CType(Me("SmtpServer"), String)
            End Get
            Set(ByVal value As String)
                Me("SmtpServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("YOUR_SMTP_PASSWORD")>
        Public Property SmtpPassword() As String
            Get
                Return CType(Me("SmtpPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("SmtpPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property AppPassword() As String
            Get
                Return CType(Me("AppPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("AppPassword") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.EldeLor.My.MySettings
            Get
                Return Global.EldeLor.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
