Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.3.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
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
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
        Public Property ScreenPosition() As Global.System.Drawing.Point
            Get
                Return CType(Me("ScreenPosition"), Global.System.Drawing.Point)
            End Get
            Set
                Me("ScreenPosition") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property UseAppData() As Boolean
            Get
                Return CType(Me("UseAppData"), Boolean)
            End Get
            Set
                Me("UseAppData") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SqlServerServer() As String
            Get
                Return CType(Me("SqlServerServer"), String)
            End Get
            Set
                Me("SqlServerServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SqlServerDatabase() As String
            Get
                Return CType(Me("SqlServerDatabase"), String)
            End Get
            Set
                Me("SqlServerDatabase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property SqlServerUseWindowsSecurity() As Boolean
            Get
                Return CType(Me("SqlServerUseWindowsSecurity"), Boolean)
            End Get
            Set
                Me("SqlServerUseWindowsSecurity") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SqlServerUser() As String
            Get
                Return CType(Me("SqlServerUser"), String)
            End Get
            Set
                Me("SqlServerUser") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SqlServerPassword() As String
            Get
                Return CType(Me("SqlServerPassword"), String)
            End Get
            Set
                Me("SqlServerPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property SqlServerSavePassword() As Boolean
            Get
                Return CType(Me("SqlServerSavePassword"), Boolean)
            End Get
            Set
                Me("SqlServerSavePassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("View_paf_gaz")> _
        Public Property PremiumViewNamePAF() As String
            Get
                Return CType(Me("PremiumViewNamePAF"), String)
            End Get
            Set
                Me("PremiumViewNamePAF") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property CreatePremiumViewPAF() As Boolean
            Get
                Return CType(Me("CreatePremiumViewPAF"), Boolean)
            End Get
            Set
                Me("CreatePremiumViewPAF") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property OracleUser() As String
            Get
                Return CType(Me("OracleUser"), String)
            End Get
            Set
                Me("OracleUser") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property OraclePassword() As String
            Get
                Return CType(Me("OraclePassword"), String)
            End Get
            Set
                Me("OraclePassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property OracleServer() As String
            Get
                Return CType(Me("OracleServer"), String)
            End Get
            Set
                Me("OracleServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property OracleSavePassword() As Boolean
            Get
                Return CType(Me("OracleSavePassword"), Boolean)
            End Get
            Set
                Me("OracleSavePassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property PrefixPremiumTableNames() As Boolean
            Get
                Return CType(Me("PrefixPremiumTableNames"), Boolean)
            End Get
            Set
                Me("PrefixPremiumTableNames") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PrefixText() As String
            Get
                Return CType(Me("PrefixText"), String)
            End Get
            Set
                Me("PrefixText") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("view_lpi_gaz")> _
        Public Property PremiumViewNameLPI() As String
            Get
                Return CType(Me("PremiumViewNameLPI"), String)
            End Get
            Set
                Me("PremiumViewNameLPI") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property CreatePremiumViewLPI() As Boolean
            Get
                Return CType(Me("CreatePremiumViewLPI"), Boolean)
            End Get
            Set
                Me("CreatePremiumViewLPI") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property CreateView() As Boolean
            Get
                Return CType(Me("CreateView"), Boolean)
            End Get
            Set
                Me("CreateView") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property CreatePlusView() As Boolean
            Get
                Return CType(Me("CreatePlusView"), Boolean)
            End Get
            Set
                Me("CreatePlusView") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("view_addressbase_gaz")> _
        Public Property ViewName() As String
            Get
                Return CType(Me("ViewName"), String)
            End Get
            Set
                Me("ViewName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("view_addressbaseplus_gaz")> _
        Public Property PlusViewName() As String
            Get
                Return CType(Me("PlusViewName"), String)
            End Get
            Set
                Me("PlusViewName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property CreateInterfaceTable() As Boolean
            Get
                Return CType(Me("CreateInterfaceTable"), Boolean)
            End Get
            Set
                Me("CreateInterfaceTable") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("10000")> _
        Public Property SqlServerTransactionSize() As String
            Get
                Return CType(Me("SqlServerTransactionSize"), String)
            End Get
            Set
                Me("SqlServerTransactionSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("10000")> _
        Public Property OracleTransactionSize() As String
            Get
                Return CType(Me("OracleTransactionSize"), String)
            End Get
            Set
                Me("OracleTransactionSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property InterfaceTableConcatenatedAddresses() As Boolean
            Get
                Return CType(Me("InterfaceTableConcatenatedAddresses"), Boolean)
            End Get
            Set
                Me("InterfaceTableConcatenatedAddresses") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property SqlServerUseBulkCopy() As Boolean
            Get
                Return CType(Me("SqlServerUseBulkCopy"), Boolean)
            End Get
            Set
                Me("SqlServerUseBulkCopy") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property Truncate() As Boolean
            Get
                Return CType(Me("Truncate"), Boolean)
            End Get
            Set
                Me("Truncate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property TruncatePremium() As Boolean
            Get
                Return CType(Me("TruncatePremium"), Boolean)
            End Get
            Set
                Me("TruncatePremium") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("None selected")> _
        Public Property ZipFile() As String
            Get
                Return CType(Me("ZipFile"), String)
            End Get
            Set
                Me("ZipFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property WorkspaceFolder() As String
            Get
                Return CType(Me("WorkspaceFolder"), String)
            End Get
            Set
                Me("WorkspaceFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property LoadWholeArchive() As Boolean
            Get
                Return CType(Me("LoadWholeArchive"), Boolean)
            End Get
            Set
                Me("LoadWholeArchive") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PostgisHost() As String
            Get
                Return CType(Me("PostgisHost"), String)
            End Get
            Set
                Me("PostgisHost") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("5432")> _
        Public Property PostgisPort() As String
            Get
                Return CType(Me("PostgisPort"), String)
            End Get
            Set
                Me("PostgisPort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PostgisDatabase() As String
            Get
                Return CType(Me("PostgisDatabase"), String)
            End Get
            Set
                Me("PostgisDatabase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PostgisUsername() As String
            Get
                Return CType(Me("PostgisUsername"), String)
            End Get
            Set
                Me("PostgisUsername") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PostgisPassword() As String
            Get
                Return CType(Me("PostgisPassword"), String)
            End Get
            Set
                Me("PostgisPassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property PostgisSavePassword() As Boolean
            Get
                Return CType(Me("PostgisSavePassword"), Boolean)
            End Get
            Set
                Me("PostgisSavePassword") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("10000")> _
        Public Property PostGisTransactionSize() As String
            Get
                Return CType(Me("PostGisTransactionSize"), String)
            End Get
            Set
                Me("PostGisTransactionSize") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Talbenor.AddressLoader.My.MySettings
            Get
                Return Global.Talbenor.AddressLoader.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
