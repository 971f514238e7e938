Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

#Region "My.Settings Auto-Save Functionality"
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AddHeaderToDiffMergeCompare() As Boolean
            Get
                Return CType(Me("AddHeaderToDiffMergeCompare"),Boolean)
            End Get
            Set
                Me("AddHeaderToDiffMergeCompare") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AlphabetFolders() As Boolean
            Get
                Return CType(Me("AlphabetFolders"),Boolean)
            End Get
            Set
                Me("AlphabetFolders") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("50")>  _
        Public Property AlphabetFoldersMinObjectCount() As Integer
            Get
                Return CType(Me("AlphabetFoldersMinObjectCount"),Integer)
            End Get
            Set
                Me("AlphabetFoldersMinObjectCount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AutoLaunchDiffMerge() As Boolean
            Get
                Return CType(Me("AutoLaunchDiffMerge"),Boolean)
            End Get
            Set
                Me("AutoLaunchDiffMerge") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("30")>  _
        Public Property CommandTimeOut() As Integer
            Get
                Return CType(Me("CommandTimeOut"),Integer)
            End Get
            Set
                Me("CommandTimeOut") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property ComparePreviousMaxEvents() As Integer
            Get
                Return CType(Me("ComparePreviousMaxEvents"),Integer)
            End Get
            Set
                Me("ComparePreviousMaxEvents") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Connections() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("Connections"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("Connections") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://sourcegear.com/diffmerge/downloads.html")>  _
        Public Property DiffMergeDownloadPath() As String
            Get
                Return CType(Me("DiffMergeDownloadPath"),String)
            End Get
            Set
                Me("DiffMergeDownloadPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DiffMergePath() As String
            Get
                Return CType(Me("DiffMergePath"),String)
            End Get
            Set
                Me("DiffMergePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ExportDefaultPath() As String
            Get
                Return CType(Me("ExportDefaultPath"),String)
            End Get
            Set
                Me("ExportDefaultPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property LineNumbers() As Boolean
            Get
                Return CType(Me("LineNumbers"),Boolean)
            End Get
            Set
                Me("LineNumbers") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("50")>  _
        Public Property PageSize() As Integer
            Get
                Return CType(Me("PageSize"),Integer)
            End Get
            Set
                Me("PageSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.red-gate.com/products/sql-compare/")>  _
        Public Property RedGateDownloadPath() As String
            Get
                Return CType(Me("RedGateDownloadPath"),String)
            End Get
            Set
                Me("RedGateDownloadPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property RedGateSQLCompareEnabled() As Boolean
            Get
                Return CType(Me("RedGateSQLCompareEnabled"),Boolean)
            End Get
            Set
                Me("RedGateSQLCompareEnabled") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RedGateSQLComparePath() As String
            Get
                Return CType(Me("RedGateSQLComparePath"),String)
            End Get
            Set
                Me("RedGateSQLComparePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property SchemaFolderMinObjectCount() As Integer
            Get
                Return CType(Me("SchemaFolderMinObjectCount"),Integer)
            End Get
            Set
                Me("SchemaFolderMinObjectCount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property SchemaFolders() As Boolean
            Get
                Return CType(Me("SchemaFolders"),Boolean)
            End Get
            Set
                Me("SchemaFolders") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property SSMSPath() As String
            Get
                Return CType(Me("SSMSPath"),String)
            End Get
            Set
                Me("SSMSPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property TempPath() As String
            Get
                Return CType(Me("TempPath"),String)
            End Get
            Set
                Me("TempPath") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.SQLCodeHistoryTool.My.MySettings
            Get
                Return Global.SQLCodeHistoryTool.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
