Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(EmbeddedTextLoader.DecodeText("", 60683), GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ai_budget_additional_call() As String
            Get
                Return ResourceManager.GetString("ai_budget_additional_call", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ai_budget_enterprise() As String
            Get
                Return ResourceManager.GetString("ai_budget_enterprise", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ai_budget_standard() As String
            Get
                Return ResourceManager.GetString("ai_budget_standard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ai_budget_unlimited() As String
            Get
                Return ResourceManager.GetString("ai_budget_unlimited", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property application_started_as() As String
            Get
                Return ResourceManager.GetString("application_started_as", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Backslash() As String
            Get
                Return ResourceManager.GetString("Backslash", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property basic_pdfstore_variable() As String
            Get
                Return ResourceManager.GetString("basic_pdfstore_variable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property bmpPng() As String
            Get
                Return ResourceManager.GetString("bmpPng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property certificate_exists() As String
            Get
                Return ResourceManager.GetString("certificate_exists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property certificate_missing() As String
            Get
                Return ResourceManager.GetString("certificate_missing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property check_textocr_exception() As String
            Get
                Return ResourceManager.GetString("check_textocr_exception", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property check_textocr_exception_eng() As String
            Get
                Return ResourceManager.GetString("check_textocr_exception_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property closeApp() As String
            Get
                Return ResourceManager.GetString("closeApp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectedAsDemo() As String
            Get
                Return ResourceManager.GetString("ConnectedAsDemo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectedAsEnterprise() As String
            Get
                Return ResourceManager.GetString("ConnectedAsEnterprise", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectedAsSelvolio() As String
            Get
                Return ResourceManager.GetString("ConnectedAsSelvolio", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectedAsStandard() As String
            Get
                Return ResourceManager.GetString("ConnectedAsStandard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property context_variable_for_config_name() As String
            Get
                Return ResourceManager.GetString("context_variable_for_config_name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property date_variable() As String
            Get
                Return ResourceManager.GetString("date_variable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Dateiname2() As String
            Get
                Return ResourceManager.GetString("Dateiname2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property debug() As String
            Get
                Return ResourceManager.GetString("debug", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property delete_entry() As String
            Get
                Return ResourceManager.GetString("delete_entry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property delete_entry_eng() As String
            Get
                Return ResourceManager.GetString("delete_entry_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property demo_license_keyword() As String
            Get
                Return ResourceManager.GetString("demo_license_keyword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DienstnichtlaufA() As String
            Get
                Return ResourceManager.GetString("DienstnichtlaufA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EndProgram() As String
            Get
                Return ResourceManager.GetString("EndProgram", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property enterprise_ai_keyword() As String
            Get
                Return ResourceManager.GetString("enterprise_ai_keyword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property error_localdbNotConnected() As String
            Get
                Return ResourceManager.GetString("error_localdbNotConnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property error_msg() As String
            Get
                Return ResourceManager.GetString("error_msg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errorMessage() As String
            Get
                Return ResourceManager.GetString("errorMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property errorProblemWithMysql() As String
            Get
                Return ResourceManager.GetString("errorProblemWithMysql", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ERRORS() As String
            Get
                Return ResourceManager.GetString("ERRORS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Exception() As String
            Get
                Return ResourceManager.GetString("Exception", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Exception2() As String
            Get
                Return ResourceManager.GetString("Exception2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Execption() As String
            Get
                Return ResourceManager.GetString("Execption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property expiration_date_close_eng() As String
            Get
                Return ResourceManager.GetString("expiration_date_close_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_basename_variable() As String
            Get
                Return ResourceManager.GetString("file_basename_variable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_extension_variable() As String
            Get
                Return ResourceManager.GetString("file_extension_variable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_license_issue_license_status_constant() As String
            Get
                Return ResourceManager.GetString("file_license_issue_license_status_constant", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_name_variable() As String
            Get
                Return ResourceManager.GetString("file_name_variable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_path_to_regex_documentation() As String
            Get
                Return ResourceManager.GetString("file_path_to_regex_documentation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_to_search() As String
            Get
                Return ResourceManager.GetString("file_to_search", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_to_search_eng() As String
            Get
                Return ResourceManager.GetString("file_to_search_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_to_spooler() As String
            Get
                Return ResourceManager.GetString("file_to_spooler", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property file_to_spooler_eng() As String
            Get
                Return ResourceManager.GetString("file_to_spooler_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property from() As String
            Get
                Return ResourceManager.GetString("from", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GefundeneConfig() As String
            Get
                Return ResourceManager.GetString("GefundeneConfig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property INFOS() As String
            Get
                Return ResourceManager.GetString("INFOS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property inhaber_keyword() As String
            Get
                Return ResourceManager.GetString("inhaber_keyword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ip_address_final() As String
            Get
                Return ResourceManager.GetString("ip_address_final", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property logging_new_version() As String
            Get
                Return ResourceManager.GetString("logging_new_version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property microsoft_365_from() As String
            Get
                Return ResourceManager.GetString("microsoft_365_from", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property microsoft_365_from_displayname() As String
            Get
                Return ResourceManager.GetString("microsoft_365_from_displayname", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property missing_seperation_page() As String
            Get
                Return ResourceManager.GetString("missing_seperation_page", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property missing_seperation_page_eng() As String
            Get
                Return ResourceManager.GetString("missing_seperation_page_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property modules_loading_information() As String
            Get
                Return ResourceManager.GetString("modules_loading_information", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property modules_loading_information_alt_trailer() As String
            Get
                Return ResourceManager.GetString("modules_loading_information_alt_trailer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property newPasswordSavedWillRestartApp() As String
            Get
                Return ResourceManager.GetString("newPasswordSavedWillRestartApp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property no_adminconsole_license_found() As String
            Get
                Return ResourceManager.GetString("no_adminconsole_license_found", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property no_csvserver_license_found() As String
            Get
                Return ResourceManager.GetString("no_csvserver_license_found", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NurKopieren() As String
            Get
                Return ResourceManager.GetString("NurKopieren", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property [on]() As String
            Get
                Return ResourceManager.GetString("on", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property outlook_me() As String
            Get
                Return ResourceManager.GetString("outlook_me", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property outlook_me_displayname() As String
            Get
                Return ResourceManager.GetString("outlook_me_displayname", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PdfO() As String
            Get
                Return ResourceManager.GetString("PdfO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Rename() As String
            Get
                Return ResourceManager.GetString("Rename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Rename_eng() As String
            Get
                Return ResourceManager.GetString("Rename_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property resFormDefaultvarNone() As String
            Get
                Return ResourceManager.GetString("resFormDefaultvarNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property resFormVariablenTypDefaultQueue() As String
            Get
                Return ResourceManager.GetString("resFormVariablenTypDefaultQueue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property resFormVariablenTypDocname() As String
            Get
                Return ResourceManager.GetString("resFormVariablenTypDocname", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property resFormVariablenTypDocNr() As String
            Get
                Return ResourceManager.GetString("resFormVariablenTypDocNr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property resMiscError() As String
            Get
                Return ResourceManager.GetString("resMiscError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property resMiscLoggingInit() As String
            Get
                Return ResourceManager.GetString("resMiscLoggingInit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property selvolio_keyword() As String
            Get
                Return ResourceManager.GetString("selvolio_keyword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property send_to_spooler() As String
            Get
                Return ResourceManager.GetString("send_to_spooler", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property send_to_spooler_eng() As String
            Get
                Return ResourceManager.GetString("send_to_spooler_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property service_status_running() As String
            Get
                Return ResourceManager.GetString("service_status_running", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property service_status_stopped() As String
            Get
                Return ResourceManager.GetString("service_status_stopped", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property service_status_unknown() As String
            Get
                Return ResourceManager.GetString("service_status_unknown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServiceNotFound() As String
            Get
                Return ResourceManager.GetString("ServiceNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServiceNotRunning() As String
            Get
                Return ResourceManager.GetString("ServiceNotRunning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServiceRunt() As String
            Get
                Return ResourceManager.GetString("ServiceRunt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property setsmtp_number_set_triggered() As String
            Get
                Return ResourceManager.GetString("setsmtp_number_set_triggered", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Signatureproperties_exists() As String
            Get
                Return ResourceManager.GetString("Signatureproperties_exists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Signatureproperties_missing() As String
            Get
                Return ResourceManager.GetString("Signatureproperties_missing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property smtp_server_not_set() As String
            Get
                Return ResourceManager.GetString("smtp_server_not_set", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property smtp_server_set_and_checked() As String
            Get
                Return ResourceManager.GetString("smtp_server_set_and_checked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property standard_ai_keyword() As String
            Get
                Return ResourceManager.GetString("standard_ai_keyword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property standard_cloud_share_variable() As String
            Get
                Return ResourceManager.GetString("standard_cloud_share_variable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property standard_keyword() As String
            Get
                Return ResourceManager.GetString("standard_keyword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property started_admin() As String
            Get
                Return ResourceManager.GetString("started_admin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property statusmelding() As String
            Get
                Return ResourceManager.GetString("statusmelding", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property statusmeldingen() As String
            Get
                Return ResourceManager.GetString("statusmeldingen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TextPp() As String
            Get
                Return ResourceManager.GetString("TextPp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TIFMitMetafileNa() As String
            Get
                Return ResourceManager.GetString("TIFMitMetafileNa", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TIFMitOhneMetafileNa() As String
            Get
                Return ResourceManager.GetString("TIFMitOhneMetafileNa", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property time() As String
            Get
                Return ResourceManager.GetString("time", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_base_AI() As String
            Get
                Return ResourceManager.GetString("title_base_AI", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_base_Demo() As String
            Get
                Return ResourceManager.GetString("title_base_Demo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_base_Enterprise() As String
            Get
                Return ResourceManager.GetString("title_base_Enterprise", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_base_SelvoLio() As String
            Get
                Return ResourceManager.GetString("title_base_SelvoLio", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_base_Standard() As String
            Get
                Return ResourceManager.GetString("title_base_Standard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_connectedAs() As String
            Get
                Return ResourceManager.GetString("title_connectedAs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property title_standby_alternate_name_trailer() As String
            Get
                Return ResourceManager.GetString("title_standby_alternate_name_trailer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tooManyWrongPasswords() As String
            Get
                Return ResourceManager.GetString("tooManyWrongPasswords", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property txbde() As String
            Get
                Return ResourceManager.GetString("txbde", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property txben() As String
            Get
                Return ResourceManager.GetString("txben", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property unknown_exception() As String
            Get
                Return ResourceManager.GetString("unknown_exception", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property unlimited_ai_keyword() As String
            Get
                Return ResourceManager.GetString("unlimited_ai_keyword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property URLConfig() As String
            Get
                Return ResourceManager.GetString("URLConfig", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property weblink_abby() As String
            Get
                Return ResourceManager.GetString("weblink_abby", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property weblink_regexTester() As String
            Get
                Return ResourceManager.GetString("weblink_regexTester", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property wrongPassword() As String
            Get
                Return ResourceManager.GetString("wrongPassword", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
