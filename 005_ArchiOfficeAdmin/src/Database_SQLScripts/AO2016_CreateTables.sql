-- Create-tables script for a new data file. frmNewdatabase (005) runs it through
-- AONewDB.gf_CreateTables (006), which splits it into batches on the lines between them and runs
-- each batch in order. Every table and column that the code reads or writes, with the types the
-- code implies; keys as the code uses them. The batch of the event copy table runs only in conversion mode.
-- The procedures at the end are the ones the code calls by name. Tables that classes read by
-- position (SELECT * into LoadFromReader: contact, communications, contact_misc) keep that order.
CREATE TABLE [dbo].[account_code] (
	[account_code_id] uniqueidentifier NOT NULL,
	[account_type] nvarchar(255) NULL,
	[code] nvarchar(255) NULL,
	[cost_rate] float NULL,
	[default_amount] float NULL,
	[default_quantity] int NULL,
	[emp_reimbursable] int NULL,
	[mark_up] int NULL,
	[modify_date] datetime NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[qblinkid] nvarchar(255) NULL,
	CONSTRAINT [PK_account_code] PRIMARY KEY ([account_code_id])
)
GO
CREATE TABLE [dbo].[accounting] (
	[accounting_id] uniqueidentifier NOT NULL,
	[account_memo_format] nvarchar(255) NULL,
	[account_name_format] nvarchar(255) NULL,
	[account_name_format_sample] nvarchar(255) NULL,
	[export_type] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[qblinkid] nvarchar(255) NULL,
	[unlock_accounting_process] int NULL,
	[use_qbooks_sync] int NULL,
	CONSTRAINT [PK_accounting] PRIMARY KEY ([accounting_id])
)
GO
CREATE TABLE [dbo].[address] (
	[address_id] uniqueidentifier NOT NULL,
	[address1] nvarchar(255) NULL,
	[address2] nvarchar(255) NULL,
	[billing_flag] int NULL,
	[city] nvarchar(255) NULL,
	[company_name] nvarchar(255) NULL,
	[contact_id] uniqueidentifier NULL,
	[country] nvarchar(255) NULL,
	[directory_flag] int NULL,
	[first_name] nvarchar(255) NULL,
	[last_name] nvarchar(255) NULL,
	[mailing_flag] int NULL,
	[middle_initial] nvarchar(255) NULL,
	[modify_date] datetime NULL,
	[ol_Client_ID] int NULL,
	[salutation] nvarchar(255) NULL,
	[state] nvarchar(255) NULL,
	[sync_flag] int NULL,
	[tab_name] nvarchar(255) NULL,
	[tab_number] int NULL,
	[zip] nvarchar(255) NULL,
	CONSTRAINT [PK_address] PRIMARY KEY ([address_id])
)
GO
CREATE TABLE [dbo].[AOSTable] (
	[ParamName] nvarchar(255) NULL,
	[ParamValue] nvarchar(max) NULL
)
GO
CREATE TABLE [dbo].[aousers] (
	[aouser_id] uniqueidentifier NULL,
	[user_id] uniqueidentifier NULL,
	[misc1] nvarchar(255) NULL,
	[misc2] nvarchar(255) NULL,
	[logintime] datetime NULL
)
GO
CREATE TABLE [dbo].[calendar_category] (
	[calendar_category_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_calendar_category] PRIMARY KEY ([calendar_category_id])
)
GO
CREATE TABLE [dbo].[chart] (
	[chart_id] uniqueidentifier NOT NULL,
	[chart_name] nvarchar(255) NULL,
	CONSTRAINT [PK_chart] PRIMARY KEY ([chart_id])
)
GO
CREATE TABLE [dbo].[chart_categories] (
	[chart_category_id] uniqueidentifier NOT NULL,
	[flag_system] int NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_chart_categories] PRIMARY KEY ([chart_category_id])
)
GO
CREATE TABLE [dbo].[chart_series] (
	[series_id] uniqueidentifier NOT NULL,
	[chart_id] uniqueidentifier NULL,
	[series_label] nvarchar(255) NULL,
	[series_sql_query] nvarchar(max) NULL,
	CONSTRAINT [PK_chart_series] PRIMARY KEY ([series_id])
)
GO
CREATE TABLE [dbo].[chart_series_param] (
	[chart_series_param_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_chart_series_param] PRIMARY KEY ([chart_series_param_id])
)
GO
CREATE TABLE [dbo].[chartfilters] (
	[chart_filter_id] uniqueidentifier NOT NULL,
	[chargeStatus] int NULL,
	[chart_id] uniqueidentifier NULL,
	[datefrom] datetime NULL,
	[dateto] datetime NULL,
	[departmentfilter] nvarchar(max) NULL,
	[filter_range] nvarchar(255) NULL,
	[flagActiveProjects] int NULL,
	[flagExcludeCurMonth] int NULL,
	[form_name] nvarchar(255) NULL,
	[leaderFilter] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	[reimbStatus] int NULL,
	[user_id] uniqueidentifier NULL,
	[userfilter] nvarchar(max) NULL,
	CONSTRAINT [PK_chartfilters] PRIMARY KEY ([chart_filter_id])
)
GO
CREATE TABLE [dbo].[communications] (
	[communication_id] uniqueidentifier NOT NULL,
	[ol_client_id] int NULL,
	[description] nvarchar(max) NULL,
	[extension] nvarchar(255) NULL,
	[communication_type_id] uniqueidentifier NULL,
	[sort_order] int NULL,
	[shuffle] int NULL,
	[address_id] uniqueidentifier NULL,
	[contact_id] uniqueidentifier NULL,
	[system_type_id] int NULL,
	[qblinkid] nvarchar(255) NULL,
	CONSTRAINT [PK_communications] PRIMARY KEY ([communication_id])
)
GO
CREATE TABLE [dbo].[contact] (
	[contact_name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[company_name] nvarchar(255) NULL,
	[contact_id] uniqueidentifier NOT NULL,
	[category] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	[terms] uniqueidentifier NULL,
	[account_number] nvarchar(255) NULL,
	[job_title] nvarchar(255) NULL,
	[clc_primarycommunication] nvarchar(255) NULL,
	[first_name] nvarchar(255) NULL,
	[last_name] nvarchar(255) NULL,
	[salutation] nvarchar(255) NULL,
	[name_suffix] nvarchar(255) NULL,
	[middle_initial] nvarchar(255) NULL,
	[clc_flag_active] int NULL,
	[clc_flag_sync] int NULL,
	[flag_lock] int NULL,
	[clc_contact_name_display] nvarchar(255) NULL,
	[clc_sync_method] nvarchar(255) NULL,
	[misc_comments] nvarchar(max) NULL,
	[misc_keywords] nvarchar(255) NULL,
	[misc_referred] nvarchar(255) NULL,
	[misc_assignedto] uniqueidentifier NULL,
	[misc_image] nvarchar(255) NULL,
	[create_date] datetime NULL,
	[modify_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[modified_by_id] uniqueidentifier NULL,
	[clc_flag_billing] nvarchar(max) NULL,
	[qb_id] nvarchar(255) NULL,
	[clc_account_balance] float NULL,
	[contact_type] nvarchar(255) NULL,
	[old_fmp_id] uniqueidentifier NULL,
	[qblinkid] nvarchar(255) NULL,
	[clc_primary_communication] nvarchar(255) NULL,
	[clc_retainer_balance] float NULL,
	CONSTRAINT [PK_contact] PRIMARY KEY ([contact_id])
)
GO
CREATE TABLE [dbo].[contact_checkbox] (
	[contact_check_box_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[is_selected] int NULL,
	[is_visible] int NULL,
	[ol_client_id] int NULL,
	[sort_order] int NULL,
	[vl_values_id] uniqueidentifier NULL,
	CONSTRAINT [PK_contact_checkbox] PRIMARY KEY ([contact_check_box_id])
)
GO
CREATE TABLE [dbo].[contact_misc] (
	[contacts_misc_id] uniqueidentifier NOT NULL,
	[field_name] nvarchar(255) NULL,
	[field_value] nvarchar(max) NULL,
	[sort_order] int NULL,
	[shuffle] int NULL,
	[image] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[contact_id] uniqueidentifier NULL,
	[notes_secure] nvarchar(max) NULL,
	CONSTRAINT [PK_contact_misc] PRIMARY KEY ([contacts_misc_id])
)
GO
CREATE TABLE [dbo].[dev] (
	[dev_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_dev] PRIMARY KEY ([dev_id])
)
GO
CREATE TABLE [dbo].[document] (
	[document_id] uniqueidentifier NOT NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_file_ext] nvarchar(255) NULL,
	[clc_file_size] nvarchar(255) NULL,
	[clc_file_type] nvarchar(255) NULL,
	[clc_file_type_icon] nvarchar(255) NULL,
	[clc_file_type_icon_fullsize] nvarchar(255) NULL,
	[clc_file_type_id] uniqueidentifier NULL,
	[clc_project_folder] nvarchar(255) NULL,
	[clc_project_id] uniqueidentifier NULL,
	[clc_project_name] nvarchar(255) NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[create_date] datetime NULL,
	[create_key] nvarchar(255) NULL,
	[created_by_id] uniqueidentifier NULL,
	[default_contact_id] uniqueidentifier NULL,
	[description] nvarchar(max) NULL,
	[doc_path] nvarchar(255) NULL,
	[document_date] datetime NULL,
	[document_status] nvarchar(255) NULL,
	[file_name] nvarchar(255) NULL,
	[file_storage_structure] nvarchar(255) NULL,
	[file_unc_path] nvarchar(255) NULL,
	[flag_use] float NULL,
	[is_attachment] int NULL,
	[is_email] int NULL,
	[is_folder] int NULL,
	[is_link] int NULL,
	[last_viewed_by_id] uniqueidentifier NULL,
	[last_viewed_date] datetime NULL,
	[lock_status] nvarchar(255) NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	[parent_id] uniqueidentifier NULL,
	[pref_document_template_id] uniqueidentifier NULL,
	[pref_document_type_id] uniqueidentifier NULL,
	[proposal_use_flag] int NULL,
	[record_type] nvarchar(255) NULL,
	[sequence_nr] smallint NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	[source] nvarchar(255) NULL,
	[temp_internal] int NULL,
	[thumbnail] int NULL,
	[title] nvarchar(255) NULL,
	[use_v9filepath] int NULL,
	[zip_password] nvarchar(255) NULL,
	CONSTRAINT [PK_document] PRIMARY KEY ([document_id])
)
GO
CREATE TABLE [dbo].[document_access] (
	[document_access_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_document_access] PRIMARY KEY ([document_access_id])
)
GO
CREATE TABLE [dbo].[document_contact] (
	[document_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[document_id] uniqueidentifier NULL,
	[is_default_contact] int NULL,
	[ol_client_id] int NULL,
	[project_id] uniqueidentifier NULL,
	CONSTRAINT [PK_document_contact] PRIMARY KEY ([document_contact_id])
)
GO
CREATE TABLE [dbo].[document_project] (
	[document_project_id] uniqueidentifier NOT NULL,
	[document_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[project_id] uniqueidentifier NULL,
	CONSTRAINT [PK_document_project] PRIMARY KEY ([document_project_id])
)
GO
CREATE TABLE [dbo].[document_security] (
	[document_security_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_document_security] PRIMARY KEY ([document_security_id])
)
GO
CREATE TABLE [dbo].[document_security_group] (
	[document_security_group_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_document_security_group] PRIMARY KEY ([document_security_group_id])
)
GO
CREATE TABLE [dbo].[drawing] (
	[drawing_id] uniqueidentifier NOT NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_created_by_name] nvarchar(255) NULL,
	[clc_project_name] nvarchar(255) NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[comments] nvarchar(max) NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[date_issued] datetime NULL,
	[drawing_nr] nvarchar(255) NULL,
	[latest_revision] nvarchar(255) NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[notes] nvarchar(max) NULL,
	[ol_client_id] smallint NULL,
	[status_id] uniqueidentifier NULL,
	[title] nvarchar(255) NULL,
	CONSTRAINT [PK_drawing] PRIMARY KEY ([drawing_id])
)
GO
CREATE TABLE [dbo].[drawing_contact] (
	[drawing_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[drawing_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	CONSTRAINT [PK_drawing_contact] PRIMARY KEY ([drawing_contact_id])
)
GO
CREATE TABLE [dbo].[drawing_document] (
	[drawing_document_id] uniqueidentifier NOT NULL,
	[document_id] uniqueidentifier NULL,
	[drawing_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	CONSTRAINT [PK_drawing_document] PRIMARY KEY ([drawing_document_id])
)
GO
CREATE TABLE [dbo].[drawing_project] (
	[drawing_project_id] uniqueidentifier NOT NULL,
	[drawing_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	CONSTRAINT [PK_drawing_project] PRIMARY KEY ([drawing_project_id])
)
GO
CREATE TABLE [dbo].[email] (
	[email_id] uniqueidentifier NOT NULL,
	[category] nvarchar(255) NULL,
	[clc_project_name] nvarchar(255) NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[document_id] uniqueidentifier NULL,
	[email_bcc] nvarchar(max) NULL,
	[email_cc] nvarchar(max) NULL,
	[email_date] datetime NULL,
	[email_format_type] nvarchar(255) NULL,
	[email_from] nvarchar(255) NULL,
	[email_html_body] nvarchar(max) NULL,
	[email_path] nvarchar(255) NULL,
	[email_sent_on] datetime NULL,
	[email_status] nvarchar(255) NULL,
	[email_subject] nvarchar(255) NULL,
	[email_text_body] nvarchar(max) NULL,
	[email_to] nvarchar(max) NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	[receive_date] datetime NULL,
	CONSTRAINT [PK_email] PRIMARY KEY ([email_id])
)
GO
CREATE TABLE [dbo].[email_attachment] (
	[email_attachment_id] uniqueidentifier NOT NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[document_id] uniqueidentifier NULL,
	[email_id] uniqueidentifier NULL,
	[filename_encoded] nvarchar(255) NULL,
	[filename_original] nvarchar(255) NULL,
	[filename_used] nvarchar(255) NULL,
	[filepath] nvarchar(255) NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	CONSTRAINT [PK_email_attachment] PRIMARY KEY ([email_attachment_id])
)
GO
CREATE TABLE [dbo].[event] (
	[event_id] int IDENTITY(1,1) NOT NULL,
	[all_day_event] int NULL,
	[clc_assigned_contact] nvarchar(255) NULL,
	[clc_assigned_user] nvarchar(255) NULL,
	[clc_duration] float NULL,
	[clc_event_conflict] int NULL,
	[clc_eventstatus] nvarchar(255) NULL,
	[clc_flag_outlook] smallint NULL,
	[clc_project_name] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[comments] nvarchar(max) NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[csi_description] nvarchar(255) NULL,
	[csi_id] int NULL,
	[description] nvarchar(max) NULL,
	[duration] float NULL,
	[end_datetime] datetime NULL,
	[end_time] nvarchar(255) NULL,
	[event_date] datetime NULL,
	[event_recurrence_id] uniqueidentifier NULL,
	[event_type] nvarchar(255) NULL,
	[event_type_id] uniqueidentifier NULL,
	[flag_all_day_event] int NULL,
	[flag_progress_done] int NULL,
	[flag_repeating_event] int NULL,
	[GUIDevent_id] uniqueidentifier NULL,
	[IsUTC] int NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[pref_milestone_id] uniqueidentifier NULL,
	[progress_done_date] datetime NULL,
	[project_id] uniqueidentifier NULL,
	[Recurrence_id] uniqueidentifier NULL,
	[rfi_id] uniqueidentifier NULL,
	[sort_order] float NULL,
	[start_datetime] datetime NULL,
	[start_time] nvarchar(255) NULL,
	[submittal_id] uniqueidentifier NULL,
	[task_id] uniqueidentifier NULL,
	[user_ids] uniqueidentifier NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_user] nvarchar(255) NULL,
	CONSTRAINT [PK_event] PRIMARY KEY ([event_id])
)
GO
CREATE TABLE [dbo].[event_temp] (
	[event_id] int IDENTITY(1,1) NOT NULL,
	[all_day_event] int NULL,
	[clc_assigned_contact] nvarchar(255) NULL,
	[clc_assigned_user] nvarchar(255) NULL,
	[clc_duration] float NULL,
	[clc_event_conflict] int NULL,
	[clc_eventstatus] nvarchar(255) NULL,
	[clc_flag_outlook] smallint NULL,
	[clc_project_name] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[comments] nvarchar(max) NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[csi_description] nvarchar(255) NULL,
	[csi_id] int NULL,
	[description] nvarchar(max) NULL,
	[duration] float NULL,
	[end_datetime] datetime NULL,
	[end_time] nvarchar(255) NULL,
	[event_date] datetime NULL,
	[event_recurrence_id] uniqueidentifier NULL,
	[event_type] nvarchar(255) NULL,
	[event_type_id] uniqueidentifier NULL,
	[flag_all_day_event] int NULL,
	[flag_progress_done] int NULL,
	[flag_repeating_event] int NULL,
	[GUIDevent_id] uniqueidentifier NULL,
	[IsUTC] int NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[pref_milestone_id] uniqueidentifier NULL,
	[progress_done_date] datetime NULL,
	[project_id] uniqueidentifier NULL,
	[Recurrence_id] uniqueidentifier NULL,
	[rfi_id] uniqueidentifier NULL,
	[sort_order] float NULL,
	[start_datetime] datetime NULL,
	[start_time] nvarchar(255) NULL,
	[submittal_id] uniqueidentifier NULL,
	[task_id] uniqueidentifier NULL,
	[user_ids] uniqueidentifier NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_user] nvarchar(255) NULL,
	CONSTRAINT [PK_event_temp] PRIMARY KEY ([event_id])
)
GO
CREATE TABLE [dbo].[event_attendee] (
	[event_attendee_id] uniqueidentifier NOT NULL,
	[clc_event_conflict] int NULL,
	[clc_user_name] nvarchar(255) NULL,
	[contact_id] nvarchar(255) NULL,
	[description] nvarchar(max) NULL,
	[event_id] int NULL,
	[ol_client_id] int NULL,
	[user_id] uniqueidentifier NULL,
	[username] nvarchar(255) NULL,
	CONSTRAINT [PK_event_attendee] PRIMARY KEY ([event_attendee_id])
)
GO
CREATE TABLE [dbo].[event_document] (
	[event_document_id] uniqueidentifier NOT NULL,
	[document_id] uniqueidentifier NULL,
	[event_id] bigint NULL,
	[ol_client_id] smallint NULL,
	CONSTRAINT [PK_event_document] PRIMARY KEY ([event_document_id])
)
GO
CREATE TABLE [dbo].[event_recurrence] (
	[event_recurrence_id] uniqueidentifier NOT NULL,
	[DayofMonth] nvarchar(255) NULL,
	[days_of_week] nvarchar(255) NULL,
	[frequency] nvarchar(255) NULL,
	[MonthofYear] nvarchar(255) NULL,
	[number_of_occurrences] nvarchar(255) NULL,
	[occurrence_end_by] nvarchar(255) NULL,
	[pattern] nvarchar(255) NULL,
	[pattern_type] nvarchar(255) NULL,
	[qualifier] nvarchar(255) NULL,
	[range_type] nvarchar(255) NULL,
	[Recurrence_id] uniqueidentifier NULL,
	[start_datetime] nvarchar(255) NULL,
	[stop_datetime] nvarchar(255) NULL,
	CONSTRAINT [PK_event_recurrence] PRIMARY KEY ([event_recurrence_id])
)
GO
CREATE TABLE [dbo].[event_type] (
	[event_type_id] uniqueidentifier NOT NULL,
	[name] nvarchar(255) NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_event_type] PRIMARY KEY ([event_type_id])
)
GO
CREATE TABLE [dbo].[file_assets] (
	[file_assets_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_file_assets] PRIMARY KEY ([file_assets_id])
)
GO
CREATE TABLE [dbo].[home] (
	[home_id] uniqueidentifier NOT NULL,
	[flag_system] int NULL,
	[home_desc] nvarchar(255) NULL,
	[home_divider_location] int NULL,
	[home_master_formname] nvarchar(255) NULL,
	[home_master_id] uniqueidentifier NULL,
	[home_name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_home] PRIMARY KEY ([home_id])
)
GO
CREATE TABLE [dbo].[home_elements] (
	[home_element_id] uniqueidentifier NOT NULL,
	[chart_id] uniqueidentifier NULL,
	[element_desc] nvarchar(255) NULL,
	[element_form_id] nvarchar(255) NULL,
	[element_form_name] nvarchar(255) NULL,
	[element_name] nvarchar(255) NULL,
	[element_type] nvarchar(255) NULL,
	[home_id] uniqueidentifier NULL,
	[master_item_id] uniqueidentifier NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_home_elements] PRIMARY KEY ([home_element_id])
)
GO
CREATE TABLE [dbo].[home_master] (
	[home_master_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[form_name] nvarchar(255) NULL,
	[home_id] uniqueidentifier NULL,
	CONSTRAINT [PK_home_master] PRIMARY KEY ([home_master_id])
)
GO
CREATE TABLE [dbo].[home_master_items] (
	[home_master_item_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[form_name] nvarchar(255) NULL,
	[item_type] nvarchar(255) NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_home_master_items] PRIMARY KEY ([home_master_item_id])
)
GO
CREATE TABLE [dbo].[home_master_tabs] (
	[home_master_tabs_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_home_master_tabs] PRIMARY KEY ([home_master_tabs_id])
)
GO
CREATE TABLE [dbo].[import_destination] (
	[import_destination_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_import_destination] PRIMARY KEY ([import_destination_id])
)
GO
CREATE TABLE [dbo].[import_source] (
	[import_source_id] uniqueidentifier NOT NULL,
	[field_name] nvarchar(255) NULL,
	[import_destination_id] uniqueidentifier NULL,
	[import_template_id] uniqueidentifier NULL,
	[import_type_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_import_source] PRIMARY KEY ([import_source_id])
)
GO
CREATE TABLE [dbo].[import_template] (
	[import_template_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[import_type_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[sort_order] int NULL,
	[title] nvarchar(255) NULL,
	CONSTRAINT [PK_import_template] PRIMARY KEY ([import_template_id])
)
GO
CREATE TABLE [dbo].[invoice] (
	[invoice_id] uniqueidentifier NOT NULL,
	[account_balance] float NULL,
	[adjust_credit_payments] float NULL,
	[adjust_payments_received] float NULL,
	[adjust_previous_balance] float NULL,
	[adjust_refund_amount] float NULL,
	[adjust_total_charges] float NULL,
	[alt_invoice_number] nvarchar(255) NULL,
	[billoptexpmarkuptype] nvarchar(255) NULL,
	[billoptexpmarkupvalue] float NULL,
	[cap_amount] float NULL,
	[clc_balance_due] float NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_days_past_due] int NULL,
	[clc_due_date] datetime NULL,
	[clc_last_invoice_amount] float NULL,
	[clc_last_invoice_date] datetime NULL,
	[clc_leader_name] nvarchar(255) NULL,
	[clc_outstanding] float NULL,
	[clc_principle_name] nvarchar(255) NULL,
	[clc_project_name] nvarchar(255) NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[clc_total_adjustment] float NULL,
	[clc_total_adjustments] float NULL,
	[clc_total_tax] float NULL,
	[contact_id] uniqueidentifier NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[credit_payment] float NULL,
	[cutoff_date] datetime NULL,
	[expense_amount] float NULL,
	[expense_markup_amount] float NULL,
	[expense_tax_percent] float NULL,
	[flag_accounting_export] int NULL,
	[flag_detaileddraft] int NULL,
	[flag_draft] int NULL,
	[flag_finalized] int NULL,
	[flag_fully_paid] int NULL,
	[flag_selected_invoice] int NULL,
	[flag_show_additional] int NULL,
	[flag_show_basic] int NULL,
	[in_proj] uniqueidentifier NULL,
	[interest] float NULL,
	[invoice_amount] float NULL,
	[invoice_date] datetime NULL,
	[invoice_filename] nvarchar(255) NULL,
	[invoice_method] nvarchar(255) NULL,
	[invoice_number] nvarchar(255) NULL,
	[invoice_paid] float NULL,
	[invoice_remaining] float NULL,
	[invoice_system_message] nvarchar(max) NULL,
	[invoice_title] nvarchar(255) NULL,
	[is_legacy_invoice] int NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[no_cap_amount] float NULL,
	[ol_client_id] int NULL,
	[payment_received] float NULL,
	[payment_terms] uniqueidentifier NULL,
	[previous_balance] float NULL,
	[principle_id] uniqueidentifier NULL,
	[project_id] uniqueidentifier NULL,
	[project_number] nvarchar(255) NULL,
	[qb_id] nvarchar(255) NULL,
	[qblinkid] nvarchar(255) NULL,
	[refund_amount] float NULL,
	[remit_date] datetime NULL,
	[retainer_balance] float NULL,
	[retainer_payment_from] float NULL,
	[retainer_payment_to] float NULL,
	[retainer_refund] float NULL,
	[service_tax_percent] float NULL,
	[tax_amount1] float NULL,
	[tax_amount2] float NULL,
	[terms] uniqueidentifier NULL,
	[time_amount] float NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_invoice] PRIMARY KEY ([invoice_id])
)
GO
CREATE TABLE [dbo].[invoice_defaults] (
	[invoice_defaults_id] uniqueidentifier NOT NULL,
	[billing_eff_target_prcnt] float NULL,
	[billing_period_timespan] nvarchar(255) NULL,
	[expense_markup] float NULL,
	[expense_markup_use_percent] int NULL,
	[flag_inv_incmplt_slips_expense] int NULL,
	[flag_inv_incmplt_slips_time] int NULL,
	[flag_show_detailed_draft] int NULL,
	[flag_show_header_footer] int NULL,
	[interest_terms_days] int NULL,
	[invoice_balance_due] int NULL,
	[invoice_number] nvarchar(255) NULL,
	[invoice_output_method] nvarchar(255) NULL,
	[invoice_report] uniqueidentifier NULL,
	[invoices_path_mac] nvarchar(255) NULL,
	[invoices_path_pc] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[payment_terms_days] uniqueidentifier NULL,
	[pref_invoice_output] int NULL,
	[slips_require_approval] int NULL,
	[start_of_week_day_number] int NULL,
	[timer_round_to_minutes] int NULL,
	CONSTRAINT [PK_invoice_defaults] PRIMARY KEY ([invoice_defaults_id])
)
GO
CREATE TABLE [dbo].[invoice_lineitems] (
	[invoice_lineitem_id] uniqueidentifier NOT NULL,
	[amount] decimal(18, 4) NULL,
	[clc_actual_percent] decimal(18, 4) NULL,
	[clc_budget_fees_fixed] decimal(18, 4) NULL,
	[clc_budget_percent] decimal(18, 4) NULL,
	[clc_invoiced_fees_fixed] decimal(18, 4) NULL,
	[clc_invoiced_fees_remaining] decimal(18, 4) NULL,
	[clc_invoiced_percent] decimal(18, 4) NULL,
	[flag_cap] int NULL,
	[flag_show_on_invoice] int NULL,
	[invoice_bill_fees] decimal(18, 4) NULL,
	[invoice_bill_percent] decimal(18, 4) NULL,
	[invoice_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[node_expanded_for_billing] int NULL,
	[ol_client_id] int NULL,
	[project_id] uniqueidentifier NULL,
	[project_jobcode_id] uniqueidentifier NULL,
	[project_phase_id] uniqueidentifier NULL,
	[qblinkid] nvarchar(255) NULL,
	CONSTRAINT [PK_invoice_lineitems] PRIMARY KEY ([invoice_lineitem_id])
)
GO
CREATE TABLE [dbo].[invoice_options] (
	[invoice_options_id] uniqueidentifier NOT NULL,
	[adjustment_amount] float NULL,
	[adjustment_apply_to] float NULL,
	[adjustment_by] smallint NULL,
	[adjustment_description] nvarchar(max) NULL,
	[adjustment_type] smallint NULL,
	[charge_status] nvarchar(255) NULL,
	[date_range_from] datetime NULL,
	[date_range_to] datetime NULL,
	[dsedpe_rate] float NULL,
	[dsedpe_type] nvarchar(255) NULL,
	[expense_markup_amount] float NULL,
	[expense_markup_by] smallint NULL,
	[flag_cap] smallint NULL,
	[flag_compound_interest] smallint NULL,
	[flag_include_statement] smallint NULL,
	[flag_invoice_exp] smallint NULL,
	[flag_invoice_exp_qtyrate] smallint NULL,
	[flag_invoice_msg_top] smallint NULL,
	[flag_invoice_time] smallint NULL,
	[flag_invoice_time_showhrs] smallint NULL,
	[flag_invoice_time_showrate] smallint NULL,
	[flag_show_fee_calc] smallint NULL,
	[flag_show_retainer] int NULL,
	[flag_Show_Task] int NULL,
	[hourly_cap_amount] float NULL,
	[interest_rate] float NULL,
	[interest_terms] uniqueidentifier NULL,
	[invoice_balance_due] smallint NULL,
	[invoice_exp_method] smallint NULL,
	[invoice_id] uniqueidentifier NULL,
	[invoice_message] nvarchar(max) NULL,
	[invoice_method] nvarchar(255) NULL,
	[invoice_output] smallint NULL,
	[invoice_report] uniqueidentifier NULL,
	[invoice_summarize_by] smallint NULL,
	[invoice_time_method] smallint NULL,
	[invoice_title] nvarchar(255) NULL,
	[last_invoice_amount] float NULL,
	[last_invoice_date] datetime NULL,
	[last_invoice_no] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[payment_terms] uniqueidentifier NULL,
	[poc_fees_clc] float NULL,
	[poc_percent] float NULL,
	[poc_value] float NULL,
	[previous_balance] float NULL,
	[project_balance_adjustment] float NULL,
	[project_id] uniqueidentifier NULL,
	[show_optional_report] smallint NULL,
	[tax_method] nvarchar(255) NULL,
	[tax_rate1] float NULL,
	[tax_rate2] float NULL,
	[tax_rate_exp] float NULL,
	[tax_rate_time] float NULL,
	[unit_cost_rate] float NULL,
	[unit_cost_size] float NULL,
	[unit_cost_units] nvarchar(255) NULL,
	CONSTRAINT [PK_invoice_options] PRIMARY KEY ([invoice_options_id])
)
GO
CREATE TABLE [dbo].[note] (
	[note_id] uniqueidentifier NOT NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_note_type] nvarchar(255) NULL,
	[clc_project_id] uniqueidentifier NULL,
	[clc_project_name] nvarchar(255) NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[note_comment] nvarchar(max) NULL,
	[ol_client_id] smallint NULL,
	[pref_note_type_id] uniqueidentifier NULL,
	CONSTRAINT [PK_note] PRIMARY KEY ([note_id])
)
GO
CREATE TABLE [dbo].[note_contact] (
	[note_contact_id] uniqueidentifier NOT NULL,
	[clc_contact_fullname] nvarchar(255) NULL,
	[contact_id] uniqueidentifier NULL,
	[note_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	CONSTRAINT [PK_note_contact] PRIMARY KEY ([note_contact_id])
)
GO
CREATE TABLE [dbo].[note_document] (
	[note_document_id] uniqueidentifier NOT NULL,
	[document_id] uniqueidentifier NULL,
	[note_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	CONSTRAINT [PK_note_document] PRIMARY KEY ([note_document_id])
)
GO
CREATE TABLE [dbo].[note_project] (
	[note_project_id] uniqueidentifier NOT NULL,
	[note_id] uniqueidentifier NULL,
	[note_id_old] nvarchar(255) NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	CONSTRAINT [PK_note_project] PRIMARY KEY ([note_project_id])
)
GO
CREATE TABLE [dbo].[ol_client] (
	[id] uniqueidentifier NOT NULL,
	[address1] nvarchar(255) NULL,
	[address2] nvarchar(255) NULL,
	[backup_daily_hour] int NULL,
	[backup_flag_active] int NULL,
	[backup_hourly_end_hour] int NULL,
	[backup_hourly_frequency] int NULL,
	[backup_hourly_start_hour] int NULL,
	[backup_hourly_weekdays] nvarchar(255) NULL,
	[backup_path] nvarchar(255) NULL,
	[backup_server] nvarchar(255) NULL,
	[backup_type] int NULL,
	[calcs_run_after_data_load] int NULL,
	[city] nvarchar(255) NULL,
	[company_name] nvarchar(255) NULL,
	[country] nvarchar(255) NULL,
	[eff_control_hrs] int NULL,
	[eff_emp_avg_last_wk] float NULL,
	[eff_emp_avg_last_yr] float NULL,
	[eff_threshold] float NULL,
	[email] nvarchar(255) NULL,
	[eo_version] int NULL,
	[fax] nvarchar(255) NULL,
	[flag_secure_login] int NULL,
	[home_logo] varbinary(max) NULL,
	[invoice_footer] varbinary(max) NULL,
	[invoice_footer_Path] nvarchar(500) NULL,
	[invoice_header] varbinary(max) NULL,
	[invoice_header_Path] nvarchar(500) NULL,
	[license] nvarchar(255) NULL,
	[license_count] int NULL,
	[major_version] int NULL,
	[minor_version] int NULL,
	[ol_client_id] int NULL,
	[phone] nvarchar(255) NULL,
	[productcode] nvarchar(255) NULL,
	[report_footer] varbinary(max) NULL,
	[report_footer_Path] nvarchar(500) NULL,
	[report_header] varbinary(max) NULL,
	[report_header_Path] nvarchar(500) NULL,
	[state] nvarchar(255) NULL,
	[update_version_run] int NULL,
	[url] nvarchar(255) NULL,
	[vl_cache] nvarchar(max) NULL,
	[zip] nvarchar(255) NULL,
	CONSTRAINT [PK_ol_client] PRIMARY KEY ([id])
)
GO
CREATE TABLE [dbo].[pref_address_tab] (
	[description] nvarchar(max) NULL
)
GO
CREATE TABLE [dbo].[pref_bill_label] (
	[pref_bill_label_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[display_label] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[paramname] nvarchar(255) NULL,
	[paramvalue] nvarchar(max) NULL,
	[rep_section] nvarchar(255) NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_pref_bill_label] PRIMARY KEY ([pref_bill_label_id])
)
GO
CREATE TABLE [dbo].[pref_communication_types] (
	[communication_type_id] uniqueidentifier NOT NULL,
	[addflag] int NULL,
	[description] nvarchar(max) NULL,
	[is_system_type] int NULL,
	[item_image] int NULL,
	[ol_client_id] int NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	[system_type_id] int NULL,
	CONSTRAINT [PK_pref_communication_types] PRIMARY KEY ([communication_type_id])
)
GO
CREATE TABLE [dbo].[pref_contact_custom_checkbox] (
	[pref_contact_custom_checkbox_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_pref_contact_custom_checkbox] PRIMARY KEY ([pref_contact_custom_checkbox_id])
)
GO
CREATE TABLE [dbo].[pref_document_template] (
	[pref_document_template_id] uniqueidentifier NOT NULL,
	[add_to_projects] int NULL,
	[clc_file_type_id] uniqueidentifier NULL,
	[create_date] datetime NULL,
	[create_file_type_id] uniqueidentifier NULL,
	[created_by_id] uniqueidentifier NULL,
	[file_description] nvarchar(max) NULL,
	[file_name] nvarchar(255) NULL,
	[file_path_mac] nvarchar(255) NULL,
	[file_path_pc] nvarchar(255) NULL,
	[file_title] nvarchar(255) NULL,
	[file_unc_path] nvarchar(255) NULL,
	[folder_level] int NULL,
	[invoice_report_file_join_id] uniqueidentifier NULL,
	[is_envelope] int NULL,
	[is_invoice] int NULL,
	[is_label] int NULL,
	[is_new_doc_folder] int NULL,
	[is_project_data_report] int NULL,
	[is_project_report] int NULL,
	[is_project_summary_report] int NULL,
	[is_quick_doc] int NULL,
	[is_sequenced] int NULL,
	[is_system_file] int NULL,
	[is_system_folder] int NULL,
	[is_top_level] int NULL,
	[macro_created_file] int NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	[parent_id] uniqueidentifier NULL,
	[pref_document_type_id] uniqueidentifier NULL,
	[requires_contact_data] int NULL,
	[requires_project_data] int NULL,
	[restrict_users] int NULL,
	[root_level_id] uniqueidentifier NULL,
	[sequence_number] int NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	[temp_internal] int NULL,
	[unique_for_project] int NULL,
	CONSTRAINT [PK_pref_document_template] PRIMARY KEY ([pref_document_template_id])
)
GO
CREATE TABLE [dbo].[pref_document_template_filter] (
	[pref_doc_template_filter_id] uniqueidentifier NOT NULL,
	[is_quick_doc] int NULL,
	[name_contains] nvarchar(255) NULL,
	[name_filter_and_or] nvarchar(255) NULL,
	[name_starts_with] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[pref_document_type_id] uniqueidentifier NULL,
	[use_filter] int NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_pref_document_template_filter] PRIMARY KEY ([pref_doc_template_filter_id])
)
GO
CREATE TABLE [dbo].[pref_document_type] (
	[pref_document_type_id] uniqueidentifier NOT NULL,
	[clc_image_scaled] nvarchar(255) NULL,
	[ext_mac] nvarchar(255) NULL,
	[ext_pc] nvarchar(255) NULL,
	[ext_type] nvarchar(255) NULL,
	CONSTRAINT [PK_pref_document_type] PRIMARY KEY ([pref_document_type_id])
)
GO
CREATE TABLE [dbo].[pref_job_codes] (
	[pref_job_code_id] uniqueidentifier NOT NULL,
	[active_flag] int NULL,
	[add_flag] int NULL,
	[bill_rate] float NULL,
	[cap_flag] int NULL,
	[description] nvarchar(max) NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	[parent_id] uniqueidentifier NULL,
	[pref_project_types_id] uniqueidentifier NULL,
	[qblinkid] nvarchar(255) NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	[tax_rate_percent] float NULL,
	[use_tax_rate_1] int NULL,
	[use_tax_rate_2] int NULL,
	CONSTRAINT [PK_pref_job_codes] PRIMARY KEY ([pref_job_code_id])
)
GO
CREATE TABLE [dbo].[pref_milestones] (
	[pref_milestone_id] uniqueidentifier NOT NULL,
	[add_flag] int NULL,
	[description] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	[pref_project_types_id] uniqueidentifier NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_pref_milestones] PRIMARY KEY ([pref_milestone_id])
)
GO
CREATE TABLE [dbo].[pref_note_type] (
	[pref_note_type_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_pref_note_type] PRIMARY KEY ([pref_note_type_id])
)
GO
CREATE TABLE [dbo].[pref_phases] (
	[pref_phase_id] uniqueidentifier NOT NULL,
	[active_flag] int NULL,
	[add_flag] int NULL,
	[allocated] int NULL,
	[description] nvarchar(max) NULL,
	[hourly_flag] int NULL,
	[ol_client_id] int NULL,
	[parent_id] uniqueidentifier NULL,
	[pref_project_types_id] uniqueidentifier NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_pref_phases] PRIMARY KEY ([pref_phase_id])
)
GO
CREATE TABLE [dbo].[pref_phases_job_codes] (
	[pref_phase_job_code_id] uniqueidentifier NOT NULL,
	[ol_client_id] int NULL,
	[pref_job_code_id] uniqueidentifier NULL,
	[pref_phase_id] uniqueidentifier NULL,
	CONSTRAINT [PK_pref_phases_job_codes] PRIMARY KEY ([pref_phase_job_code_id])
)
GO
CREATE TABLE [dbo].[pref_project_custom_field] (
	[pref_project_custom_field_id] uniqueidentifier NOT NULL,
	[field_name] nvarchar(255) NULL,
	[flag_use] int NULL,
	[ol_client_id] int NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_pref_project_custom_field] PRIMARY KEY ([pref_project_custom_field_id])
)
GO
CREATE TABLE [dbo].[pref_project_team] (
	[pref_project_team_id] uniqueidentifier NOT NULL,
	[add_to_project] int NULL,
	[description] nvarchar(max) NULL,
	[is_active] int NULL,
	[ol_client_id] int NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_pref_project_team] PRIMARY KEY ([pref_project_team_id])
)
GO
CREATE TABLE [dbo].[pref_project_team_member] (
	[pref_project_team_member_id] uniqueidentifier NOT NULL,
	[billing_rate] float NULL,
	[flag_active] int NULL,
	[flag_approve_slips] int NULL,
	[ol_client_id] int NULL,
	[pref_project_team_id] uniqueidentifier NULL,
	[role_id] uniqueidentifier NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_pref_project_team_member] PRIMARY KEY ([pref_project_team_member_id])
)
GO
CREATE TABLE [dbo].[pref_project_types] (
	[pref_project_types_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	CONSTRAINT [PK_pref_project_types] PRIMARY KEY ([pref_project_types_id])
)
GO
CREATE TABLE [dbo].[pref_task] (
	[pref_task_id] uniqueidentifier NOT NULL,
	[budget_hours] float NULL,
	[description] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	[parent_id] uniqueidentifier NULL,
	[pref_project_type_id] uniqueidentifier NULL,
	[pref_task_type_id] uniqueidentifier NULL,
	[sort_order] int NULL,
	[task_comment] nvarchar(max) NULL,
	CONSTRAINT [PK_pref_task] PRIMARY KEY ([pref_task_id])
)
GO
CREATE TABLE [dbo].[pref_task_type] (
	[pref_task_type_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	[pref_phase_id] uniqueidentifier NULL,
	[pref_project_type_id] uniqueidentifier NULL,
	CONSTRAINT [PK_pref_task_type] PRIMARY KEY ([pref_task_type_id])
)
GO
CREATE TABLE [dbo].[pref_task_user] (
	[pref_task_user_id] uniqueidentifier NOT NULL,
	[ol_client_id] int NULL,
	[pref_task_id] uniqueidentifier NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_pref_task_user] PRIMARY KEY ([pref_task_user_id])
)
GO
CREATE TABLE [dbo].[preferences] (
	[pref_id] uniqueidentifier NOT NULL,
	[contact_document_prefix] nvarchar(255) NULL,
	[data_template] nvarchar(max) NULL,
	[default_area_unit_of_measure] nvarchar(255) NULL,
	[department] nvarchar(255) NULL,
	[doc_filename_sequence_number] int NULL,
	[doc_link_path_mac] nvarchar(255) NULL,
	[doc_link_path_win] nvarchar(255) NULL,
	[doc_storage_path_mac] nvarchar(255) NULL,
	[doc_storage_path_win] nvarchar(255) NULL,
	[flag_csi_format] int NULL,
	[flag_use_tasks_for_time] int NULL,
	[ol_client_id] int NULL,
	[preferences_locale_id] uniqueidentifier NULL,
	[preferences_printer_id] int NULL,
	[project_document_prefix] nvarchar(255) NULL,
	[project_folder_prefix] nvarchar(255) NULL,
	[project_number] nvarchar(255) NULL,
	[rfp_number] nvarchar(255) NULL,
	[summary_template] nvarchar(max) NULL,
	[use_contact_address] int NULL,
	[use_contact_address_rfp] int NULL,
	CONSTRAINT [PK_preferences] PRIMARY KEY ([pref_id])
)
GO
CREATE TABLE [dbo].[preferences_locale] (
	[preferences_locale_id] uniqueidentifier NOT NULL,
	[contact_name_display_format] nvarchar(255) NULL,
	[currency_format] nvarchar(255) NULL,
	[currency_locale] nvarchar(255) NULL,
	[date_format] nvarchar(255) NULL,
	[flag_show_currency_to_right] int NULL,
	[flag_use_no_phone_format] int NULL,
	[ol_client_id] int NULL,
	[phone_number_format] nvarchar(255) NULL,
	[phone_number_split_extension] int NULL,
	[test_currency_format] float NULL,
	[test_date_format] datetime NULL,
	[test_first_name] nvarchar(255) NULL,
	[test_last_name] nvarchar(255) NULL,
	[test_login_name] nvarchar(255) NULL,
	[test_middle_initial] nvarchar(255) NULL,
	[test_phone_format] nvarchar(255) NULL,
	[test_time_format_hours] int NULL,
	[test_time_format_minutes] int NULL,
	[time_format] nvarchar(255) NULL,
	[user_name_display_format] nvarchar(255) NULL,
	CONSTRAINT [PK_preferences_locale] PRIMARY KEY ([preferences_locale_id])
)
GO
CREATE TABLE [dbo].[preferences_printer] (
	[preferences_printer_id] uniqueidentifier NOT NULL,
	[ol_client_id] int NULL,
	[standard_envelope] nvarchar(255) NULL,
	[standard_label] nvarchar(255) NULL,
	[standard_paper] nvarchar(255) NULL,
	CONSTRAINT [PK_preferences_printer] PRIMARY KEY ([preferences_printer_id])
)
GO
CREATE TABLE [dbo].[preferences_tree] (
	[preferences_tree_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_preferences_tree] PRIMARY KEY ([preferences_tree_id])
)
GO
CREATE TABLE [dbo].[preferences_user] (
	[user_id] uniqueidentifier NULL
)
GO
CREATE TABLE [dbo].[preferences_user_defaults] (
	[preferences_user_default_id] uniqueidentifier NOT NULL,
	[auto_assign_workgroup] int NULL,
	[charge_rate] float NULL,
	[cost_rate] float NULL,
	[dpe_salary] float NULL,
	[dse_salary] float NULL,
	[ol_client_id] int NULL,
	[use_skype] int NULL,
	CONSTRAINT [PK_preferences_user_defaults] PRIMARY KEY ([preferences_user_default_id])
)
GO
CREATE TABLE [dbo].[preferences_web] (
	[preferences_web_id] uniqueidentifier NOT NULL,
	[default_preferences_web_map_id] uniqueidentifier NULL,
	[extranet_password] nvarchar(255) NULL,
	[extranet_username] nvarchar(255) NULL,
	[flash_help_url] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[pdf_help_url] nvarchar(255) NULL,
	CONSTRAINT [PK_preferences_web] PRIMARY KEY ([preferences_web_id])
)
GO
CREATE TABLE [dbo].[project] (
	[project_id] uniqueidentifier NOT NULL,
	[clc_category] nvarchar(255) NULL,
	[clc_code_t_act_fees] float NULL,
	[clc_code_t_act_fees_add] float NULL,
	[clc_code_t_act_hrs] float NULL,
	[clc_code_t_act_hrs_add] float NULL,
	[clc_code_t_act_prcntg] float NULL,
	[clc_code_t_act_prcntg_add] float NULL,
	[clc_code_t_act_rate] float NULL,
	[clc_code_t_bdgt_fees_fix_add] float NULL,
	[clc_code_t_bdgt_hrs] float NULL,
	[clc_code_t_bdgt_hrs_add] float NULL,
	[clc_code_t_bdgt_rate_add] float NULL,
	[clc_code_t_bgt_fees_fix] float NULL,
	[clc_code_t_bgt_rate] float NULL,
	[clc_code_t_inv_fees] float NULL,
	[clc_code_t_inv_fees_add] float NULL,
	[clc_code_t_inv_hrs] float NULL,
	[clc_code_t_inv_hrs_add] float NULL,
	[clc_code_t_inv_prcnt] float NULL,
	[clc_code_t_inv_prcnt_add] float NULL,
	[clc_code_t_inv_remng] float NULL,
	[clc_code_t_inv_remng_add] float NULL,
	[clc_code_tot_act_rate_add] float NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_flag_draft_invoice_exists] smallint NULL,
	[clc_inv_mthd] nvarchar(255) NULL,
	[clc_inv_t_bill_fees] float NULL,
	[clc_inv_t_bill_prcnt] float NULL,
	[clc_last_inv_amnt] float NULL,
	[clc_last_inv_date] datetime NULL,
	[clc_phase_t_act_fees] float NULL,
	[clc_phase_t_act_fees_cap] float NULL,
	[clc_phase_t_act_fees_t] float NULL,
	[clc_phase_t_act_hrs] float NULL,
	[clc_phase_t_act_hrs_cap] float NULL,
	[clc_phase_t_act_hrs_t] float NULL,
	[clc_phase_t_act_prcnt] float NULL,
	[clc_phase_t_act_prcnt_cap] float NULL,
	[clc_phase_t_act_prcnt_t] float NULL,
	[clc_phase_t_act_rate] float NULL,
	[clc_phase_t_act_rate_cap] float NULL,
	[clc_phase_t_act_rate_t] float NULL,
	[clc_phase_t_bdgt_prcnt_fix] float NULL,
	[clc_phase_t_bdgt_rate] float NULL,
	[clc_phase_t_bgt_fees_fix] float NULL,
	[clc_phase_t_bgt_fees_hrly] float NULL,
	[clc_phase_t_bgt_fees_t] float NULL,
	[clc_phase_t_bgt_hrs] float NULL,
	[clc_phase_t_bgt_prcnt] float NULL,
	[clc_phase_t_exps] float NULL,
	[clc_phase_t_inv_fees_fix] float NULL,
	[clc_phase_t_inv_fees_hrly] float NULL,
	[clc_phase_t_inv_fees_remng] float NULL,
	[clc_phase_t_inv_fees_remng_fix] float NULL,
	[clc_phase_t_inv_fees_t] float NULL,
	[clc_phase_t_inv_prcnt] float NULL,
	[clc_phase_t_inv_prcnt_fix] float NULL,
	[clc_project_leader_name] nvarchar(255) NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_project_principle_name] nvarchar(255) NULL,
	[clc_project_retainer_balance] float NULL,
	[clc_project_type_name] nvarchar(255) NULL,
	[clc_slip_status_icon] nvarchar(255) NULL,
	[clc_t_cost] float NULL,
	[clc_t_credit] float NULL,
	[clc_t_invoiced] float NULL,
	[clc_t_net] float NULL,
	[clc_t_paid] float NULL,
	[clc_t_prcnt_phase_compl] float NULL,
	[clc_t_profit_accrued] float NULL,
	[clc_t_profit_cash] float NULL,
	[clc_t_profitability] float NULL,
	[clc_t_project_balance] float NULL,
	[color] nvarchar(255) NULL,
	[contact_id] uniqueidentifier NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[department] nvarchar(255) NULL,
	[flag_billable] smallint NULL,
	[flag_inherit_job_code_phases] smallint NULL,
	[flag_internal] smallint NULL,
	[flag_published] smallint NULL,
	[flag_rfp] smallint NULL,
	[flag_selected_project] smallint NULL,
	[flag_set_budget_by_percent] nvarchar(255) NULL,
	[flag_set_rate] smallint NULL,
	[flag_slip_approval] smallint NULL,
	[flag_slips_incomplete] smallint NULL,
	[flag_slips_onhold] smallint NULL,
	[flag_slips_unapproved] smallint NULL,
	[flag_slips_unbilled] smallint NULL,
	[flag_use_estimated_progress] smallint NULL,
	[flag_use_tasks_for_time] smallint NULL,
	[folder] nvarchar(255) NULL,
	[invoice_bill_fees] decimal(18, 4) NULL,
	[invoice_bill_percent] decimal(18, 4) NULL,
	[invoice_output] smallint NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	[originator_id] uniqueidentifier NULL,
	[principle_id] uniqueidentifier NULL,
	[project_folder_path] nvarchar(255) NULL,
	[project_leader_id] uniqueidentifier NULL,
	[project_name] nvarchar(255) NULL,
	[project_number] nvarchar(255) NULL,
	[project_type_display] nvarchar(255) NULL,
	[project_type_id] uniqueidentifier NULL,
	[qb_job_name] nvarchar(255) NULL,
	[qblinkid] nvarchar(255) NULL,
	[quickview_services] nvarchar(255) NULL,
	[quickview_type] nvarchar(255) NULL,
	[sequence_nr] smallint NULL,
	[status] nvarchar(255) NULL,
	[user_total_budget_fees] float NULL,
	CONSTRAINT [PK_project] PRIMARY KEY ([project_id])
)
GO
CREATE TABLE [dbo].[project_address] (
	[project_address_id] uniqueidentifier NOT NULL,
	[ol_client_id] smallint NULL,
	[project_address1] nvarchar(255) NULL,
	[project_address2] nvarchar(255) NULL,
	[project_city] nvarchar(255) NULL,
	[project_country] nvarchar(255) NULL,
	[project_id] uniqueidentifier NULL,
	[project_state] nvarchar(255) NULL,
	[project_status] nvarchar(255) NULL,
	[project_zip] nvarchar(255) NULL,
	CONSTRAINT [PK_project_address] PRIMARY KEY ([project_address_id])
)
GO
CREATE TABLE [dbo].[project_award] (
	[project_award_id] uniqueidentifier NOT NULL,
	[award_image] nvarchar(255) NULL,
	[award_year] smallint NULL,
	[create_by_id] uniqueidentifier NULL,
	[create_date] datetime NULL,
	[description] nvarchar(max) NULL,
	[flag_use] smallint NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	[shuffle] smallint NULL,
	[sort_order] smallint NULL,
	CONSTRAINT [PK_project_award] PRIMARY KEY ([project_award_id])
)
GO
CREATE TABLE [dbo].[project_bill] (
	[project_bill_id] uniqueidentifier NOT NULL,
	[adjustment_amount] float NULL,
	[adjustment_apply_to] smallint NULL,
	[adjustment_by] smallint NULL,
	[adjustment_description] nvarchar(max) NULL,
	[adjustment_type] smallint NULL,
	[billing_note] nvarchar(max) NULL,
	[charge_status] nvarchar(255) NULL,
	[dsedpe_rate] float NULL,
	[dsedpe_type] nvarchar(255) NULL,
	[expense_markup_amount] float NULL,
	[expense_markup_by] smallint NULL,
	[flag_cap] smallint NULL,
	[flag_compound_interest] smallint NULL,
	[flag_include_statement] smallint NULL,
	[flag_invoice_exp] smallint NULL,
	[flag_invoice_exp_qtyrate] smallint NULL,
	[flag_invoice_msg_top] smallint NULL,
	[flag_invoice_time] smallint NULL,
	[flag_invoice_time_showhrs] smallint NULL,
	[flag_invoice_time_showrate] smallint NULL,
	[flag_show_additional] int NULL,
	[flag_show_basic] int NULL,
	[Flag_Show_Detailed_Draft] int NULL,
	[flag_show_fee_calc] smallint NULL,
	[flag_show_retainer] smallint NULL,
	[Flag_Show_Task] int NULL,
	[flag_use_project_specific_inv_num] smallint NULL,
	[hourly_cap_amount] float NULL,
	[interest_rate] float NULL,
	[interest_terms] uniqueidentifier NULL,
	[invoice_balance_due] smallint NULL,
	[invoice_exp_method] smallint NULL,
	[invoice_message] nvarchar(max) NULL,
	[invoice_method] nvarchar(255) NULL,
	[invoice_number] nvarchar(255) NULL,
	[invoice_output] smallint NULL,
	[invoice_report] uniqueidentifier NULL,
	[invoice_summarize_by] smallint NULL,
	[invoice_time_method] smallint NULL,
	[invoice_title] nvarchar(255) NULL,
	[last_invoice_amount] float NULL,
	[last_invoice_date] datetime NULL,
	[last_invoice_no] nvarchar(255) NULL,
	[ol_client_id] smallint NULL,
	[payment_terms] uniqueidentifier NULL,
	[poc_fees_clc] float NULL,
	[poc_percent] float NULL,
	[poc_value] float NULL,
	[previous_balance] float NULL,
	[project_balance_adjustment] float NULL,
	[project_id] uniqueidentifier NULL,
	[show_optional_report] smallint NULL,
	[tax_method] nvarchar(255) NULL,
	[tax_rate1] float NULL,
	[tax_rate2] float NULL,
	[tax_rate_exp] float NULL,
	[tax_rate_time] float NULL,
	[unit_cost_rate] float NULL,
	[unit_cost_size] float NULL,
	[unit_cost_units] nvarchar(255) NULL,
	CONSTRAINT [PK_project_bill] PRIMARY KEY ([project_bill_id])
)
GO
CREATE TABLE [dbo].[project_contact] (
	[project_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[contact_role] nvarchar(255) NULL,
	[is_active] smallint NULL,
	[is_default] smallint NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	[project_number] nvarchar(255) NULL,
	[qblinkid] nvarchar(255) NULL,
	[role_id] uniqueidentifier NULL,
	[shuffle] smallint NULL,
	[sort_order] smallint NULL,
	CONSTRAINT [PK_project_contact] PRIMARY KEY ([project_contact_id])
)
GO
CREATE TABLE [dbo].[project_custom_field] (
	[project_id] uniqueidentifier NOT NULL,
	[field_value] nvarchar(max) NULL,
	[ol_client_id] smallint NULL,
	[pref_project_custom_field_id] uniqueidentifier NOT NULL,
	[sort_order] smallint NULL,
	CONSTRAINT [PK_project_custom_field] PRIMARY KEY ([project_id], [pref_project_custom_field_id])
)
GO
CREATE TABLE [dbo].[project_function_codes] (
	[project_function_code_id] uniqueidentifier NOT NULL,
	[function_code_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	CONSTRAINT [PK_project_function_codes] PRIMARY KEY ([project_function_code_id])
)
GO
CREATE TABLE [dbo].[project_job_code] (
	[project_job_code_id] uniqueidentifier NOT NULL,
	[bill_rate] float NULL,
	[budget_fees] float NULL,
	[budget_hours] float NULL,
	[budget_rate] float NULL,
	[clc_actual_fees] float NULL,
	[clc_actual_hours] float NULL,
	[clc_actual_percent] float NULL,
	[clc_actual_rate] float NULL,
	[clc_budget_fees] float NULL,
	[clc_budget_hours] float NULL,
	[clc_budget_rate] float NULL,
	[clc_display_jobcodename] nvarchar(255) NULL,
	[clc_invoiced_fees] float NULL,
	[clc_invoiced_percent] float NULL,
	[clc_invoiced_remaining] float NULL,
	[clc_quickview_bars] nvarchar(255) NULL,
	[clc_qv_billed] float NULL,
	[clc_qv_cost] float NULL,
	[clc_qv_remaining] float NULL,
	[flag_active] smallint NULL,
	[flag_cap] smallint NULL,
	[invoice_sort_order] int NULL,
	[job_code_name] nvarchar(255) NULL,
	[modify_date] datetime NULL,
	[node_expanded] smallint NULL,
	[node_has_children] smallint NULL,
	[node_is_parent] smallint NULL,
	[node_last_child] smallint NULL,
	[node_level] int NULL,
	[ol_client_id] smallint NULL,
	[parent_id] uniqueidentifier NULL,
	[parent_id_copy] smallint NULL,
	[pref_job_code_id] uniqueidentifier NULL,
	[project_id] uniqueidentifier NULL,
	[QBAccountId1] nvarchar(255) NULL,
	[QBAccountId2] nvarchar(255) NULL,
	[qblinkid] nvarchar(255) NULL,
	[shuffle] smallint NULL,
	[sort_order] smallint NULL,
	[tax_slipspecific_rate] float NULL,
	[tax_tworates_userate1] smallint NULL,
	[tax_tworates_userate2] smallint NULL,
	CONSTRAINT [PK_project_job_code] PRIMARY KEY ([project_job_code_id])
)
GO
CREATE TABLE [dbo].[project_member] (
	[project_member_id] uniqueidentifier NOT NULL,
	[bill_rate] float NULL,
	[clc_total_amount_expense] float NULL,
	[clc_total_amount_time] float NULL,
	[clc_total_hours_expense] float NULL,
	[clc_total_hours_time] float NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[flag_active] smallint NULL,
	[flag_approve_slips] smallint NULL,
	[flag_use_for_proposal] smallint NULL,
	[member_role] nvarchar(255) NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	[project_team_id] uniqueidentifier NULL,
	[qblinkid] nvarchar(255) NULL,
	[role_id] uniqueidentifier NULL,
	[shuffle] smallint NULL,
	[sort_order] smallint NULL,
	[user_bio] nvarchar(max) NULL,
	[user_id] uniqueidentifier NULL,
	[user_photo] nvarchar(255) NULL,
	CONSTRAINT [PK_project_member] PRIMARY KEY ([project_member_id])
)
GO
CREATE TABLE [dbo].[project_misc] (
	[project_misc_id] uniqueidentifier NOT NULL,
	[completed_year] int NULL,
	[completion_date] datetime NULL,
	[construction_cost] float NULL,
	[construction_measure] nvarchar(255) NULL,
	[construction_unit] nvarchar(255) NULL,
	[description_long] nvarchar(max) NULL,
	[description_short] nvarchar(255) NULL,
	[misc] nvarchar(max) NULL,
	[notes_secure] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	[photo_folder_id] uniqueidentifier NULL,
	[project_id] uniqueidentifier NULL,
	[sitework_measurement] nvarchar(255) NULL,
	[sitework_unit] nvarchar(255) NULL,
	[start_date] datetime NULL,
	CONSTRAINT [PK_project_misc] PRIMARY KEY ([project_misc_id])
)
GO
CREATE TABLE [dbo].[project_phase] (
	[project_phase_id] uniqueidentifier NOT NULL,
	[budget_fees_fixed] float NULL,
	[budget_fees_hourly] float NULL,
	[budget_hours] float NULL,
	[budget_percent] float NULL,
	[budget_rate] float NULL,
	[clc_actual_fees_cap_hrly] float NULL,
	[clc_actual_fees_total] float NULL,
	[clc_actual_fees_total_cap] float NULL,
	[clc_actual_hours] float NULL,
	[clc_actual_hours_cap] float NULL,
	[clc_actual_hours_cap_hrly] float NULL,
	[clc_actual_percent] float NULL,
	[clc_actual_percent_cap] float NULL,
	[clc_actual_percent_cap_hrly] float NULL,
	[clc_actual_rate] float NULL,
	[clc_budget_fees_fixed] float NULL,
	[clc_budget_fees_hourly] float NULL,
	[clc_budget_fees_total] float NULL,
	[clc_budget_hours] float NULL,
	[clc_budget_percent] float NULL,
	[clc_budget_percent_fixed] float NULL,
	[clc_budget_rate] float NULL,
	[clc_display_phasename] nvarchar(255) NULL,
	[clc_expenses] float NULL,
	[clc_expenses_reimb] float NULL,
	[clc_invoice_bill_fees] float NULL,
	[clc_invoice_bill_percent] float NULL,
	[clc_invoiced_fees_add] float NULL,
	[clc_invoiced_fees_fixed] float NULL,
	[clc_invoiced_fees_hourly] float NULL,
	[clc_invoiced_fees_remaining] float NULL,
	[clc_invoiced_fees_remaining_t] float NULL,
	[clc_invoiced_percent] float NULL,
	[clc_node_symbol] nvarchar(255) NULL,
	[clc_node_type] smallint NULL,
	[clc_quickview_bars] nvarchar(255) NULL,
	[clc_qv_billed] float NULL,
	[clc_qv_cost] float NULL,
	[clc_qv_remaining] float NULL,
	[clc_t_bdgt_hrs_compl_tsks] float NULL,
	[clc_tasks_actual_hours] float NULL,
	[clc_tasks_budget_hours] float NULL,
	[clc_tasks_percent] float NULL,
	[clc_tasks_percent_estimated] float NULL,
	[clc_variance_fees_total] float NULL,
	[clc_variance_hours] float NULL,
	[end_date] datetime NULL,
	[flag_active] smallint NULL,
	[flag_hourly_cap] smallint NULL,
	[flag_hourly_fee] smallint NULL,
	[flag_show_on_invoice] smallint NULL,
	[flag_tasks_loaded] smallint NULL,
	[hourly_fee] float NULL,
	[invoice_bill_fees] float NULL,
	[invoice_bill_percent] float NULL,
	[invoice_sort_order] smallint NULL,
	[invoiced_amount_matrix] float NULL,
	[invoiced_amount_time] float NULL,
	[modify_date] datetime NULL,
	[node_expanded] smallint NULL,
	[node_expanded_for_billing] smallint NULL,
	[node_has_children] smallint NULL,
	[node_is_parent] smallint NULL,
	[node_last_child] smallint NULL,
	[node_level] smallint NULL,
	[ol_client_id] smallint NULL,
	[parent_id] uniqueidentifier NULL,
	[parent_id_copy] smallint NULL,
	[phase_id] uniqueidentifier NULL,
	[phase_name] nvarchar(255) NULL,
	[phase_type] nvarchar(255) NULL,
	[pref_phase_id] uniqueidentifier NULL,
	[project_id] uniqueidentifier NULL,
	[qblinkid] nvarchar(255) NULL,
	[shuffle] smallint NULL,
	[sort_order] smallint NULL,
	[start_date] datetime NULL,
	CONSTRAINT [PK_project_phase] PRIMARY KEY ([project_phase_id])
)
GO
CREATE TABLE [dbo].[project_phase_job_code] (
	[project_phase_job_code_id] uniqueidentifier NOT NULL,
	[ol_client_id] smallint NULL,
	[project_job_code_id] uniqueidentifier NULL,
	[project_phase_id] uniqueidentifier NULL,
	CONSTRAINT [PK_project_phase_job_code] PRIMARY KEY ([project_phase_job_code_id])
)
GO
CREATE TABLE [dbo].[project_profile_code] (
	[project_profile_code_id] uniqueidentifier NOT NULL,
	[ol_client_id] smallint NULL,
	[profile_code_id] uniqueidentifier NULL,
	[project_id] uniqueidentifier NULL,
	CONSTRAINT [PK_project_profile_code] PRIMARY KEY ([project_profile_code_id])
)
GO
CREATE TABLE [dbo].[project_publication] (
	[project_publication_id] uniqueidentifier NOT NULL,
	[author] nvarchar(255) NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[description] nvarchar(max) NULL,
	[flag_use] smallint NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[ol_client_id] smallint NULL,
	[page_number] nvarchar(255) NULL,
	[project_id] uniqueidentifier NULL,
	[publication_name] nvarchar(255) NULL,
	[publication_year] smallint NULL,
	[shuffle] smallint NULL,
	[sort_order] smallint NULL,
	[title] nvarchar(255) NULL,
	[url] nvarchar(255) NULL,
	CONSTRAINT [PK_project_publication] PRIMARY KEY ([project_publication_id])
)
GO
CREATE TABLE [dbo].[project_task] (
	[project_task_id] uniqueidentifier NOT NULL,
	[budget_amount] float NULL,
	[budget_complete_date] datetime NULL,
	[budget_hours] float NULL,
	[budget_start_date] datetime NULL,
	[clc_actual_amount] float NULL,
	[clc_actual_complete_date] datetime NULL,
	[clc_actual_hours] float NULL,
	[clc_actual_start_date] datetime NULL,
	[clc_node_symbol] nvarchar(255) NULL,
	[clc_node_type] smallint NULL,
	[clc_percent_complete_actual] float NULL,
	[clc_variance_amount] float NULL,
	[clc_variance_complete_date] float NULL,
	[clc_variance_hours] float NULL,
	[clc_variance_start_date] float NULL,
	[completed_by_id] uniqueidentifier NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[dependency_offset_hrs] float NULL,
	[dependency_task_id] uniqueidentifier NULL,
	[dependency_type_id] uniqueidentifier NULL,
	[invoice_sort_order] int NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[node_expanded] smallint NULL,
	[node_has_children] smallint NULL,
	[node_is_parent] smallint NULL,
	[node_last_child] smallint NULL,
	[node_level] int NULL,
	[ol_client_id] smallint NULL,
	[parent_id] uniqueidentifier NULL,
	[percent_complete_estimated] float NULL,
	[phase_id] uniqueidentifier NULL,
	[pref_task_id] uniqueidentifier NULL,
	[project_id] uniqueidentifier NULL,
	[project_task_type_id] uniqueidentifier NULL,
	[shuffle] smallint NULL,
	[sort_order] smallint NULL,
	[status] nvarchar(255) NULL,
	[task] nvarchar(255) NULL,
	[task_comment] nvarchar(max) NULL,
	CONSTRAINT [PK_project_task] PRIMARY KEY ([project_task_id])
)
GO
CREATE TABLE [dbo].[project_task_contact] (
	[project_task_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	[task_id] uniqueidentifier NULL,
	CONSTRAINT [PK_project_task_contact] PRIMARY KEY ([project_task_contact_id])
)
GO
CREATE TABLE [dbo].[project_task_type] (
	[project_task_type_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[ol_client_id] smallint NULL,
	[pref_task_type_id] uniqueidentifier NULL,
	[project_phase_id] uniqueidentifier NULL,
	CONSTRAINT [PK_project_task_type] PRIMARY KEY ([project_task_type_id])
)
GO
CREATE TABLE [dbo].[project_task_user] (
	[project_task_user_id] uniqueidentifier NOT NULL,
	[ol_client_id] smallint NULL,
	[task_id] uniqueidentifier NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_project_task_user] PRIMARY KEY ([project_task_user_id])
)
GO
CREATE TABLE [dbo].[qbprojectaccounts] (
	[qbprojectaccounts_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_qbprojectaccounts] PRIMARY KEY ([qbprojectaccounts_id])
)
GO
CREATE TABLE [dbo].[report] (
	[report_id] uniqueidentifier NOT NULL,
	[base_table_name] nvarchar(255) NULL,
	[code] nvarchar(255) NULL,
	[description] nvarchar(max) NULL,
	[find_array] nvarchar(max) NULL,
	[find_array_dataproviders] nvarchar(max) NULL,
	[find_array_nrelements] int NULL,
	[find_array_nrrecords] int NULL,
	[flag_active] int NULL,
	[flag_default] int NULL,
	[flag_public] int NULL,
	[flag_system] int NULL,
	[footer_path] nvarchar(255) NULL,
	[header_path] nvarchar(255) NULL,
	[IsCustom] int NULL,
	[mreports_param12] nvarchar(100) NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[output_format] nvarchar(255) NULL,
	[parent_id] uniqueidentifier NULL,
	[preview_image] nvarchar(255) NULL,
	[query_from] nvarchar(max) NULL,
	[query_order] nvarchar(max) NULL,
	[query_order_display] nvarchar(max) NULL,
	[query_select] nvarchar(max) NULL,
	[query_where] nvarchar(max) NULL,
	[report_category_id] nvarchar(255) NULL,
	[report_file_join_id] uniqueidentifier NULL,
	[report_type] nvarchar(255) NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	[SPExeCommand] nvarchar(max) NULL,
	[sql_query] nvarchar(max) NULL,
	[tab_id] uniqueidentifier NULL,
	[tab_msg] nvarchar(max) NULL,
	[title] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_report] PRIMARY KEY ([report_id])
)
GO
CREATE TABLE [dbo].[report_category] (
	[report_category_id] nvarchar(255) NOT NULL,
	[name] nvarchar(255) NULL,
	CONSTRAINT [PK_report_category] PRIMARY KEY ([report_category_id])
)
GO
CREATE TABLE [dbo].[report_file] (
	[report_file_id] uniqueidentifier NOT NULL,
	[is_caller] int NULL,
	[name] nvarchar(255) NULL,
	[report_file] nvarchar(255) NULL,
	[report_file_join_id] uniqueidentifier NULL,
	[report_id] uniqueidentifier NULL,
	CONSTRAINT [PK_report_file] PRIMARY KEY ([report_file_id])
)
GO
CREATE TABLE [dbo].[report_file_join] (
	[report_file_join_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_report_file_join] PRIMARY KEY ([report_file_join_id])
)
GO
CREATE TABLE [dbo].[report_filters] (
	[report_filters_id] uniqueidentifier NOT NULL,
	[user_id] uniqueidentifier NULL,
	[report_id] uniqueidentifier NULL,
	[mreports_param01] nvarchar(255) NULL,
	[mreports_param02] nvarchar(255) NULL,
	[mreports_param03] nvarchar(255) NULL,
	[mreports_param04] nvarchar(255) NULL,
	[mreports_param05] nvarchar(255) NULL,
	[mreports_param06] nvarchar(255) NULL,
	[mreports_param07] nvarchar(255) NULL,
	[mreports_param08] nvarchar(255) NULL,
	[mreports_param09] nvarchar(255) NULL,
	[mreports_param10] nvarchar(255) NULL,
	[mreports_param11] nvarchar(255) NULL,
	[mreports_param12] nvarchar(255) NULL,
	[mreports_param13] nvarchar(100) NULL,
	[embedded_eval] nvarchar(max) NULL,
	[foundset_pks] nvarchar(max) NULL,
	[foundset_size] int NULL,
	[report_output] nvarchar(255) NULL,
	[foundset_use] int NULL,
	CONSTRAINT [PK_report_filters] PRIMARY KEY ([report_filters_id])
)
GO
CREATE TABLE [dbo].[rfi] (
	[rfi_id] uniqueidentifier NOT NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_due_date] datetime NULL,
	[clc_event_id_Selected] smallint NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[create_date] datetime NULL,
	[create_time] datetime NULL,
	[created_by] uniqueidentifier NULL,
	[created_by_id] uniqueidentifier NULL,
	[date_received] datetime NULL,
	[date_returned] datetime NULL,
	[description] nvarchar(max) NULL,
	[event_id] bigint NULL,
	[modified_by] uniqueidentifier NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[modify_time] nvarchar(255) NULL,
	[notes] nvarchar(max) NULL,
	[ol_client_id] smallint NULL,
	[rfi_number] nvarchar(255) NULL,
	[status_id] uniqueidentifier NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_rfi] PRIMARY KEY ([rfi_id])
)
GO
CREATE TABLE [dbo].[rfi_contact] (
	[rfi_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	[rfi_id] uniqueidentifier NULL,
	CONSTRAINT [PK_rfi_contact] PRIMARY KEY ([rfi_contact_id])
)
GO
CREATE TABLE [dbo].[rfi_project] (
	[rfi_project_id] uniqueidentifier NOT NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	[rfi_id] uniqueidentifier NULL,
	CONSTRAINT [PK_rfi_project] PRIMARY KEY ([rfi_project_id])
)
GO
CREATE TABLE [dbo].[search_criteria] (
	[search_criteria_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_search_criteria] PRIMARY KEY ([search_criteria_id])
)
GO
CREATE TABLE [dbo].[search_parameters] (
	[search_parameters_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_search_parameters] PRIMARY KEY ([search_parameters_id])
)
GO
CREATE TABLE [dbo].[security_group] (
	[security_group_id] uniqueidentifier NOT NULL,
	[description] nvarchar(max) NULL,
	[is_default] int NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	CONSTRAINT [PK_security_group] PRIMARY KEY ([security_group_id])
)
GO
CREATE TABLE [dbo].[security_group_privilege] (
	[security_group_privilege_id] uniqueidentifier NOT NULL,
	[security_group_id] uniqueidentifier NULL,
	[security_privilege_id] uniqueidentifier NULL,
	[is_allowed] int NULL,
	[ol_client_id] int NULL,
	CONSTRAINT [PK_security_group_privilege] PRIMARY KEY ([security_group_privilege_id])
)
GO
CREATE TABLE [dbo].[security_group_report] (
	[security_group_report_id] uniqueidentifier NOT NULL,
	[is_allowed] int NULL,
	[ol_client_id] int NULL,
	[report_id] uniqueidentifier NULL,
	[security_group_id] uniqueidentifier NULL,
	CONSTRAINT [PK_security_group_report] PRIMARY KEY ([security_group_report_id])
)
GO
CREATE TABLE [dbo].[security_privilege] (
	[security_privilege_id] uniqueidentifier NOT NULL,
	[security_privilege_category_id] uniqueidentifier NULL,
	[name] nvarchar(255) NULL,
	[code] nvarchar(255) NULL,
	CONSTRAINT [PK_security_privilege] PRIMARY KEY ([security_privilege_id])
)
GO
CREATE TABLE [dbo].[security_privilege_category] (
	[security_privilege_category_id] uniqueidentifier NOT NULL,
	[name] nvarchar(255) NULL,
	CONSTRAINT [PK_security_privilege_category] PRIMARY KEY ([security_privilege_category_id])
)
GO
CREATE TABLE [dbo].[slider_user] (
	[slider_user_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_slider_user] PRIMARY KEY ([slider_user_id])
)
GO
CREATE TABLE [dbo].[submittal] (
	[submittal_id] uniqueidentifier NOT NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_event_date] datetime NULL,
	[clc_event_description] nvarchar(255) NULL,
	[clc_project_name] nvarchar(255) NULL,
	[clc_project_name_full] nvarchar(255) NULL,
	[clc_project_number] nvarchar(255) NULL,
	[color_selected] nvarchar(255) NULL,
	[comments] nvarchar(max) NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[csi_nr] nvarchar(255) NULL,
	[date_referred] datetime NULL,
	[date_returned] datetime NULL,
	[date_returned_to_gc] datetime NULL,
	[event_id] bigint NULL,
	[material_selected] nvarchar(255) NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[note_id] uniqueidentifier NULL,
	[nr_copies_rcvd] smallint NULL,
	[nr_copies_referred] smallint NULL,
	[nr_copies_returned] smallint NULL,
	[nr_copies_returned_to_gc] smallint NULL,
	[ol_client_id] smallint NULL,
	[planned_submittal_date] datetime NULL,
	[project_id] uniqueidentifier NULL,
	[received_date] datetime NULL,
	[referred_to] nvarchar(255) NULL,
	[responsible_user_id] uniqueidentifier NULL,
	[status_date] datetime NULL,
	[status_id] uniqueidentifier NULL,
	[submittal_nr] nvarchar(255) NULL,
	[submittal_type_id] uniqueidentifier NULL,
	[submitted_by] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_submittal] PRIMARY KEY ([submittal_id])
)
GO
CREATE TABLE [dbo].[submittal_contact] (
	[submittal_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[ol_client_id] smallint NULL,
	[submittal_id] uniqueidentifier NULL,
	CONSTRAINT [PK_submittal_contact] PRIMARY KEY ([submittal_contact_id])
)
GO
CREATE TABLE [dbo].[submittal_project] (
	[submittal_project_id] uniqueidentifier NOT NULL,
	[ol_client_id] smallint NULL,
	[project_id] uniqueidentifier NULL,
	[submittal_id] uniqueidentifier NULL,
	CONSTRAINT [PK_submittal_project] PRIMARY KEY ([submittal_project_id])
)
GO
CREATE TABLE [dbo].[submittal_status_history] (
	[submittal_status_history_id] uniqueidentifier NOT NULL,
	[is_system] smallint NULL,
	[ol_client_id] smallint NULL,
	[status_date] datetime NULL,
	[status_id] uniqueidentifier NULL,
	[submittal_id] uniqueidentifier NULL,
	[temp_internal] smallint NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_submittal_status_history] PRIMARY KEY ([submittal_status_history_id])
)
GO
CREATE TABLE [dbo].[sync_deleted_items] (
	[sync_deleted_item_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[delete_date] datetime NULL,
	[delete_time] datetime NULL,
	[event_id] int NULL,
	[item_type] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[PATH] nvarchar(255) NULL,
	[sync_id_apple] nvarchar(255) NULL,
	[sync_id_entourage] nvarchar(255) NULL,
	[sync_id_outlook] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_sync_deleted_items] PRIMARY KEY ([sync_deleted_item_id])
)
GO
CREATE TABLE [dbo].[tax] (
	[tax_id] uniqueidentifier NOT NULL,
	[expense_slip_rate_is_default] int NULL,
	[expense_slip_rate_percent] float NULL,
	[federal_tax_id_number] nvarchar(255) NULL,
	[flat_rate_percent] float NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	[qblinkid] nvarchar(255) NULL,
	[rate1_percent] float NULL,
	[rate2_percent] float NULL,
	[state_tax_id_number] nvarchar(255) NULL,
	[tax_label1] nvarchar(255) NULL,
	[tax_label2] nvarchar(255) NULL,
	[tax_method] nvarchar(255) NULL,
	[time_slip_rate_is_default] int NULL,
	[time_slip_rate_percent] float NULL,
	CONSTRAINT [PK_tax] PRIMARY KEY ([tax_id])
)
GO
CREATE TABLE [dbo].[temp_user_document_project_folder] (
	[temp_user_document_project_folder_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_temp_user_document_project_folder] PRIMARY KEY ([temp_user_document_project_folder_id])
)
GO
CREATE TABLE [dbo].[temp_user_document_project_folder_filtered] (
	[temp_user_document_project_folder_filtered_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_temp_user_document_project_folder_filtered] PRIMARY KEY ([temp_user_document_project_folder_filtered_id])
)
GO
CREATE TABLE [dbo].[temp_user_document_project_folder_tree] (
	[temp_user_document_project_folder_tree_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_temp_user_document_project_folder_tree] PRIMARY KEY ([temp_user_document_project_folder_tree_id])
)
GO
CREATE TABLE [dbo].[time_expense] (
	[time_expense_id] uniqueidentifier NOT NULL,
	[account_code_id] uniqueidentifier NULL,
	[approved_by_id] uniqueidentifier NULL,
	[approved_date] datetime NULL,
	[bill_rate] float NULL,
	[charge_status_id] int NULL,
	[clc_completion_image] nvarchar(max) NULL,
	[clc_display_jobcodename] nvarchar(max) NULL,
	[clc_display_phasename] nvarchar(max) NULL,
	[clc_display_receipt_attached] nvarchar(max) NULL,
	[clc_display_role_name] nvarchar(max) NULL,
	[clc_display_slip_value] nvarchar(max) NULL,
	[clc_display_taskname] nvarchar(max) NULL,
	[clc_display_user_name] nvarchar(max) NULL,
	[clc_exp_qty] float NULL,
	[clc_exp_total] float NULL,
	[clc_invoice_number] nvarchar(max) NULL,
	[clc_project_name] nvarchar(max) NULL,
	[clc_project_number] nvarchar(max) NULL,
	[clc_project_principle] int NULL,
	[clc_project_requires_approval] int NULL,
	[clc_project_status] nvarchar(max) NULL,
	[clc_project_type] int NULL,
	[clc_slip_code] nvarchar(max) NULL,
	[clc_time_hours] float NULL,
	[clc_time_total] float NULL,
	[clc_total] float NULL,
	[completion_image] nvarchar(max) NULL,
	[cost_rate] float NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[description] nvarchar(max) NULL,
	[document_id] uniqueidentifier NULL,
	[employee_role] nvarchar(max) NULL,
	[end_datetime] datetime NULL,
	[end_time] datetime NULL,
	[end_time_entry] nvarchar(max) NULL,
	[flag_approved] int NULL,
	[flag_employee_paid_out] int NULL,
	[flag_employee_reimbursable] int NULL,
	[flag_markup] int NULL,
	[flag_receipt] int NULL,
	[flag_reimbursable] int NULL,
	[flag_tax1] int NULL,
	[flag_tax2] int NULL,
	[hours] float NULL,
	[invoice_id] uniqueidentifier NULL,
	[invoiced_amount] float NULL,
	[job_code_id] uniqueidentifier NULL,
	[markup] float NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[notes] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	[phase_id] uniqueidentifier NULL,
	[project_id] uniqueidentifier NULL,
	[qblinkid] nvarchar(max) NULL,
	[rate_type_id] int NULL,
	[role_id] uniqueidentifier NULL,
	[slip_date] datetime NULL,
	[slip_type_id] int NULL,
	[start_datetime] datetime NULL,
	[start_time] datetime NULL,
	[start_time_entry] nvarchar(max) NULL,
	[task_id] uniqueidentifier NULL,
	[task_percent_complete] float NULL,
	[tax1] float NULL,
	[tax2] float NULL,
	[tax_method] nvarchar(max) NULL,
	[tax_type_id] int NULL,
	[total] float NULL,
	[total_with_tax] float NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_time_expense] PRIMARY KEY ([time_expense_id])
)
GO
CREATE TABLE [dbo].[tmp_time_expense_summary] (
	[tmp_time_expense_summary_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_tmp_time_expense_summary] PRIMARY KEY ([tmp_time_expense_summary_id])
)
GO
CREATE TABLE [dbo].[tmp_user_document_project_folder] (
	[tmp_user_document_project_folder_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_tmp_user_document_project_folder] PRIMARY KEY ([tmp_user_document_project_folder_id])
)
GO
CREATE TABLE [dbo].[tmp_user_document_project_folder_filtered] (
	[tmp_user_document_project_folder_filtered_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_tmp_user_document_project_folder_filtered] PRIMARY KEY ([tmp_user_document_project_folder_filtered_id])
)
GO
CREATE TABLE [dbo].[tmp_user_document_project_folder_tree] (
	[tmp_user_document_project_folder_tree_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_tmp_user_document_project_folder_tree] PRIMARY KEY ([tmp_user_document_project_folder_tree_id])
)
GO
CREATE TABLE [dbo].[transaction_items] (
	[transaction_item_id] uniqueidentifier NOT NULL,
	[account_code] nvarchar(255) NULL,
	[account_text] nvarchar(255) NULL,
	[amount] float NULL,
	[amount_refund] float NULL,
	[amount_refund_retainer] float NULL,
	[clc_credit] float NULL,
	[clc_payment] float NULL,
	[clc_refund] float NULL,
	[clc_retainer] float NULL,
	[clc_retainerrefund] float NULL,
	[contact_id] uniqueidentifier NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[flag_adjustment] int NULL,
	[flag_credit] int NULL,
	[flag_export_overpaid] int NULL,
	[flag_exported_for_accounting] int NULL,
	[flag_payment] int NULL,
	[flag_refund] int NULL,
	[flag_retainer] int NULL,
	[flag_retainer_payment_to] int NULL,
	[flag_retainer_refund] int NULL,
	[invoice_id] uniqueidentifier NULL,
	[invoice_id_last] uniqueidentifier NULL,
	[invoice_id_on] uniqueidentifier NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[notes] nvarchar(max) NULL,
	[ol_client_id] int NULL,
	[project_id] uniqueidentifier NULL,
	[qblinkid] nvarchar(255) NULL,
	[refund_id] uniqueidentifier NULL,
	[temp_project_number] nvarchar(255) NULL,
	[tran_item_date] datetime NULL,
	[trans_id] uniqueidentifier NULL,
	[trans_type] nvarchar(255) NULL,
	CONSTRAINT [PK_transaction_items] PRIMARY KEY ([transaction_item_id])
)
GO
CREATE TABLE [dbo].[transaction_table] (
	[trans_id] uniqueidentifier NOT NULL,
	[amount] float NULL,
	[clc_account_balance] float NULL,
	[clc_amount_remaining] float NULL,
	[clc_contact_name] nvarchar(255) NULL,
	[clc_retainer_balance] float NULL,
	[contact_id] uniqueidentifier NULL,
	[flag_credit] int NULL,
	[flag_payment] int NULL,
	[flag_payment_from_retainer] int NULL,
	[flag_payment_to_retainer] int NULL,
	[flag_refund] int NULL,
	[flag_refund_retainer] int NULL,
	[flag_retainer] int NULL,
	[ol_client_id] int NULL,
	[project_id] uniqueidentifier NULL,
	[reference_no] nvarchar(20) NULL,
	[trans_no] int NULL,
	[transaction_date] datetime NULL,
	[transfer_trans_id] uniqueidentifier NULL,
	CONSTRAINT [PK_transaction_table] PRIMARY KEY ([trans_id])
)
GO
CREATE TABLE [dbo].[user_chart_categories] (
	[user_chart_categorie_id] uniqueidentifier NOT NULL,
	[chart_category_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_chart_categories] PRIMARY KEY ([user_chart_categorie_id])
)
GO
CREATE TABLE [dbo].[user_contact] (
	[user_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_contact] PRIMARY KEY ([user_contact_id])
)
GO
CREATE TABLE [dbo].[user_document_filter] (
	[user_document_filter_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_user_document_filter] PRIMARY KEY ([user_document_filter_id])
)
GO
CREATE TABLE [dbo].[user_document_filter_params] (
	[user_document_filter_params_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_user_document_filter_params] PRIMARY KEY ([user_document_filter_params_id])
)
GO
CREATE TABLE [dbo].[user_home_master_items] (
	[user_home_master_item_id] uniqueidentifier NOT NULL,
	[home_master_item_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_home_master_items] PRIMARY KEY ([user_home_master_item_id])
)
GO
CREATE TABLE [dbo].[user_hr] (
	[user_hr_id] uniqueidentifier NOT NULL,
	[bill_rate] float NULL,
	[bio] nvarchar(max) NULL,
	[birth_date] datetime NULL,
	[comments] nvarchar(max) NULL,
	[cost_rate] float NULL,
	[dpe_salary] float NULL,
	[dse_salary] float NULL,
	[employee_number] nvarchar(255) NULL,
	[hourly_date_of_adjustment] datetime NULL,
	[hourly_wage] float NULL,
	[is_hourly] int NULL,
	[is_te_prefilled] int NULL,
	[modify_date] datetime NULL,
	[ol_client_id] int NULL,
	[overhead_tag] int NULL,
	[picture_image] nvarchar(255) NULL,
	[qblinkid] nvarchar(255) NULL,
	[req_hours1] float NULL,
	[req_hours2] float NULL,
	[req_hours3] float NULL,
	[req_hours4] float NULL,
	[req_hours5] float NULL,
	[req_hours6] float NULL,
	[req_hours7] float NULL,
	[salary_annual] float NULL,
	[salary_date_of_adjustment] datetime NULL,
	[ssn] nvarchar(255) NULL,
	[start_date] datetime NULL,
	[termination_date] datetime NULL,
	[time_expense_slip_date_option] nvarchar(255) NULL,
	[time_expense_slip_emp_option] nvarchar(255) NULL,
	[time_expense_slip_proj_option] nvarchar(255) NULL,
	[time_expense_slip_type_option] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_hr] PRIMARY KEY ([user_hr_id])
)
GO
CREATE TABLE [dbo].[user_list_filter] (
	[user_list_filter_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_user_list_filter] PRIMARY KEY ([user_list_filter_id])
)
GO
CREATE TABLE [dbo].[user_pref_document_template_filter] (
	[user_pref_document_template_filter_id] uniqueidentifier NOT NULL,
	CONSTRAINT [PK_user_pref_document_template_filter] PRIMARY KEY ([user_pref_document_template_filter_id])
)
GO
CREATE TABLE [dbo].[user_registry] (
	[user_id] uniqueidentifier NULL,
	[module_name] nvarchar(255) NULL,
	[selected_tab] nvarchar(255) NULL,
	[selectedID] nvarchar(255) NULL
)
GO
CREATE TABLE [dbo].[user_security_privilege] (
	[user_security_privilege_id] uniqueidentifier NOT NULL,
	[security_privilege_id] uniqueidentifier NULL,
	[is_allowed] int NULL,
	[user_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[is_custom] int NULL,
	CONSTRAINT [PK_user_security_privilege] PRIMARY KEY ([user_security_privilege_id])
)
GO
CREATE TABLE [dbo].[user_security_report] (
	[users_security_report_id] uniqueidentifier NOT NULL,
	[is_allowed] int NULL,
	[is_custom] int NULL,
	[ol_client_id] int NULL,
	[report_id] uniqueidentifier NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_security_report] PRIMARY KEY ([users_security_report_id])
)
GO
CREATE TABLE [dbo].[user_stats] (
	[user_id] uniqueidentifier NULL
)
GO
CREATE TABLE [dbo].[user_sync_contact] (
	[user_sync_contact_id] uniqueidentifier NOT NULL,
	[contact_id] uniqueidentifier NULL,
	[flag_for_search] int NULL,
	[ol_client_id] int NULL,
	[sync_id_apple] nvarchar(255) NULL,
	[sync_id_entourage] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_sync_contact] PRIMARY KEY ([user_sync_contact_id])
)
GO
CREATE TABLE [dbo].[user_sync_email] (
	[user_sync_email_id] uniqueidentifier NOT NULL,
	[email_id] uniqueidentifier NULL,
	[ol_client_id] int NULL,
	[sync_id_apple] nvarchar(255) NULL,
	[sync_id_entourage] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_sync_email] PRIMARY KEY ([user_sync_email_id])
)
GO
CREATE TABLE [dbo].[user_sync_event] (
	[user_sync_event_id] uniqueidentifier NOT NULL,
	[event_id] decimal(18, 0) NULL,
	[flag_for_search] int NULL,
	[ol_client_id] int NULL,
	[sync_id_apple] nvarchar(255) NULL,
	[sync_id_entourage] nvarchar(255) NULL,
	[sync_id_outlook] nvarchar(255) NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_sync_event] PRIMARY KEY ([user_sync_event_id])
)
GO
CREATE TABLE [dbo].[user_sync_options] (
	[user_sync_options_id] uniqueidentifier NOT NULL,
	[days_to_sync] int NULL,
	[email_default_type] nvarchar(255) NULL,
	[email_show_new_message] int NULL,
	[email_signature] nvarchar(max) NULL,
	[email_signature_type] nvarchar(255) NULL,
	[flag_attachments_encoded] int NULL,
	[flag_attachments_orig] int NULL,
	[flag_auto_sync_emails] int NULL,
	[flag_upload_attachment_on_server] int NULL,
	[last_sync_contacts] datetime NULL,
	[last_sync_emails] datetime NULL,
	[last_sync_events] datetime NULL,
	[mac_contacts_client] nvarchar(255) NULL,
	[mac_email_client] nvarchar(255) NULL,
	[mac_events_client] nvarchar(255) NULL,
	[mac_tasks_client] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[outlook_folder] nvarchar(255) NULL,
	[pc_client] nvarchar(255) NULL,
	[personal_mail_folder] nvarchar(255) NULL,
	[qblinkid] nvarchar(255) NULL,
	[sync_contacts_flag] int NULL,
	[sync_emails_flag] int NULL,
	[sync_events_flag] int NULL,
	[sync_folder] nvarchar(255) NULL,
	[sync_tasks_flag] int NULL,
	[use_sync_flag] int NULL,
	[user_id] uniqueidentifier NULL,
	CONSTRAINT [PK_user_sync_options] PRIMARY KEY ([user_sync_options_id])
)
GO
CREATE TABLE [dbo].[user_table] (
	[user_id] uniqueidentifier NOT NULL,
	[cache_serialized] nvarchar(max) NULL,
	[calendar_set_assigned] int NULL,
	[calendar_view] nvarchar(255) NULL,
	[chart_filter_restriction] int NULL,
	[clc_below_eff_target] int NULL,
	[clc_lastwk_billable_hrs] float NULL,
	[clc_lastwk_efficiency] float NULL,
	[clc_lastyr_billable_hrs] float NULL,
	[clc_lastyr_efficiency] float NULL,
	[clc_user_name] nvarchar(255) NULL,
	[color] nvarchar(255) NULL,
	[comments] nvarchar(max) NULL,
	[contact_id] uniqueidentifier NULL,
	[create_date] datetime NULL,
	[created_by_id] uniqueidentifier NULL,
	[custom_security_options] int NULL,
	[flag_maintain_state] tinyint NULL,
	[flag_show_on_eff_report] int NULL,
	[flag_update_check] int NULL,
	[help_web_option] nvarchar(255) NULL,
	[home_screen_id] uniqueidentifier NULL,
	[initials] nvarchar(255) NULL,
	[is_active] int NULL,
	[is_deleted] int NULL,
	[is_licensed] int NULL,
	[modified_by_id] uniqueidentifier NULL,
	[modify_date] datetime NULL,
	[nSlip] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[OnlineActID] nvarchar(255) NULL,
	[principal_flag] int NULL,
	[privilege] nvarchar(255) NULL,
	[project_default] nvarchar(255) NULL,
	[qblinkid] nvarchar(255) NULL,
	[security_group_id] uniqueidentifier NULL,
	[simple_help_flag] int NULL,
	[skype_default_option] int NULL,
	[slip_date_default] nvarchar(255) NULL,
	[slip_employee_default] nvarchar(255) NULL,
	[status] nvarchar(255) NULL,
	[tab_number] int NULL,
	[time_project_vl_format] int NULL,
	[time_slip_type_default] nvarchar(255) NULL,
	[todo_look_ahead] int NULL,
	[user_hr_id] uniqueidentifier NULL,
	[user_logon] nvarchar(255) NULL,
	[user_password] nvarchar(255) NULL,
	[user_sync_options_id] uniqueidentifier NULL,
	[web_map_url_id] uniqueidentifier NULL,
	[window_height] int NULL,
	[window_width] int NULL,
	[window_x] int NULL,
	[window_y] int NULL,
	CONSTRAINT [PK_user_table] PRIMARY KEY ([user_id])
)
GO
CREATE TABLE [dbo].[value_lists] (
	[vl_id] int NOT NULL,
	[ol_client_id] int NULL,
	[description] nvarchar(255) NULL,
	CONSTRAINT [PK_value_lists] PRIMARY KEY ([vl_id])
)
GO
CREATE TABLE [dbo].[value_lists_values] (
	[vl_values_id] uniqueidentifier NOT NULL,
	[addflag] int NULL,
	[category] nvarchar(255) NULL,
	[code] nvarchar(255) NULL,
	[description] nvarchar(max) NULL,
	[is_active] int NULL,
	[is_default] int NULL,
	[is_system] int NULL,
	[name] nvarchar(255) NULL,
	[ol_client_id] int NULL,
	[qb_type] nvarchar(255) NULL,
	[shuffle] int NULL,
	[sort_order] int NULL,
	[tmp_id] int NULL,
	[vl_id] int NULL,
	CONSTRAINT [PK_value_lists_values] PRIMARY KEY ([vl_values_id])
)
GO
Create PROCEDURE [dbo].[spGetPaginatedRecords] ( @startIndex INT ,@pageSize INT ,@sortBy NVARCHAR(30) ,@Query NVARCHAR(MAX) ) AS SET NOCOUNT ON DECLARE @sqlStatement NVARCHAR(max)     ,@upperBound INT IF @startIndex < 1     SET @startIndex = 1 IF @pageSize < 1     SET @pageSize = 1 SET @upperBound = @startIndex + @pageSize SET @sqlStatement = ' Select * from ( SELECT  ROW_NUMBER() OVER(ORDER BY ' + @sortBy + ') AS rowNumber, * FROM ( ' + @Query +' ) AS AOTable) As AO  WHERE  rowNumber >= ' + CONVERT(VARCHAR(9), @startIndex) + ' AND rowNumber <  ' + CONVERT(VARCHAR(9), @upperBound) exec (@sqlStatement) 
GO
CREATE PROCEDURE [dbo].[sp_ContactCheckBox_INS_byPK] (@contact_check_box_id uniqueidentifier, @contact_id uniqueidentifier, @is_selected int, @is_visible int, @ol_client_id int, @sort_order int, @vl_values_id uniqueidentifier) AS
INSERT INTO [contact_checkbox] ([contact_check_box_id], [contact_id], [is_selected], [is_visible], [ol_client_id], [sort_order], [vl_values_id])
VALUES (@contact_check_box_id, @contact_id, @is_selected, @is_visible, @ol_client_id, @sort_order, @vl_values_id)
GO
CREATE PROCEDURE [dbo].[sp_ContactCheckBox_UPDATE_byPK] (@contact_check_box_id uniqueidentifier, @contact_id uniqueidentifier, @is_selected int, @is_visible int, @ol_client_id int, @sort_order int, @vl_values_id uniqueidentifier) AS
UPDATE [contact_checkbox] SET [contact_id] = @contact_id, [is_selected] = @is_selected, [is_visible] = @is_visible, [ol_client_id] = @ol_client_id, [sort_order] = @sort_order, [vl_values_id] = @vl_values_id
WHERE [contact_check_box_id] = @contact_check_box_id
GO
CREATE PROCEDURE [dbo].[sp_ContactCommunicationDetailsRevised_INS_byPK] (@communication_id uniqueidentifier, @communication_type_id uniqueidentifier, @description nvarchar(max), @extension nvarchar(255), @contact_id uniqueidentifier, @ol_client_id int, @address_id uniqueidentifier, @sort_order int, @shuffle int, @system_type_id int, @qblinkid nvarchar(255)) AS
INSERT INTO [communications] ([communication_id], [communication_type_id], [description], [extension], [contact_id], [ol_Client_ID], [address_id], [sort_order], [shuffle], [system_type_id], [qblinkid])
VALUES (@communication_id, @communication_type_id, @description, @extension, @contact_id, @ol_client_id, @address_id, @sort_order, @shuffle, @system_type_id, @qblinkid)
GO
CREATE PROCEDURE [dbo].[sp_ContactCommunicationDetailsRevised_UPDATE_byPK] (@communication_id uniqueidentifier, @communication_type_id uniqueidentifier, @description nvarchar(max), @extension nvarchar(255), @contact_id uniqueidentifier, @ol_client_id int, @address_id uniqueidentifier, @sort_order int, @shuffle int, @system_type_id int, @qblinkid nvarchar(255)) AS
UPDATE [communications] SET [communication_type_id] = @communication_type_id, [description] = @description, [extension] = @extension, [contact_id] = @contact_id, [ol_Client_ID] = @ol_client_id, [address_id] = @address_id, [sort_order] = @sort_order, [shuffle] = @shuffle, [system_type_id] = @system_type_id, [qblinkid] = @qblinkid
WHERE [communication_id] = @communication_id
GO
CREATE PROCEDURE [dbo].[Recal_Inv_Previous_Balance] (@in_proj uniqueidentifier) AS
UPDATE [invoice] SET [previous_balance] =
	ISNULL((SELECT SUM(ISNULL(I2.[invoice_amount], 0)) FROM [invoice] I2 WHERE I2.[project_id] = [invoice].[project_id] AND I2.[invoice_date] < [invoice].[invoice_date]), 0)
	- ISNULL((SELECT SUM(TI.[amount]) FROM [transaction_items] TI INNER JOIN [invoice] I3 ON TI.[invoice_id_on] = I3.[invoice_id]
		WHERE I3.[project_id] = [invoice].[project_id] AND I3.[invoice_date] < [invoice].[invoice_date]
		AND ISNULL(TI.[flag_retainer_payment_to], 0) = 0 AND ISNULL(TI.[amount], 0) > 0 AND TI.[trans_type] <> 'Overpayment' AND TI.[trans_type] <> 'Refund'), 0)
