Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SQLCodeHistoryTool.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property about() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("about", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property appwindow_database_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("appwindow_database_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property arrow_left_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_left_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property arrow_right_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_right_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property box_add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("box_add", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property box_delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("box_delete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property box_software() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("box_software", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property camera() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("camera", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property camera1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("camera1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property camera2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("camera2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property clipboard() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clipboard", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property clipboard1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clipboard1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property clock_preferences() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clock_preferences", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property compareversionsHS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("compareversionsHS", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property copy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property data_add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("data_add", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property data_gear() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("data_gear", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property data_time() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("data_time", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property DatabaseVersion() As String
            Get
                Return ResourceManager.GetString("DatabaseVersion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property DDLTriggerName() As String
            Get
                Return ResourceManager.GetString("DDLTriggerName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property disk_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("disk_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property download() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("download", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property export1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("export1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property folder() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property funnel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("funnel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property gear() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gear", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property history() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("history", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property history1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("history1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property index_add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("index_add", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property InstallScript() As String
            Get
                Return ResourceManager.GetString("InstallScript", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property LatestVersionURL() As String
            Get
                Return ResourceManager.GetString("LatestVersionURL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property loading() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("loading", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property media_pause() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("media_pause", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property media_play_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("media_play_green", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property navigate_left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("navigate_left", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property navigate_left2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("navigate_left2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property navigate_right() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("navigate_right", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property navigate_right2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("navigate_right2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property recycle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recycle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property scroll() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scroll", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property scroll_replace() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scroll_replace", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property scroll_warning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scroll_warning", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property server_client() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("server_client", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property server_client_disconnect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("server_client_disconnect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property sql_compare_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sql_compare_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property SQL_Mode() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("SQL_Mode", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property SyntaxModes() As String
            Get
                Return ResourceManager.GetString("SyntaxModes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property table_refresh() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("table_refresh", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLAggregateRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLAggregateRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLAppRoleRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLAppRoleRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLAssemblyRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLAssemblyRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDatabaseDDLTrigger() As String
            Get
                Return ResourceManager.GetString("TSQLDatabaseDDLTrigger", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDatabaseEvents() As String
            Get
                Return ResourceManager.GetString("TSQLDatabaseEvents", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDBRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLDBRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDBTriggerRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLDBTriggerRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDDLEVENTS() As String
            Get
                Return ResourceManager.GetString("TSQLDDLEVENTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDisableTrigger() As String
            Get
                Return ResourceManager.GetString("TSQLDisableTrigger", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDropDatabaseDDLTrigger() As String
            Get
                Return ResourceManager.GetString("TSQLDropDatabaseDDLTrigger", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLDropServerDDLTrigger() As String
            Get
                Return ResourceManager.GetString("TSQLDropServerDDLTrigger", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLEnableTrigger() As String
            Get
                Return ResourceManager.GetString("TSQLEnableTrigger", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLFunctionRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLFunctionRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLHasCodeHistoryDB() As String
            Get
                Return ResourceManager.GetString("TSQLHasCodeHistoryDB", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLIndexRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLIndexRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLRoleRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLRoleRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLSchemaRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLSchemaRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLServerDDLTrigger() As String
            Get
                Return ResourceManager.GetString("TSQLServerDDLTrigger", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLServerEvents() As String
            Get
                Return ResourceManager.GetString("TSQLServerEvents", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLStoredProcedureRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLStoredProcedureRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLSynonymRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLSynonymRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLTableRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLTableRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLTriggerRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLTriggerRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLTypesRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLTypesRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLUninstallCodeHistory() As String
            Get
                Return ResourceManager.GetString("TSQLUninstallCodeHistory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLUserRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLUserRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLViewRecycleBin() As String
            Get
                Return ResourceManager.GetString("TSQLViewRecycleBin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property TSQLViews() As String
            Get
                Return ResourceManager.GetString("TSQLViews", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property UpgradeVersion1ToVersion2() As String
            Get
                Return ResourceManager.GetString("UpgradeVersion1ToVersion2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VSObject_Event() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VSObject_Event", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property wait() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wait", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property syrivan_smalllogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("syrivan_smalllogo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property syrivan_smalllogo2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("syrivan_smalllogo2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property syrivan_tsqlddlcodehistorytool() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("syrivan_tsqlddlcodehistorytool", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property syrivan_tsqlddlcodehistorytool1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("syrivan_tsqlddlcodehistorytool1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property XMLStylesheet() As String
            Get
                Return ResourceManager.GetString("XMLStylesheet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property zoom_in() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zoom_in", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property zoom_out() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zoom_out", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
