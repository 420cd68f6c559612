Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' One shared instance per process; the Synchronized wrapper makes individual setting reads
        ''' and writes thread-safe, and every My.Settings access returns this same object.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "Методы доступа My.Settings.Auto-Save"
#If _MyType = "WindowsForms" Then
        ''' <summary>
        ''' Records whether the shutdown handler has been registered, so it is added at most once.
        ''' </summary>
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            ' Saves user-scoped values at application shutdown only when the project's
            ' save-on-exit option is enabled; otherwise changes persist only through explicit Save
            ' calls.
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                   ' The flag is checked once without the lock and again inside it, so two threads
                   ' making the first access together cannot both add the handler.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
                ' The first access on a Windows Forms build hooks AutoSaveSettings to application
                ' shutdown before returning the shared instance.
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Step number, defaulting to 1 when no saved user value exists. User-scoped values come
        ''' from the per-user config file, so a changed value survives a restart only after Save.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property CurrentStep() As Integer
            Get
                ' The indexer returns an Object and CType unboxes it to the declared type; every
                ' property below follows the same pattern.
                Return CType(Me("CurrentStep"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("CurrentStep") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False, so the agreement counts as unconfirmed until True has been stored.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property isLicenseAgreementConfirmed() As Boolean
            Get
                Return CType(Me("isLicenseAgreementConfirmed"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isLicenseAgreementConfirmed") = value
            End Set
        End Property

        ''' <summary>
        ''' The client, database and service selections below all default to True, so all three are
        ''' selected on a fresh run.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property isSetupClient() As Boolean
            Get
                Return CType(Me("isSetupClient"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isSetupClient") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property isSetupDatabase() As Boolean
            Get
                Return CType(Me("isSetupDatabase"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isSetupDatabase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property isSetupService() As Boolean
            Get
                Return CType(Me("isSetupService"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isSetupService") = value
            End Set
        End Property

        ''' <summary>
        ''' Three SQL choices: existing local, new, and existing network. Only isSQLSetupNew
        ''' defaults to True, and nothing in this class keeps exactly one of the three set.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property isSQLSetupExistingLocal() As Boolean
            Get
                Return CType(Me("isSQLSetupExistingLocal"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isSQLSetupExistingLocal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property isSQLSetupNew() As Boolean
            Get
                Return CType(Me("isSQLSetupNew"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isSQLSetupNew") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property isSQLSetupExistingNet() As Boolean
            Get
                Return CType(Me("isSQLSetupExistingNet"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isSQLSetupExistingNet") = value
            End Set
        End Property

        ''' <summary>
        ''' The server name, user and password settings all default to an empty string until a value
        ''' is stored.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property sqlName() As String
            Get
                Return CType(Me("sqlName"), String)
            End Get
            Set(ByVal value As String)
                Me("sqlName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property sqlUser() As String
            Get
                Return CType(Me("sqlUser"), String)
            End Get
            Set(ByVal value As String)
                Me("sqlUser") = value
            End Set
        End Property

        ''' <summary>
        ''' Held as a plain user-scoped string like the others and written to the per-user config
        ''' file on Save.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property sqlPassword() As String
            Get
                Return CType(Me("sqlPassword"), String)
            End Get
            Set(ByVal value As String)
                Me("sqlPassword") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True, so this option is on until changed.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property sqlUseTrustedConnection() As Boolean
            Get
                Return CType(Me("sqlUseTrustedConnection"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("sqlUseTrustedConnection") = value
            End Set
        End Property

        ''' <summary>
        ''' Empty by default. Common.RunClient strips ":" and "\" from this value and uses the rest
        ''' as the drive letter of the Program Files path.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property FixedDriveName() As String
            Get
                Return CType(Me("FixedDriveName"), String)
            End Get
            Set(ByVal value As String)
                Me("FixedDriveName") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False until True is stored and saved.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property SQLConnectionChecked() As Boolean
            Get
                Return CType(Me("SQLConnectionChecked"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SQLConnectionChecked") = value
            End Set
        End Property

        ''' <summary>
        ''' The installed-state flags for database, client and service all default to False. A saved
        ''' True carries over to later runs of the same user.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property isInstalledDatabase() As Boolean
            Get
                Return CType(Me("isInstalledDatabase"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isInstalledDatabase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property isInstalledClient() As Boolean
            Get
                Return CType(Me("isInstalledClient"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isInstalledClient") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property isInstalledService() As Boolean
            Get
                Return CType(Me("isInstalledService"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("isInstalledService") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False until True is stored and saved.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property registrationIsCompleted() As Boolean
            Get
                Return CType(Me("registrationIsCompleted"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("registrationIsCompleted") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to False and is stored separately from sqlUseTrustedConnection, which defaults
        ''' to True.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property sqlTrustedConnectionOnly() As Boolean
            Get
                Return CType(Me("sqlTrustedConnectionOnly"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("sqlTrustedConnectionOnly") = value
            End Set
        End Property

        ''' <summary>
        ''' Application-scoped and read-only at runtime. The value comes from the application config
        ''' file or, failing that, the attribute default, and Save never writes it.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("<SA_PASSWORD>")> _
        Public ReadOnly Property sqlSAPassword() As String
            Get
                Return CType(Me("sqlSAPassword"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming the module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.SetupAllComponents.My.MySettings
            Get
                ' Goes through Default, so the first My.Settings access also registers the
                ' shutdown save handler.
                Return Global.SetupAllComponents.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
