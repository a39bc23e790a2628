''' <summary>
''' Names shared by the Queries files.
''' </summary>
Public Class AutoprovConsts

    ''' <summary>
    ''' One member a table that the files name; DB.GetTableName gives the table's name in the
    ''' database.
    ''' </summary>
    Public Class dbTables
        ''' <summary>
        ''' Holds the table keys that the CheckDB routines pass to DB.GetTableName before each
        ''' CheckDBTable call; for example, contacts() passes ninja_contacts. Each value is spelled
        ''' the same as its member, but editing a value changes which table the matching check works
        ''' on while the member name stays the same.
        ''' </summary>
        Public Const ninja_account_credentials As String = "ninja_account_credentials"
        Public Const ninja_accounts As String = "ninja_accounts"
        Public Const ninja_agents As String = "ninja_agents"
        Public Const ninja_app_settings As String = "ninja_app_settings"
        Public Const ninja_autobackup As String = "ninja_autobackup"
        Public Const ninja_configuration As String = "ninja_configuration"
        Public Const ninja_contact_groups As String = "ninja_contact_groups"
        ''' <summary>
        ''' The contacts, files, forms and groups checks each take their table from one of these
        ''' keys.
        ''' </summary>
        Public Const ninja_contacts As String = "ninja_contacts"
        Public Const ninja_db_logs As String = "ninja_db_logs"
        Public Const ninja_files As String = "ninja_files"
        Public Const ninja_forms As String = "ninja_forms"
        Public Const ninja_groups As String = "ninja_groups"
        Public Const ninja_keys_license_codes As String = "ninja_keys_license_codes"
        ''' <summary>
        ''' From here through the phoneids_deletes key, each key has a check method of the same
        ''' name.
        ''' </summary>
        Public Const ninja_keys_license_codes_logs As String = "ninja_keys_license_codes_logs"
        Public Const ninja_keys_license_codes_params As String = "ninja_keys_license_codes_params"
        Public Const ninja_keys_license_codes_phoneids As String = "ninja_keys_license_codes_phoneids"
        Public Const ninja_keys_license_codes_phoneids_deletes As String = "ninja_keys_license_codes_phoneids_deletes"
        Public Const ninja_keys_license_error_logs As String = "ninja_keys_license_error_logs"
        Public Const ninja_keys_license_pricing As String = "ninja_keys_license_pricing"
        ''' <summary>
        ''' The customer, request, history, calculation and calculation update checks are named
        ''' exactly after their keys in this block.
        ''' </summary>
        Public Const ninja_keys_request_customers As String = "ninja_keys_request_customers"
        Public Const ninja_keys_request_license As String = "ninja_keys_request_license"
        Public Const ninja_keys_request_license_calculation As String = "ninja_keys_request_license_calculation"
        Public Const ninja_keys_request_license_calculation_cancellations As String = "ninja_keys_request_license_calculation_cancellations"
        Public Const ninja_keys_request_license_calculation_hardcopy As String = "ninja_keys_request_license_calculation_hardcopy"
        Public Const ninja_keys_request_license_calculation_updates As String = "ninja_keys_request_license_calculation_updates"
        Public Const ninja_keys_request_license_history As String = "ninja_keys_request_license_history"
        ''' <summary>
        ''' logs() runs two raw ALTER TABLE statements on the table this key resolves to before
        ''' checking it, so a changed value redirects those statements too.
        ''' </summary>
        Public Const ninja_logs As String = "ninja_logs"
        ''' <summary>
        ''' message_editor() resolves its table through this key and messages() through the next.
        ''' </summary>
        Public Const ninja_message_editor As String = "ninja_message_editor"
        Public Const ninja_messages As String = "ninja_messages"
        Public Const ninja_params As String = "ninja_params"
        Public Const ninja_poll_counter As String = "ninja_poll_counter"
        Public Const ninja_poll_incoming As String = "ninja_poll_incoming"
        Public Const ninja_poll_messages As String = "ninja_poll_messages"
        Public Const ninja_poll_reload As String = "ninja_poll_reload"
        Public Const ninja_poll_requests As String = "ninja_poll_requests"
        Public Const ninja_schemes As String = "ninja_schemes"
        ''' <summary>
        ''' xwcg_modules() checks the table from this key and xwcg_params() the table from the next,
        ''' so searching for the full key names finds both call sites.
        ''' </summary>
        Public Const ninja_xwcg_modules As String = "ninja_xwcg_modules"
        Public Const ninja_xwcg_params As String = "ninja_xwcg_params"
    End Class

End Class
