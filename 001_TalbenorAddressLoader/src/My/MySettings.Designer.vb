Imports System.Configuration

Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.2.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        Private Shared addedHandler As Boolean

        Private Shared defaultInstance As MySettings = CType(SettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Private Shared Sub AutoSaveSettings(sender As Object, e As EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                SettingsAccess.Settings.Save()
            End If
        End Sub

        Public Shared Function GetInstance() As MySettings
            If Not addedHandler Then
                SyncLock addedHandlerLockObject
                    If Not addedHandler Then
                        AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                        addedHandler = True
                    End If
                End SyncLock
            End If
            Return defaultInstance
        End Function

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("0, 0")>
        Public Property ScreenPosition() As Point
            Get
                Return CType(Me(ResourceStrings.GetString(1018788311)), Point)
            End Get
            Set(value As Point)
                Me(ResourceStrings.GetString(1018788311)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("True")>
        Public Property UseAppData() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788296)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788296)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property SqlServerServer() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788345)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788345)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property SqlServerDatabase() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788243)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788243)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("True")>
        Public Property SqlServerUseWindowsSecurity() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788235)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788235)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property SqlServerUser() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788265)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788265)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property SqlServerPassword() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788445)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788445)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property SqlServerSavePassword() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788469)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788469)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("View_paf_gaz")>
        Public Property PremiumViewNamePAF() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788369)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788369)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property CreatePremiumViewPAF() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788366)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788366)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property OracleUser() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788389)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788389)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property OraclePassword() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788570)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788570)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property OracleServer() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788559)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788559)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property OracleSavePassword() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788578)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788578)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property PrefixPremiumTableNames() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788507)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788507)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("")>
        Public Property PrefixText() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788533)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788533)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("view_lpi_gaz")>
        Public Property PremiumViewNameLPI() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788522)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788522)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property CreatePremiumViewLPI() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788675)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788675)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property CreateView() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788734)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788734)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property CreatePlusView() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788719)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788719)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("view_addressbase_gaz")>
        Public Property ViewName() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788608)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788608)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("view_addressbaseplus_gaz")>
        Public Property PlusViewName() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788659)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788659)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property CreateInterfaceTable() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788646)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788646)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("10000")>
        Public Property SqlServerTransactionSize() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788829)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788829)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("10000")>
        Public Property OracleTransactionSize() As String
            Get
                Return CStr(Me(ResourceStrings.GetString(1018788860)))
            End Get
            Set(value As String)
                Me(ResourceStrings.GetString(1018788860)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("True")>
        Public Property InterfaceTableConcatenatedAddresses() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788760)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788760)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property SqlServerUseBulkCopy() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018788774)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018788774)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property Truncate() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018782813)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018782813)) = value
            End Set
        End Property

        <UserScopedSetting(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         DefaultSettingValue("False")>
        Public Property TruncatePremium() As Boolean
            Get
                Return CBool(Me(ResourceStrings.GetString(1018782796)))
            End Get
            Set(value As Boolean)
                Me(ResourceStrings.GetString(1018782796)) = value
            End Set
        End Property
    End Class
End Namespace
