Option Strict On
Option Explicit On

Namespace My

    'The program's settings, user-scoped since the code assigns them.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AKSync() As Boolean
            Get
                Return CType(Me("AKSync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AKSync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ECSync() As Boolean
            Get
                Return CType(Me("ECSync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ECSync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property NCSync() As Boolean
            Get
                Return CType(Me("NCSync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("NCSync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property NESync() As Boolean
            Get
                Return CType(Me("NESync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("NESync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property NWSync() As Boolean
            Get
                Return CType(Me("NWSync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("NWSync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property PCSync() As Boolean
            Get
                Return CType(Me("PCSync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("PCSync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property SCSync() As Boolean
            Get
                Return CType(Me("SCSync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SCSync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property SESync() As Boolean
            Get
                Return CType(Me("SESync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SESync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property SWSync() As Boolean
            Get
                Return CType(Me("SWSync"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SWSync") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SyncDirectory() As String
            Get
                Return CType(Me("SyncDirectory"), String)
            End Get
            Set(ByVal value As String)
                Me("SyncDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property AirportSyncDirectory() As String
            Get
                Return CType(Me("AirportSyncDirectory"), String)
            End Get
            Set(ByVal value As String)
                Me("AirportSyncDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property TPPSyncVersion() As String
            Get
                Return CType(Me("TPPSyncVersion"), String)
            End Get
            Set(ByVal value As String)
                Me("TPPSyncVersion") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property TPPSyncLocation() As String
            Get
                Return CType(Me("TPPSyncLocation"), String)
            End Get
            Set(ByVal value As String)
                Me("TPPSyncLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property AFDSyncLocation() As String
            Get
                Return CType(Me("AFDSyncLocation"), String)
            End Get
            Set(ByVal value As String)
                Me("AFDSyncLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property AFDSyncVersion() As String
            Get
                Return CType(Me("AFDSyncVersion"), String)
            End Get
            Set(ByVal value As String)
                Me("AFDSyncVersion") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LastTPPSyncVersion() As String
            Get
                Return CType(Me("LastTPPSyncVersion"), String)
            End Get
            Set(ByVal value As String)
                Me("LastTPPSyncVersion") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://charts.example/tpp")> _
        Public ReadOnly Property TPPSource() As String
            Get
                Return CType(Me("TPPSource"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.NACOChartSync.My.MySettings
            Get
                Return Global.NACOChartSync.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