WHERE [project_id] = @in_proj
GO
-- The report centre's standard reports run their report row's sql_query as a procedure: each selects the columns its report shows.
CREATE PROCEDURE [dbo].[rpt_NoteList] AS
SELECT CONVERT(nvarchar(36), note.note_id) AS NOTEID, note.create_date AS NOTEDATE, note.clc_note_type AS NOTETYPE, project.project_number AS PROJNO, project.project_name AS PROJNAME, contact.last_name AS CONLAST, contact.first_name AS CONFIRST, user_table.clc_user_name AS CREATEDBY, CONVERT(nvarchar(MAX), note.note_comment) AS NOTE FROM note LEFT JOIN note_project ON note_project.note_id = note.note_id LEFT JOIN project ON project.project_id = note_project.project_id LEFT JOIN note_contact ON note_contact.note_id = note.note_id LEFT JOIN contact ON contact.contact_id = note_contact.contact_id LEFT JOIN user_table ON user_table.user_id = note.created_by_id
GO
CREATE PROCEDURE [dbo].[rpt_TimeCard] AS
SELECT CONVERT(nvarchar(36), te.time_expense_id) AS TEID, te.slip_date AS SLIPDATE, te.slip_type_id AS SLIPTYPE, ut.clc_user_name AS EMPLOYEE, p.project_number AS PROJNO, p.project_name AS PROJNAME, pp.phase_name AS PHASE, jc.job_code_name AS SERVICETYPE, te.hours AS HOURS, te.bill_rate AS RATE, te.total AS TOTAL, CONVERT(nvarchar(MAX), te.description) AS DESCRIPTION FROM time_expense te LEFT JOIN user_table ut ON ut.user_id = te.user_id LEFT JOIN project p ON p.project_id = te.project_id LEFT JOIN project_phase pp ON pp.project_phase_id = te.phase_id LEFT JOIN project_job_code jc ON jc.project_job_code_id = te.job_code_id WHERE te.slip_type_id = 1
GO
CREATE PROCEDURE [dbo].[rpt_TimeExpenseList] AS
SELECT CONVERT(nvarchar(36), te.time_expense_id) AS TEID, te.slip_date AS SLIPDATE, te.slip_type_id AS SLIPTYPE, ut.clc_user_name AS EMPLOYEE, p.project_number AS PROJNO, p.project_name AS PROJNAME, pp.phase_name AS PHASE, jc.job_code_name AS SERVICETYPE, te.hours AS HOURS, te.bill_rate AS RATE, te.total AS TOTAL, CONVERT(nvarchar(MAX), te.description) AS DESCRIPTION FROM time_expense te LEFT JOIN user_table ut ON ut.user_id = te.user_id LEFT JOIN project p ON p.project_id = te.project_id LEFT JOIN project_phase pp ON pp.project_phase_id = te.phase_id LEFT JOIN project_job_code jc ON jc.project_job_code_id = te.job_code_id
GO
CREATE PROCEDURE [dbo].[rpt_RFILog] AS
SELECT CONVERT(nvarchar(36), r.rfi_id) AS RFIID, r.rfi_number AS RFINO, p.project_number AS PROJNO, p.project_name AS PROJNAME, r.clc_contact_name AS CONTACT, CONVERT(nvarchar(MAX), r.description) AS DESCRIPTION, r.date_received AS RECEIVED, r.clc_due_date AS DUE, r.date_returned AS RETURNED, vlv.description AS STATUS FROM rfi r LEFT JOIN rfi_project rp ON rp.rfi_id = r.rfi_id LEFT JOIN project p ON p.project_id = rp.project_id LEFT JOIN value_lists_values vlv ON vlv.vl_values_id = r.status_id
GO
CREATE PROCEDURE [dbo].[rpt_SubmittalList] AS
SELECT CONVERT(nvarchar(36), s.submittal_id) AS SUBMITTALID, s.submittal_nr AS SUBMITTALNO, p.project_number AS PROJNO, p.project_name AS PROJNAME, lu.clc_user_name AS LEADER, rc.last_name AS RESPLAST, rc.first_name AS RESPFIRST, c.last_name AS CONLAST, c.first_name AS CONFIRST, s.received_date AS SDATE, vlv.description AS STATUS FROM submittal s LEFT JOIN submittal_project sp ON sp.submittal_id = s.submittal_id LEFT JOIN project p ON p.project_id = sp.project_id LEFT JOIN user_table lu ON lu.user_id = p.project_leader_id LEFT JOIN user_table ru ON ru.user_id = s.responsible_user_id LEFT JOIN contact rc ON rc.contact_id = ru.contact_id LEFT JOIN contact c ON c.contact_id = p.contact_id LEFT JOIN value_lists_values vlv ON vlv.vl_values_id = s.status_id
GO
CREATE PROCEDURE [dbo].[rpt_DrawingRegister] AS
SELECT CONVERT(nvarchar(36), d.drawing_id) AS DRAWINGID, d.drawing_nr AS DRAWINGNO, d.title AS TITLE, d.latest_revision AS REVISION, d.date_issued AS ISSUED, vlv.description AS STATUS, p.project_number AS PROJNO, p.project_name AS PROJNAME FROM drawing d LEFT JOIN drawing_project dp ON dp.drawing_id = d.drawing_id LEFT JOIN project p ON p.project_id = dp.project_id LEFT JOIN value_lists_values vlv ON vlv.vl_values_id = d.status_id
GO
CREATE PROCEDURE [dbo].[rpt_ProjectSummary] AS
SELECT CONVERT(nvarchar(36), p.project_id) AS PROJID, p.project_number AS PROJNO, p.project_name AS PROJNAME, c.contact_name AS CLIENT, p.status AS STATUS, pu.clc_user_name AS PRINCIPAL, lu.clc_user_name AS LEADER, (SELECT ISNULL(SUM(i.invoice_amount), 0) FROM invoice i WHERE i.project_id = p.project_id AND i.flag_finalized = 1) AS INVOICED, (SELECT ISNULL(SUM(i.invoice_remaining), 0) FROM invoice i WHERE i.project_id = p.project_id AND i.flag_finalized = 1) AS BALANCE FROM project p LEFT JOIN contact c ON c.contact_id = p.contact_id LEFT JOIN user_table pu ON pu.user_id = p.principle_id LEFT JOIN user_table lu ON lu.user_id = p.project_leader_id
GO
CREATE PROCEDURE [dbo].[rpt_InvoiceStatement] AS
SELECT CONVERT(nvarchar(36), i.invoice_id) AS INVID, i.invoice_number AS INVNO, i.invoice_date AS INVDATE, p.project_number AS PROJNO, p.project_name AS PROJNAME, CONVERT(nvarchar(36), i.contact_id) AS CONID, c.contact_name AS CLIENT, i.invoice_amount AS AMOUNT, i.invoice_paid AS PAID, i.invoice_remaining AS BALANCE FROM invoice i LEFT JOIN project p ON p.project_id = i.project_id LEFT JOIN contact c ON c.contact_id = i.contact_id WHERE i.flag_finalized = 1
GO
CREATE PROCEDURE [dbo].[rpt_ContactList] AS
SELECT CONVERT(nvarchar(36), c.contact_id) AS CONID, c.last_name AS CONLAST, c.first_name AS CONFIRST, c.company_name AS COMPANY, a.tab_number AS TABNO, a.tab_name AS TABNAME, a.address1 AS ADDRESS, a.city AS CONCITY, a.state AS CONSTATE, a.zip AS CONZIP FROM contact c LEFT JOIN address a ON a.contact_id = c.contact_id
GO
