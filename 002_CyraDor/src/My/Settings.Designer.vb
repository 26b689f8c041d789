Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True"),  _
         Global.System.Configuration.SettingsManageabilityAttribute(Global.System.Configuration.SettingsManageability.Roaming)>  _
        Public Property CheckForUpdates() As Boolean
            Get
                Return CType(Me("CheckForUpdates"),Boolean)
            End Get
            Set
                Me("CheckForUpdates") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property SubscriptionID() As String
            Get
                Return CType(Me("SubscriptionID"),String)
            End Get
            Set
                Me("SubscriptionID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("jane.doe@example.com")>  _
        Public Property UserName() As String
            Get
                Return CType(Me("UserName"),String)
            End Get
            Set
                Me("UserName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Password() As String
            Get
                Return CType(Me("Password"),String)
            End Get
            Set
                Me("Password") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UserID() As String
            Get
                Return CType(Me("UserID"),String)
            End Get
            Set
                Me("UserID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property result_location() As String
            Get
                Return CType(Me("result_location"),String)
            End Get
            Set
                Me("result_location") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property UseDefaultValuesforTech() As Boolean
            Get
                Return CType(Me("UseDefaultValuesforTech"),Boolean)
            End Get
            Set
                Me("UseDefaultValuesforTech") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property PlaceHeadersOnTechResults() As Boolean
            Get
                Return CType(Me("PlaceHeadersOnTechResults"),Boolean)
            End Get
            Set
                Me("PlaceHeadersOnTechResults") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MultiMode() As Boolean
            Get
                Return CType(Me("MultiMode"),Boolean)
            End Get
            Set
                Me("MultiMode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property OHLCDataRange() As String
            Get
                Return CType(Me("OHLCDataRange"),String)
            End Get
            Set
                Me("OHLCDataRange") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VolumeDataRange() As String
            Get
                Return CType(Me("VolumeDataRange"),String)
            End Get
            Set
                Me("VolumeDataRange") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DataSheetName() As String
            Get
                Return CType(Me("DataSheetName"),String)
            End Get
            Set
                Me("DataSheetName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ResultCellSheet() As String
            Get
                Return CType(Me("ResultCellSheet"),String)
            End Get
            Set
                Me("ResultCellSheet") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DateDataRange() As String
            Get
                Return CType(Me("DateDataRange"),String)
            End Get
            Set
                Me("DateDataRange") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DateSheetName() As String
            Get
                Return CType(Me("DateSheetName"),String)
            End Get
            Set
                Me("DateSheetName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property cdlPanelAsk() As Boolean
            Get
                Return CType(Me("cdlPanelAsk"),Boolean)
            End Get
            Set
                Me("cdlPanelAsk") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property cdlTitleAsk() As String
            Get
                Return CType(Me("cdlTitleAsk"),String)
            End Get
            Set
                Me("cdlTitleAsk") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HistoricalDataOutputSelection() As String
            Get
                Return CType(Me("HistoricalDataOutputSelection"),String)
            End Get
            Set
                Me("HistoricalDataOutputSelection") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Sheet")>  _
        Public Property DownloadedDataPlacement() As String
            Get
                Return CType(Me("DownloadedDataPlacement"),String)
            End Get
            Set
                Me("DownloadedDataPlacement") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://apihost.example/marketxls/api/v1.1/")>  _
        Public Property main_url_for_api() As String
            Get
                Return CType(Me("main_url_for_api"),String)
            End Get
            Set
                Me("main_url_for_api") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LoadedSymbolsList() As String
            Get
                Return CType(Me("LoadedSymbolsList"),String)
            End Get
            Set
                Me("LoadedSymbolsList") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Group")>  _
        Public Property formula_run_mode() As String
            Get
                Return CType(Me("formula_run_mode"),String)
            End Get
            Set
                Me("formula_run_mode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property guser() As Boolean
            Get
                Return CType(Me("guser"),Boolean)
            End Get
            Set
                Me("guser") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property barchartu() As String
            Get
                Return CType(Me("barchartu"),String)
            End Get
            Set
                Me("barchartu") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property barchartp() As String
            Get
                Return CType(Me("barchartp"),String)
            End Get
            Set
                Me("barchartp") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property twtr_cnsmr_k() As String
            Get
                Return CType(Me("twtr_cnsmr_k"),String)
            End Get
            Set
                Me("twtr_cnsmr_k") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property twtr_cnsmr_scrt() As String
            Get
                Return CType(Me("twtr_cnsmr_scrt"),String)
            End Get
            Set
                Me("twtr_cnsmr_scrt") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property twtr_ccss_tkn() As String
            Get
                Return CType(Me("twtr_ccss_tkn"),String)
            End Get
            Set
                Me("twtr_ccss_tkn") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property twtr_ccss_tkn_scrt() As String
            Get
                Return CType(Me("twtr_ccss_tkn_scrt"),String)
            End Get
            Set
                Me("twtr_ccss_tkn_scrt") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property twtr_txt_jnr() As String
            Get
                Return CType(Me("twtr_txt_jnr"),String)
            End Get
            Set
                Me("twtr_txt_jnr") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property twtr_send_media() As Boolean
            Get
                Return CType(Me("twtr_send_media"),Boolean)
            End Get
            Set
                Me("twtr_send_media") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property stk_twits_code() As String
            Get
                Return CType(Me("stk_twits_code"),String)
            End Get
            Set
                Me("stk_twits_code") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property stk_twits_access_code() As String
            Get
                Return CType(Me("stk_twits_access_code"),String)
            End Get
            Set
                Me("stk_twits_access_code") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property autoupdaterefs() As String
            Get
                Return CType(Me("autoupdaterefs"),String)
            End Get
            Set
                Me("autoupdaterefs") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property barchartondemandkey() As String
            Get
                Return CType(Me("barchartondemandkey"),String)
            End Get
            Set
                Me("barchartondemandkey") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property bc_rtd_mode() As Boolean
            Get
                Return CType(Me("bc_rtd_mode"),Boolean)
            End Get
            Set
                Me("bc_rtd_mode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property qm_username() As String
            Get
                Return CType(Me("qm_username"),String)
            End Get
            Set
                Me("qm_username") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property qm_password() As String
            Get
                Return CType(Me("qm_password"),String)
            End Get
            Set
                Me("qm_password") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property qm_rtd_mode() As Boolean
            Get
                Return CType(Me("qm_rtd_mode"),Boolean)
            End Get
            Set
                Me("qm_rtd_mode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property intrinio_username() As String
            Get
                Return CType(Me("intrinio_username"),String)
            End Get
            Set
                Me("intrinio_username") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property intrinio_password() As String
            Get
                Return CType(Me("intrinio_password"),String)
            End Get
            Set
                Me("intrinio_password") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property qm_show_data_replace_warning() As Boolean
            Get
                Return CType(Me("qm_show_data_replace_warning"),Boolean)
            End Get
            Set
                Me("qm_show_data_replace_warning") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Enter python interpreters path. Like C:\ProgramData\Anaconda2\python.exe")>  _
        Public Property python_path() As String
            Get
                Return CType(Me("python_path"),String)
            End Get
            Set
                Me("python_path") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property portfolio_database_path() As String
            Get
                Return CType(Me("portfolio_database_path"),String)
            End Get
            Set
                Me("portfolio_database_path") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("YOUR_QM_WEBMASTER_ID_PRO")>  _
        Public Property qm_webmaster_id_pro() As String
            Get
                Return CType(Me("qm_webmaster_id_pro"),String)
            End Get
            Set
                Me("qm_webmaster_id_pro") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property qm_pro_mode() As Boolean
            Get
                Return CType(Me("qm_pro_mode"),Boolean)
            End Get
            Set
                Me("qm_pro_mode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property formatticks() As Boolean
            Get
                Return CType(Me("formatticks"),Boolean)
            End Get
            Set
                Me("formatticks") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property DataCenter() As Integer
            Get
                Return CType(Me("DataCenter"),Integer)
            End Get
            Set
                Me("DataCenter") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property BenzingaUserName() As String
            Get
                Return CType(Me("BenzingaUserName"),String)
            End Get
            Set
                Me("BenzingaUserName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property BenzingaPassword() As String
            Get
                Return CType(Me("BenzingaPassword"),String)
            End Get
            Set
                Me("BenzingaPassword") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UDUserName() As String
            Get
                Return CType(Me("UDUserName"),String)
            End Get
            Set
                Me("UDUserName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UDPassword() As String
            Get
                Return CType(Me("UDPassword"),String)
            End Get
            Set
                Me("UDPassword") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString)>  _
        Public ReadOnly Property marketxlsConnectionString() As String
            Get
                Return CType(Me("marketxlsConnectionString"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString)>  _
        Public ReadOnly Property marketxls_hfdataConnectionString() As String
            Get
                Return CType(Me("marketxls_hfdataConnectionString"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible),  _
         Global.System.Configuration.DefaultSettingValueAttribute("YOUR_QM_WEBMASTER_ID")>  _
        Public Property qm_webmaster_id() As String
            Get
                Return CType(Me("qm_webmaster_id"),String)
            End Get
            Set
                Me("qm_webmaster_id") = value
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
        Friend ReadOnly Property Settings() As Global.CyraDor.My.MySettings
            Get
                Return Global.CyraDor.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
