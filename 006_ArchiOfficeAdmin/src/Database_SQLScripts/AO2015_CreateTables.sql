-- Database schema of the 2015 release: one CREATE TABLE per batch, written from the tables and
-- columns the program reads and writes (the ORM classes, the raw SQL of every part, the conversion
-- tool's column lists). AONewDB.gf_CreateTables splits this file on every upper-case two-letter
-- batch separator, even inside words, so that sequence appears only on the separator lines below.
-- Keys are client-made uniqueidentifiers except where the code uses another column; event_id is
-- the one identity. Columns are NULL-able except keys. Columns that DeployDatabaseChanges adds at
-- login (its ALTER TABLE errors are ignored there) are already here. The Employee view and the
-- six stored procedures at the end are the ones the code reads or calls by name, written from
-- their callers (for Recal_Inv_Previous_Balance, from Invoice.calculatePreviousBalance's rule).
CREATE TABLE [dbo].[account_code] (
    [account_code_id] uniqueidentifier NOT NULL,
    [modify_date] datetime NULL,
    [default_amount] float NULL,
    [cost_rate] float NULL,
    [ol_client_id] int NULL,
    [default_quantity] int NULL,
    [mark_up] int NULL,
    [emp_reimbursable] int NULL,
    [account_type] nvarchar(255) NULL,
    [name] nvarchar(255) NULL,
    [code] nvarchar(255) NULL,
    [qblinkid] nvarchar(255) NULL,
    CONSTRAINT [PK_account_code] PRIMARY KEY ([account_code_id])
)
GO

CREATE TABLE [dbo].[accounting] (
    [accounting_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [account_memo_format] nvarchar(max) NULL,
    [account_name_format] nvarchar(255) NULL,
    [account_name_format_sample] nvarchar(255) NULL,
    [unlock_accounting_process] int NULL,
    [use_qbooks_sync] int NULL,
    [export_type] nvarchar(255) NULL,
    [qblinkid] nvarchar(255) NULL,
    CONSTRAINT [PK_accounting] PRIMARY KEY ([accounting_id])
)
GO

CREATE TABLE [dbo].[address] (
    [mailing_flag] int NULL,
    [contact_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [tab_number] int NULL,
    [address_id] uniqueidentifier NOT NULL,
    [address1] nvarchar(255) NULL,
    [modify_date] datetime NULL,
    [billing_flag] int NULL,
    [zip] nvarchar(255) NULL,
    [city] nvarchar(255) NULL,
    [tab_name] nvarchar(255) NULL,
    [create_date] datetime NULL,
    [address2] nvarchar(255) NULL,
    [directory_flag] int NULL,
    [sync_flag] int NULL,
    [first_name] nvarchar(255) NULL,
    [last_name] nvarchar(255) NULL,
    [middle_initial] nvarchar(255) NULL,
    [company_name] nvarchar(255) NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [salutation] nvarchar(255) NULL,
    [country] nvarchar(255) NULL,
    [state] nvarchar(255) NULL,
    [qblinkid] nvarchar(255) NULL,
    CONSTRAINT [PK_address] PRIMARY KEY ([address_id])
)
GO

CREATE TABLE [dbo].[AOSTable] (
    [ParamName] nvarchar(255) NOT NULL,
    [ParamValue] nvarchar(max) NULL,
    CONSTRAINT [PK_AOSTable] PRIMARY KEY ([ParamName])
)
GO

CREATE TABLE [dbo].[AOUsers] (
    [aouser_id] uniqueidentifier NOT NULL,
    [user_id] uniqueidentifier NULL,
    [logintime] datetime NULL,
    [misc1] nvarchar(255) NULL,
    [misc2] nvarchar(255) NULL,
    CONSTRAINT [PK_AOUsers] PRIMARY KEY ([aouser_id])
)
GO

CREATE TABLE [dbo].[BQLicense] (
    [ProductCode] nvarchar(255) NOT NULL,
    [LicKey] nvarchar(255) NULL,
    CONSTRAINT [PK_BQLicense] PRIMARY KEY ([ProductCode])
)
GO

-- chart_type, chart_category, user_id: the charts the dashboard setup of a user offers (Preference/UsersDashBoardsDefault)
CREATE TABLE [dbo].[chart] (
    [chart_id] uniqueidentifier NOT NULL,
    [chart_name] nvarchar(255) NULL,
    [chart_type] nvarchar(255) NULL,
    [chart_category] nvarchar(255) NULL,
    [user_id] uniqueidentifier NULL,
    CONSTRAINT [PK_chart] PRIMARY KEY ([chart_id])
)
GO

CREATE TABLE [dbo].[chart_categories] (
    [chart_category_id] uniqueidentifier NOT NULL,
    [name] nvarchar(255) NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [ol_client_id] int NULL,
    [flag_system] int NULL,
    CONSTRAINT [PK_chart_categories] PRIMARY KEY ([chart_category_id])
)
GO

CREATE TABLE [dbo].[chart_series] (
    [series_id] uniqueidentifier NOT NULL,
    [series_sql_query] nvarchar(max) NULL,
    [series_label] nvarchar(255) NULL,
    [chart_id] uniqueidentifier NULL,
    CONSTRAINT [PK_chart_series] PRIMARY KEY ([series_id])
)
GO

CREATE TABLE [dbo].[ChartFilters] (
    [chart_filter_id] uniqueidentifier NOT NULL,
    [dateFrom] datetime NULL,
    [dateTo] datetime NULL,
    [userfilter] nvarchar(max) NULL,
    [flagExcludeCurMonth] int NULL,
    [departmentfilter] nvarchar(max) NULL,
    [flagActiveProjects] int NULL,
    [filter_range] nvarchar(max) NULL,
    [ChargeStatus] nvarchar(255) NULL,
    [reimbStatus] nvarchar(255) NULL,
    [leaderFilter] nvarchar(max) NULL,
    [chart_id] uniqueidentifier NULL,
    [user_id] uniqueidentifier NULL,
    [form_name] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_ChartFilters] PRIMARY KEY ([chart_filter_id])
)
GO

CREATE TABLE [dbo].[communications] (
    [communication_id] uniqueidentifier NOT NULL,
    [ol_Client_ID] int NULL,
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
    [misc_image] nvarchar(max) NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [clc_flag_billing] nvarchar(255) NULL,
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
    [vl_values_id] uniqueidentifier NULL,
    [is_selected] int NULL,
    [is_visible] int NULL,
    [ol_client_id] int NULL,
    [sort_order] int NULL,
    CONSTRAINT [PK_contact_checkbox] PRIMARY KEY ([contact_check_box_id])
)
GO

CREATE TABLE [dbo].[contact_misc] (
    [contacts_misc_id] uniqueidentifier NOT NULL,
    [field_name] nvarchar(255) NULL,
    [field_value] nvarchar(max) NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [image] nvarchar(max) NULL,
    [ol_client_id] int NULL,
    [contact_id] uniqueidentifier NULL,
    [notes_secure] nvarchar(max) NULL,
    CONSTRAINT [PK_contact_misc] PRIMARY KEY ([contacts_misc_id])
)
GO

CREATE TABLE [dbo].[document] (
    [document_id] uniqueidentifier NOT NULL,
    [file_unc_path] nvarchar(max) NULL,
    [pref_document_template_id] uniqueidentifier NULL,
    [clc_file_type] nvarchar(255) NULL,
    [clc_file_type_id] uniqueidentifier NULL,
    [thumbnail] nvarchar(255) NULL,
    [is_link] int NULL,
    [clc_project_id] uniqueidentifier NULL,
    [is_folder] int NULL,
    [parent_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_project_name] nvarchar(255) NULL,
    [created_by_id] uniqueidentifier NULL,
    [clc_file_type_icon] nvarchar(255) NULL,
    [title] nvarchar(255) NULL,
    [description] nvarchar(max) NULL,
    [document_date] datetime NULL,
    [sequence_nr] smallint NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [pref_document_type_id] uniqueidentifier NULL,
    [record_type] nvarchar(255) NULL,
    [sort_order] int NULL,
    [last_viewed_by_id] uniqueidentifier NULL,
    [source] nvarchar(255) NULL,
    [proposal_use_flag] int NULL,
    [last_viewed_date] datetime NULL,
    [default_contact_id] uniqueidentifier NULL,
    [zip_password] nvarchar(255) NULL,
    [modified_by_id] uniqueidentifier NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [clc_file_ext] nvarchar(255) NULL,
    [clc_file_size] nvarchar(255) NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [shuffle] int NULL,
    [document_status] nvarchar(255) NULL,
    [doc_path] nvarchar(max) NULL,
    [create_key] nvarchar(255) NULL,
    [file_name] nvarchar(255) NULL,
    [clc_file_type_icon_fullsize] nvarchar(255) NULL,
    [is_email] int NULL,
    [use_v9filepath] int NULL,
    [is_attachment] int NULL,
    [clc_project_folder] nvarchar(max) NULL,
    [lock_status] nvarchar(255) NULL,
    [file_storage_structure] nvarchar(max) NULL,
    [flag_use] smallint NULL,
    [temp_internal] smallint NULL,
    CONSTRAINT [PK_document] PRIMARY KEY ([document_id])
)
GO

CREATE TABLE [dbo].[document_contact] (
    [document_contact_id] uniqueidentifier NOT NULL,
    [document_id] uniqueidentifier NULL,
    [contact_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [is_default_contact] int NULL,
    [project_id] uniqueidentifier NULL,
    CONSTRAINT [PK_document_contact] PRIMARY KEY ([document_contact_id])
)
GO

CREATE TABLE [dbo].[document_project] (
    [document_project_id] uniqueidentifier NOT NULL,
    [document_id] uniqueidentifier NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_document_project] PRIMARY KEY ([document_project_id])
)
GO

CREATE TABLE [dbo].[drawing] (
    [drawing_id] uniqueidentifier NOT NULL,
    [ol_client_id] smallint NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [date_issued] datetime NULL,
    [drawing_nr] nvarchar(255) NULL,
    [latest_revision] nvarchar(255) NULL,
    [title] nvarchar(255) NULL,
    [comments] nvarchar(max) NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [clc_created_by_name] nvarchar(255) NULL,
    [clc_project_name] nvarchar(255) NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [status_id] uniqueidentifier NULL,
    CONSTRAINT [PK_drawing] PRIMARY KEY ([drawing_id])
)
GO

CREATE TABLE [dbo].[drawing_contact] (
    [drawing_contact_id] uniqueidentifier NOT NULL,
    [drawing_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [contact_id] uniqueidentifier NULL,
    CONSTRAINT [PK_drawing_contact] PRIMARY KEY ([drawing_contact_id])
)
GO

CREATE TABLE [dbo].[drawing_document] (
    [drawing_document_id] uniqueidentifier NOT NULL,
    [drawing_id] uniqueidentifier NULL,
    [document_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_drawing_document] PRIMARY KEY ([drawing_document_id])
)
GO

CREATE TABLE [dbo].[drawing_project] (
    [drawing_project_id] uniqueidentifier NOT NULL,
    [drawing_id] uniqueidentifier NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_drawing_project] PRIMARY KEY ([drawing_project_id])
)
GO

CREATE TABLE [dbo].[email] (
    [email_id] uniqueidentifier NOT NULL,
    [document_id] uniqueidentifier NULL,
    [category] nvarchar(255) NULL,
    [created_by_id] uniqueidentifier NULL,
    [create_date] datetime NULL,
    [email_bcc] nvarchar(255) NULL,
    [email_cc] nvarchar(255) NULL,
    [email_date] datetime NULL,
    [email_format_type] nvarchar(255) NULL,
    [email_from] nvarchar(255) NULL,
    [email_html_body] nvarchar(max) NULL,
    [email_sent_on] datetime NULL,
    [email_status] nvarchar(255) NULL,
    [email_subject] nvarchar(255) NULL,
    [email_text_body] nvarchar(max) NULL,
    [email_to] nvarchar(255) NULL,
    [modify_date] datetime NULL,
    [modified_by_id] uniqueidentifier NULL,
    [receive_date] datetime NULL,
    [ol_client_id] int NULL,
    [email_path] nvarchar(max) NULL,
    [clc_project_name] nvarchar(255) NULL,
    CONSTRAINT [PK_email] PRIMARY KEY ([email_id])
)
GO

CREATE TABLE [dbo].[email_attachment] (
    [email_attachment_id] uniqueidentifier NOT NULL,
    [email_id] uniqueidentifier NULL,
    [document_id] uniqueidentifier NULL,
    [filepath] nvarchar(max) NULL,
    [create_date] datetime NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [modify_date] datetime NULL,
    [ol_client_id] int NULL,
    [filename_original] nvarchar(255) NULL,
    [filename_encoded] nvarchar(255) NULL,
    [filename_used] nvarchar(255) NULL,
    CONSTRAINT [PK_email_attachment] PRIMARY KEY ([email_attachment_id])
)
GO

CREATE TABLE [dbo].[event] (
    [event_id] int IDENTITY(1,1) NOT NULL,
    [created_by_id] uniqueidentifier NULL,
    [event_recurrence_id] uniqueidentifier NULL,
    [start_datetime] datetime NULL,
    [end_datetime] datetime NULL,
    [project_id] uniqueidentifier NULL,
    [GUIDevent_id] uniqueidentifier NULL,
    [clc_flag_outlook] nvarchar(255) NULL,
    [event_type] nvarchar(255) NULL,
    [event_type_id] uniqueidentifier NULL,
    [description] nvarchar(max) NULL,
    [name] nvarchar(255) NULL,
    [duration] float NULL,
    [flag_repeating_event] int NULL,
    [user_ids] nvarchar(max) NULL,
    [flag_all_day_event] int NULL,
    [ol_client_id] int NULL,
    [clc_project_name] nvarchar(255) NULL,
    [clc_project_number] nvarchar(255) NULL,
    [all_day_event] int NULL,
    [start_time] datetime NULL,
    [end_time] datetime NULL,
    [event_date] datetime NULL,
    [rfi_id] uniqueidentifier NULL,
    [create_date] datetime NULL,
    [submittal_id] uniqueidentifier NULL,
    [modify_date] datetime NULL,
    [flag_progress_done] int NULL,
    [clc_eventstatus] nvarchar(255) NULL,
    [pref_milestone_id] uniqueidentifier NULL,
    [clc_duration] float NULL,
    [task_id] uniqueidentifier NULL,
    [sort_order] int NULL,
    [modified_by_id] uniqueidentifier NULL,
    [progress_done_date] datetime NULL,
    [csi_id] uniqueidentifier NULL,
    [clc_event_conflict] nvarchar(255) NULL,
    [csi_description] nvarchar(max) NULL,
    [comments] nvarchar(max) NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [clc_user] nvarchar(255) NULL,
    [clc_assigned_user] nvarchar(255) NULL,
    [clc_assigned_contact] nvarchar(255) NULL,
    CONSTRAINT [PK_event] PRIMARY KEY ([event_id])
)
GO

CREATE TABLE [dbo].[event_attendee] (
    [event_attendee_id] uniqueidentifier NOT NULL,
    [Event_id] int NULL,
    [user_id] uniqueidentifier NULL,
    [contact_id] uniqueidentifier NULL,
    [description] nvarchar(max) NULL,
    [clc_user_name] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    [clc_event_conflict] nvarchar(255) NULL,
    CONSTRAINT [PK_event_attendee] PRIMARY KEY ([event_attendee_id])
)
GO

CREATE TABLE [dbo].[event_document] (
    [event_document_id] uniqueidentifier NOT NULL,
    [event_id] int NULL,
    [document_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_event_document] PRIMARY KEY ([event_document_id])
)
GO

-- pattern .. MonthofYear: the repeat pattern the event repeat dialog (001 Cal/RepeatEvent) saves through clsEvents.InsertRecurrenceEntry
CREATE TABLE [dbo].[event_recurrence] (
    [event_recurrence_id] uniqueidentifier NOT NULL,
    [range_type] nvarchar(255) NULL,
    [number_of_occurrences] int NULL,
    [pattern] nvarchar(255) NULL,
    [frequency] int NULL,
    [pattern_type] int NULL,
    [days_of_week] nvarchar(255) NULL,
    [qualifier] nvarchar(255) NULL,
    [start_datetime] datetime NULL,
    [stop_datetime] datetime NULL,
    [occurrence_end_by] datetime NULL,
    [DayofMonth] int NULL,
    [MonthofYear] int NULL,
    CONSTRAINT [PK_event_recurrence] PRIMARY KEY ([event_recurrence_id])
)
GO

CREATE TABLE [dbo].[event_temp] (
    [event_id] int IDENTITY(1,1) NOT NULL,
    [ol_client_id] int NULL,
    [create_date] datetime NULL,
    [all_day_event] int NULL,
    [csi_id] uniqueidentifier NULL,
    [duration] float NULL,
    [end_time] datetime NULL,
    [event_date] datetime NULL,
    [description] nvarchar(max) NULL,
    [name] nvarchar(255) NULL,
    [user_ids] nvarchar(max) NULL,
    [start_time] datetime NULL,
    [start_datetime] datetime NULL,
    [submittal_id] uniqueidentifier NULL,
    [task_id] uniqueidentifier NULL,
    [modify_date] datetime NULL,
    [project_id] uniqueidentifier NULL,
    [event_type_id] uniqueidentifier NULL,
    [end_datetime] datetime NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [rfi_id] uniqueidentifier NULL,
    [clc_duration] float NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [clc_user] nvarchar(255) NULL,
    [clc_project_name] nvarchar(255) NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_assigned_user] nvarchar(255) NULL,
    [clc_assigned_contact] nvarchar(255) NULL,
    [flag_repeating_event] int NULL,
    [flag_all_day_event] int NULL,
    [flag_progress_done] int NULL,
    [clc_flag_outlook] nvarchar(255) NULL,
    [clc_eventstatus] nvarchar(255) NULL,
    [event_type] nvarchar(255) NULL,
    [pref_milestone_id] uniqueidentifier NULL,
    [event_recurrence_id] uniqueidentifier NULL,
    [progress_done_date] datetime NULL,
    [clc_event_conflict] nvarchar(255) NULL,
    [csi_description] nvarchar(max) NULL,
    [sort_order] int NULL,
    [comments] nvarchar(max) NULL,
    [GUIDevent_id] uniqueidentifier NULL,
    CONSTRAINT [PK_event_temp] PRIMARY KEY ([event_id])
)
GO

CREATE TABLE [dbo].[event_type] (
    [event_type_id] uniqueidentifier NOT NULL,
    [name] nvarchar(255) NULL,
    [sort_order] int NULL,
    [color] nvarchar(255) NULL,
    CONSTRAINT [PK_event_type] PRIMARY KEY ([event_type_id])
)
GO

CREATE TABLE [dbo].[home] (
    [home_id] uniqueidentifier NOT NULL,
    [home_name] nvarchar(255) NULL,
    [home_desc] nvarchar(max) NULL,
    [ol_client_id] int NULL,
    [user_id] uniqueidentifier NULL,
    [flag_system] int NULL,
    [home_master_formname] nvarchar(255) NULL,
    [home_master_id] uniqueidentifier NULL,
    [home_divider_location] int NULL,
    CONSTRAINT [PK_home] PRIMARY KEY ([home_id])
)
GO

CREATE TABLE [dbo].[home_elements] (
    [home_element_id] uniqueidentifier NOT NULL,
    [element_name] nvarchar(255) NULL,
    [element_desc] nvarchar(max) NULL,
    [element_form_name] nvarchar(255) NULL,
    [element_type] nvarchar(255) NULL,
    [chart_id] uniqueidentifier NULL,
    [home_id] uniqueidentifier NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [element_form_id] nvarchar(255) NULL,
    [master_item_id] uniqueidentifier NULL,
    CONSTRAINT [PK_home_elements] PRIMARY KEY ([home_element_id])
)
GO

CREATE TABLE [dbo].[home_master] (
    [home_master_id] uniqueidentifier NOT NULL,
    [form_name] nvarchar(255) NULL,
    [description] nvarchar(max) NULL,
    CONSTRAINT [PK_home_master] PRIMARY KEY ([home_master_id])
)
GO

CREATE TABLE [dbo].[home_master_items] (
    [home_master_item_id] uniqueidentifier NOT NULL,
    [form_name] nvarchar(255) NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [item_type] nvarchar(255) NULL,
    [description] nvarchar(max) NULL,
    CONSTRAINT [PK_home_master_items] PRIMARY KEY ([home_master_item_id])
)
GO

CREATE TABLE [dbo].[home_master_tabs] (
    [home_master_tab_id] uniqueidentifier NOT NULL,
    [nr_windows] int NULL,
    [home_master_id] uniqueidentifier NULL,
    CONSTRAINT [PK_home_master_tabs] PRIMARY KEY ([home_master_tab_id])
)
GO

CREATE TABLE [dbo].[import_destination] (
    [import_destination_id] uniqueidentifier NOT NULL,
    [field_name] nvarchar(255) NULL,
    [field_type] nvarchar(255) NULL,
    [import_type_id] uniqueidentifier NULL,
    CONSTRAINT [PK_import_destination] PRIMARY KEY ([import_destination_id])
)
GO

CREATE TABLE [dbo].[import_source] (
    [import_source_id] uniqueidentifier NOT NULL,
    [field_name] nvarchar(255) NULL,
    [sort_order] int NULL,
    [ol_client_id] int NULL,
    [import_type_id] uniqueidentifier NULL,
    [import_template_id] uniqueidentifier NULL,
    [import_destination_id] uniqueidentifier NULL,
    [shuffle] int NULL,
    CONSTRAINT [PK_import_source] PRIMARY KEY ([import_source_id])
)
GO

CREATE TABLE [dbo].[import_template] (
    [import_template_id] uniqueidentifier NOT NULL,
    [description] nvarchar(max) NULL,
    [sort_order] int NULL,
    [ol_client_id] int NULL,
    [title] nvarchar(255) NULL,
    [import_type_id] uniqueidentifier NULL,
    CONSTRAINT [PK_import_template] PRIMARY KEY ([import_template_id])
)
GO

CREATE TABLE [dbo].[invoice] (
    [invoice_id] uniqueidentifier NOT NULL,
    [invoice_number] nvarchar(255) NULL,
    [flag_detaileddraft] int NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [flag_draft] int NULL,
    [retainer_payment_from] float NULL,
    [retainer_balance] float NULL,
    [account_balance] float NULL,
    [principle_id] uniqueidentifier NULL,
    [flag_finalized] int NULL,
    [contact_id] uniqueidentifier NULL,
    [invoice_amount] float NULL,
    [flag_fully_paid] int NULL,
    [invoice_paid] float NULL,
    [invoice_remaining] float NULL,
    [clc_outstanding] float NULL,
    [clc_balance_due] float NULL,
    [tax_amount1] float NULL,
    [tax_amount2] float NULL,
    [alt_invoice_number] nvarchar(255) NULL,
    [invoice_date] datetime NULL,
    [remit_date] datetime NULL,
    [retainer_payment_to] float NULL,
    [create_date] datetime NULL,
    [invoice_method] nvarchar(255) NULL,
    [cap_amount] float NULL,
    [no_cap_amount] float NULL,
    [expense_amount] float NULL,
    [expense_markup_amount] float NULL,
    [clc_total_adjustment] float NULL,
    [interest] float NULL,
    [clc_total_tax] float NULL,
    [flag_accounting_export] int NULL,
    [retainer_refund] float NULL,
    [invoice_system_message] nvarchar(max) NULL,
    [payment_terms] uniqueidentifier NULL,
    [flag_selected_invoice] int NULL,
    [clc_leader_name] nvarchar(255) NULL,
    [created_by_id] uniqueidentifier NULL,
    [modify_date] datetime NULL,
    [adjust_credit_payments] float NULL,
    [adjust_payments_received] float NULL,
    [adjust_refund_amount] float NULL,
    [adjust_total_charges] float NULL,
    [credit_payment] float NULL,
    [expense_tax_percent] float NULL,
    [invoice_filename] nvarchar(255) NULL,
    [payment_received] float NULL,
    [previous_balance] float NULL,
    [refund_amount] float NULL,
    [terms] nvarchar(255) NULL,
    [user_id] uniqueidentifier NULL,
    [adjust_previous_balance] float NULL,
    [project_number] nvarchar(255) NULL,
    [time_amount] float NULL,
    [service_tax_percent] float NULL,
    [modified_by_id] uniqueidentifier NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [clc_principle_name] nvarchar(255) NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_project_name] nvarchar(255) NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [cutoff_date] datetime NULL,
    [clc_last_invoice_date] datetime NULL,
    [clc_last_invoice_amount] float NULL,
    [clc_due_date] datetime NULL,
    [clc_days_past_due] int NULL,
    [clc_total_adjustments] float NULL,
    [qb_id] nvarchar(255) NULL,
    [billoptexpmarkuptype] float NULL,
    [billoptexpmarkupvalue] float NULL,
    [qblinkid] nvarchar(255) NULL,
    [invoice_title] nvarchar(255) NULL,
    [is_legacy_invoice] int NULL,
    CONSTRAINT [PK_invoice] PRIMARY KEY ([invoice_id])
)
GO

CREATE TABLE [dbo].[invoice_defaults] (
    [invoice_defaults_id] uniqueidentifier NOT NULL,
    [expense_markup] float NULL,
    [billing_eff_target_prcnt] float NULL,
    [ol_client_id] int NULL,
    [payment_terms_days] uniqueidentifier NULL,
    [slips_require_approval] int NULL,
    [timer_round_to_minutes] int NULL,
    [expense_markup_use_percent] int NULL,
    [start_of_week_day_number] int NULL,
    [flag_show_header_footer] int NULL,
    [invoice_balance_due] int NULL,
    [flag_inv_incmplt_slips_time] int NULL,
    [flag_inv_incmplt_slips_expense] int NULL,
    [interest_terms_days] int NULL,
    [invoice_report] uniqueidentifier NULL,
    [pref_invoice_output] int NULL,
    [invoice_number] nvarchar(255) NULL,
    [billing_period_timespan] nvarchar(255) NULL,
    [invoice_output_method] nvarchar(255) NULL,
    [invoices_path_pc] nvarchar(max) NULL,
    [invoices_path_mac] nvarchar(max) NULL,
    CONSTRAINT [PK_invoice_defaults] PRIMARY KEY ([invoice_defaults_id])
)
GO

CREATE TABLE [dbo].[invoice_lineitems] (
    [invoice_lineitem_id] uniqueidentifier NOT NULL,
    [flag_show_on_invoice] smallint NULL,
    [project_phase_id] uniqueidentifier NULL,
    [invoice_id] uniqueidentifier NULL,
    [clc_budget_fees_fixed] decimal(18,4) NULL,
    [invoice_bill_fees] decimal(18,4) NULL,
    [clc_invoiced_fees_remaining] decimal(18,4) NULL,
    [clc_invoiced_fees_fixed] decimal(18,4) NULL,
    [invoice_bill_percent] decimal(18,4) NULL,
    [clc_budget_percent] decimal(18,4) NULL,
    [clc_actual_percent] decimal(18,4) NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [amount] decimal(18,4) NULL,
    [clc_invoiced_percent] decimal(18,4) NULL,
    [node_expanded_for_billing] int NULL,
    [project_jobcode_id] uniqueidentifier NULL,
    [flag_cap] smallint NULL,
    [qblinkid] nvarchar(255) NULL,
    [modify_date] datetime NULL,
    CONSTRAINT [PK_invoice_lineitems] PRIMARY KEY ([invoice_lineitem_id])
)
GO

CREATE TABLE [dbo].[invoice_options] (
    [invoice_options_id] uniqueidentifier NOT NULL,
    [flag_show_retainer] smallint NULL,
    [invoice_id] uniqueidentifier NULL,
    [invoice_report] uniqueidentifier NULL,
    [project_id] uniqueidentifier NULL,
    [invoice_output] smallint NULL,
    [Flag_Show_Task] smallint NULL,
    [ol_client_id] int NULL,
    [charge_status] nvarchar(255) NULL,
    [flag_compound_interest] smallint NULL,
    [interest_rate] float NULL,
    [interest_terms] uniqueidentifier NULL,
    [last_invoice_amount] float NULL,
    [last_invoice_date] datetime NULL,
    [last_invoice_no] nvarchar(255) NULL,
    [payment_terms] uniqueidentifier NULL,
    [previous_balance] float NULL,
    [project_balance_adjustment] float NULL,
    [invoice_method] nvarchar(255) NULL,
    [flag_cap] smallint NULL,
    [hourly_cap_amount] float NULL,
    [adjustment_type] smallint NULL,
    [adjustment_by] smallint NULL,
    [adjustment_amount] float NULL,
    [adjustment_apply_to] smallint NULL,
    [adjustment_description] nvarchar(max) NULL,
    [expense_markup_by] smallint NULL,
    [expense_markup_amount] float NULL,
    [show_optional_report] smallint NULL,
    [flag_include_statement] smallint NULL,
    [invoice_message] nvarchar(max) NULL,
    [invoice_title] nvarchar(255) NULL,
    [flag_invoice_msg_top] smallint NULL,
    [tax_rate1] float NULL,
    [tax_rate2] float NULL,
    [unit_cost_size] float NULL,
    [unit_cost_rate] float NULL,
    [unit_cost_units] nvarchar(255) NULL,
    [tax_method] nvarchar(255) NULL,
    [tax_rate_time] float NULL,
    [tax_rate_exp] float NULL,
    [flag_invoice_time] smallint NULL,
    [flag_invoice_time_showrate] smallint NULL,
    [flag_invoice_exp] smallint NULL,
    [flag_invoice_time_showhrs] smallint NULL,
    [invoice_time_method] smallint NULL,
    [invoice_exp_method] smallint NULL,
    [invoice_summarize_by] smallint NULL,
    [flag_invoice_exp_qtyrate] smallint NULL,
    [flag_show_fee_calc] smallint NULL,
    [invoice_balance_due] smallint NULL,
    [dsedpe_rate] float NULL,
    [dsedpe_type] nvarchar(255) NULL,
    [poc_value] float NULL,
    [poc_percent] float NULL,
    [poc_fees_clc] float NULL,
    [date_range_from] datetime NULL,
    [date_range_to] datetime NULL,
    CONSTRAINT [PK_invoice_options] PRIMARY KEY ([invoice_options_id])
)
GO

CREATE TABLE [dbo].[Miscellaneous] (
    [VersionNum] nvarchar(50) NOT NULL,
    CONSTRAINT [PK_Miscellaneous] PRIMARY KEY ([VersionNum])
)
GO

CREATE TABLE [dbo].[note] (
    [note_id] uniqueidentifier NOT NULL,
    [created_by_id] uniqueidentifier NULL,
    [create_date] datetime NULL,
    [pref_note_type_id] uniqueidentifier NULL,
    [note_comment] nvarchar(max) NULL,
    [ol_client_id] smallint NULL,
    [modify_date] datetime NULL,
    [modified_by_id] uniqueidentifier NULL,
    [clc_project_name] nvarchar(255) NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_project_id] uniqueidentifier NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [clc_note_type] nvarchar(max) NULL,
    CONSTRAINT [PK_note] PRIMARY KEY ([note_id])
)
GO

CREATE TABLE [dbo].[note_contact] (
    [note_contact_id] uniqueidentifier NOT NULL,
    [note_id] uniqueidentifier NULL,
    [contact_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [clc_contact_fullname] nvarchar(255) NULL,
    CONSTRAINT [PK_note_contact] PRIMARY KEY ([note_contact_id])
)
GO

CREATE TABLE [dbo].[note_document] (
    [note_document_id] uniqueidentifier NOT NULL,
    [note_id] uniqueidentifier NULL,
    [document_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_note_document] PRIMARY KEY ([note_document_id])
)
GO

CREATE TABLE [dbo].[note_project] (
    [note_project_id] uniqueidentifier NOT NULL,
    [note_id] uniqueidentifier NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [note_id_old] nvarchar(max) NULL,
    CONSTRAINT [PK_note_project] PRIMARY KEY ([note_project_id])
)
GO

CREATE TABLE [dbo].[ol_client] (
    [id] uniqueidentifier NOT NULL,
    [phone] nvarchar(255) NULL,
    [state] nvarchar(255) NULL,
    [city] nvarchar(255) NULL,
    [company_name] nvarchar(255) NULL,
    [address1] nvarchar(255) NULL,
    [zip] nvarchar(255) NULL,
    [address2] nvarchar(255) NULL,
    [email] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    [fax] nvarchar(255) NULL,
    [url] nvarchar(255) NULL,
    [home_logo] image NULL,
    [country] nvarchar(255) NULL,
    [license_count] int NULL,
    [report_header] image NULL,
    [report_footer] image NULL,
    [invoice_header] image NULL,
    [invoice_footer] image NULL,
    [calcs_run_after_data_load] int NULL,
    [eff_control_hrs] int NULL,
    [eff_threshold] float NULL,
    [eff_emp_avg_last_wk] float NULL,
    [eff_emp_avg_last_yr] float NULL,
    [update_version_run] int NULL,
    [eo_version] int NULL,
    [vl_cache] nvarchar(max) NULL,
    [major_version] int NULL,
    [minor_version] int NULL,
    [backup_daily_hour] int NULL,
    [backup_flag_active] int NULL,
    [backup_hourly_end_hour] int NULL,
    [backup_hourly_frequency] int NULL,
    [backup_hourly_start_hour] int NULL,
    [backup_hourly_weekdays] nvarchar(255) NULL,
    [backup_path] nvarchar(max) NULL,
    [backup_server] nvarchar(255) NULL,
    [backup_type] int NULL,
    [flag_secure_login] int NULL,
    [productcode] nvarchar(255) NULL,
    [home_logo_Path] varchar(500) NULL,
    [report_header_Path] varchar(500) NULL,
    [report_footer_Path] varchar(500) NULL,
    [invoice_header_Path] varchar(500) NULL,
    [invoice_footer_Path] varchar(500) NULL,
    [license] nvarchar(255) NULL,
    CONSTRAINT [PK_ol_client] PRIMARY KEY ([id])
)
GO

CREATE TABLE [dbo].[pref_address_tab] (
    [pref_address_tab_id] uniqueidentifier NOT NULL,
    [description] nvarchar(max) NULL,
    CONSTRAINT [PK_pref_address_tab] PRIMARY KEY ([pref_address_tab_id])
)
GO

CREATE TABLE [dbo].[pref_bill_label] (
    [pref_bill_label_id] uniqueidentifier NOT NULL,
    [paramname] nvarchar(255) NULL,
    [paramvalue] nvarchar(max) NULL,
    [ol_client_id] int NULL,
    [description] nvarchar(max) NULL,
    [display_label] nvarchar(255) NULL,
    [rep_section] nvarchar(255) NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    CONSTRAINT [PK_pref_bill_label] PRIMARY KEY ([pref_bill_label_id])
)
GO

CREATE TABLE [dbo].[pref_communication_types] (
    [communication_type_id] uniqueidentifier NOT NULL,
    [addflag] int NULL,
    [description] nvarchar(max) NULL,
    [item_image] nvarchar(255) NULL,
    [system_type_id] int NULL,
    [sort_order] int NULL,
    [ol_client_ID] int NULL,
    [shuffle] int NULL,
    [is_system_type] int NULL,
    CONSTRAINT [PK_pref_communication_types] PRIMARY KEY ([communication_type_id])
)
GO

CREATE TABLE [dbo].[pref_document_template] (
    [pref_document_template_id] uniqueidentifier NOT NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [file_description] nvarchar(max) NULL,
    [file_name] nvarchar(255) NULL,
    [file_title] nvarchar(255) NULL,
    [pref_document_type_id] uniqueidentifier NULL,
    [parent_id] uniqueidentifier NULL,
    [folder_level] int NULL,
    [root_level_id] uniqueidentifier NULL,
    [is_top_level] int NULL,
    [is_quick_doc] int NULL,
    [restrict_users] int NULL,
    [unique_for_project] int NULL,
    [requires_contact_data] int NULL,
    [requires_project_data] int NULL,
    [macro_created_file] int NULL,
    [add_to_projects] int NULL,
    [is_envelope] int NULL,
    [is_label] int NULL,
    [is_invoice] int NULL,
    [is_project_data_report] int NULL,
    [is_project_summary_report] int NULL,
    [is_project_report] int NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [ol_client_id] int NULL,
    [is_system_folder] int NULL,
    [file_path_mac] nvarchar(max) NULL,
    [file_path_pc] nvarchar(max) NULL,
    [clc_file_type_id] uniqueidentifier NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [is_new_doc_folder] int NULL,
    [is_sequenced] int NULL,
    [sequence_number] int NULL,
    [temp_internal] int NULL,
    [create_file_type_id] uniqueidentifier NULL,
    [invoice_report_file_join_id] uniqueidentifier NULL,
    [is_system_file] int NULL,
    [file_unc_path] nvarchar(max) NULL,
    CONSTRAINT [PK_pref_document_template] PRIMARY KEY ([pref_document_template_id])
)
GO

CREATE TABLE [dbo].[pref_document_template_filter] (
    [pref_doc_template_filter_id] uniqueidentifier NOT NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [use_filter] int NULL,
    [name_starts_with] nvarchar(255) NULL,
    [name_contains] nvarchar(255) NULL,
    [name_filter_and_or] nvarchar(max) NULL,
    [is_quick_doc] int NULL,
    [pref_document_type_id] uniqueidentifier NULL,
    CONSTRAINT [PK_pref_document_template_filter] PRIMARY KEY ([pref_doc_template_filter_id])
)
GO

CREATE TABLE [dbo].[pref_document_type] (
    [pref_document_type_id] uniqueidentifier NOT NULL,
    [ext_type] nvarchar(255) NULL,
    [ext_pc] nvarchar(255) NULL,
    [ext_mac] nvarchar(255) NULL,
    [image] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    [clc_image_scaled] nvarchar(255) NULL,
    CONSTRAINT [PK_pref_document_type] PRIMARY KEY ([pref_document_type_id])
)
GO

CREATE TABLE [dbo].[pref_job_codes] (
    [pref_job_code_id] uniqueidentifier NOT NULL,
    [pref_project_types_id] uniqueidentifier NULL,
    [cap_flag] int NULL,
    [sort_order] int NULL,
    [bill_rate] float NULL,
    [shuffle] int NULL,
    [active_flag] int NULL,
    [ol_client_id] int NULL,
    [description] nvarchar(max) NULL,
    [parent_id] uniqueidentifier NULL,
    [tax_rate_percent] float NULL,
    [use_tax_rate_1] int NULL,
    [use_tax_rate_2] int NULL,
    [qblinkid] nvarchar(255) NULL,
    [modify_date] datetime NULL,
    [add_flag] int NULL,
    CONSTRAINT [PK_pref_job_codes] PRIMARY KEY ([pref_job_code_id])
)
GO

CREATE TABLE [dbo].[pref_milestones] (
    [pref_milestone_id] uniqueidentifier NOT NULL,
    [shuffle] int NULL,
    [description] nvarchar(max) NULL,
    [sort_order] int NULL,
    [ol_client_id] int NULL,
    [pref_project_types_id] uniqueidentifier NULL,
    [add_flag] int NULL,
    CONSTRAINT [PK_pref_milestones] PRIMARY KEY ([pref_milestone_id])
)
GO

CREATE TABLE [dbo].[pref_note_type] (
    [pref_note_type_id] uniqueidentifier NOT NULL,
    [description] nvarchar(max) NULL,
    [sort_order] int NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_pref_note_type] PRIMARY KEY ([pref_note_type_id])
)
GO

CREATE TABLE [dbo].[pref_phases] (
    [pref_phase_id] uniqueidentifier NOT NULL,
    [hourly_flag] int NULL,
    [active_flag] int NULL,
    [description] nvarchar(max) NULL,
    [pref_project_types_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [shuffle] int NULL,
    [sort_order] int NULL,
    [allocated] int NULL,
    [parent_id] uniqueidentifier NULL,
    [add_flag] int NULL,
    CONSTRAINT [PK_pref_phases] PRIMARY KEY ([pref_phase_id])
)
GO

CREATE TABLE [dbo].[pref_phases_job_codes] (
    [pref_phase_job_code_id] uniqueidentifier NOT NULL,
    [pref_phase_id] uniqueidentifier NULL,
    [pref_job_code_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_pref_phases_job_codes] PRIMARY KEY ([pref_phase_job_code_id])
)
GO

CREATE TABLE [dbo].[pref_project_custom_field] (
    [pref_project_custom_field_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [field_name] nvarchar(255) NULL,
    [flag_use] int NULL,
    CONSTRAINT [PK_pref_project_custom_field] PRIMARY KEY ([pref_project_custom_field_id])
)
GO

CREATE TABLE [dbo].[pref_project_team] (
    [pref_project_team_id] uniqueidentifier NOT NULL,
    [description] nvarchar(max) NULL,
    [ol_client_id] int NULL,
    [shuffle] int NULL,
    [sort_order] int NULL,
    [is_active] int NULL,
    [add_to_project] int NULL,
    CONSTRAINT [PK_pref_project_team] PRIMARY KEY ([pref_project_team_id])
)
GO

CREATE TABLE [dbo].[pref_project_team_member] (
    [pref_project_team_member_id] uniqueidentifier NOT NULL,
    [pref_project_team_id] uniqueidentifier NULL,
    [user_id] uniqueidentifier NULL,
    [role_id] uniqueidentifier NULL,
    [billing_rate] float NULL,
    [flag_active] int NULL,
    [flag_approve_slips] int NULL,
    [ol_client_id] int NULL,
    [shuffle] int NULL,
    [sort_order] int NULL,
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
    [description] nvarchar(max) NULL,
    [ol_client_id] int NULL,
    [pref_task_type_id] uniqueidentifier NULL,
    [parent_id] uniqueidentifier NULL,
    [sort_order] int NULL,
    [pref_project_type_id] uniqueidentifier NULL,
    [task_comment] nvarchar(max) NULL,
    [budget_hours] float NULL,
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
    [pref_task_id] uniqueidentifier NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_pref_task_user] PRIMARY KEY ([pref_task_user_id])
)
GO

CREATE TABLE [dbo].[preferences] (
    [pref_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [doc_storage_path_win] nvarchar(max) NULL,
    [doc_storage_path_mac] nvarchar(max) NULL,
    [doc_link_path_win] nvarchar(max) NULL,
    [doc_link_path_mac] nvarchar(max) NULL,
    [preferences_locale_id] uniqueidentifier NULL,
    [preferences_printer_id] int NULL,
    [project_folder_prefix] nvarchar(255) NULL,
    [project_document_prefix] nvarchar(255) NULL,
    [project_number] nvarchar(255) NULL,
    [default_area_unit_of_measure] nvarchar(255) NULL,
    [data_template] nvarchar(255) NULL,
    [summary_template] nvarchar(255) NULL,
    [use_contact_address] int NULL,
    [rfp_number] nvarchar(255) NULL,
    [use_contact_address_rfp] int NULL,
    [doc_filename_sequence_number] int NULL,
    [department] nvarchar(255) NULL,
    [contact_document_prefix] nvarchar(255) NULL,
    [flag_use_tasks_for_time] int NULL,
    [flag_csi_format] int NULL,
    CONSTRAINT [PK_preferences] PRIMARY KEY ([pref_id])
)
GO

CREATE TABLE [dbo].[preferences_locale] (
    [preferences_locale_id] uniqueidentifier NOT NULL,
    [phone_number_format] nvarchar(255) NULL,
    [phone_number_split_extension] int NULL,
    [currency_format] nvarchar(255) NULL,
    [date_format] nvarchar(255) NULL,
    [time_format] nvarchar(255) NULL,
    [test_phone_format] nvarchar(255) NULL,
    [test_currency_format] float NULL,
    [test_date_format] datetime NULL,
    [test_time_format_hours] int NULL,
    [test_time_format_minutes] int NULL,
    [ol_client_id] int NULL,
    [contact_name_display_format] nvarchar(255) NULL,
    [test_first_name] nvarchar(255) NULL,
    [test_middle_initial] nvarchar(255) NULL,
    [test_last_name] nvarchar(255) NULL,
    [test_login_name] nvarchar(255) NULL,
    [currency_locale] nvarchar(255) NULL,
    [user_name_display_format] nvarchar(255) NULL,
    [flag_use_no_phone_format] int NULL,
    CONSTRAINT [PK_preferences_locale] PRIMARY KEY ([preferences_locale_id])
)
GO

CREATE TABLE [dbo].[preferences_printer] (
    [preferences_printer_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [standard_label] nvarchar(255) NULL,
    [standard_paper] nvarchar(255) NULL,
    [standard_envelope] nvarchar(255) NULL,
    CONSTRAINT [PK_preferences_printer] PRIMARY KEY ([preferences_printer_id])
)
GO

CREATE TABLE [dbo].[preferences_user] (
    [preferences_user_id] uniqueidentifier NOT NULL,
    [user_id] uniqueidentifier NULL,
    CONSTRAINT [PK_preferences_user] PRIMARY KEY ([preferences_user_id])
)
GO

CREATE TABLE [dbo].[preferences_user_defaults] (
    [preferences_user_default_id] uniqueidentifier NOT NULL,
    [auto_assign_workgroup] int NULL,
    [use_skype] int NULL,
    [ol_client_id] int NULL,
    [dse_salary] float NULL,
    [dpe_salary] float NULL,
    [cost_rate] float NULL,
    [charge_rate] float NULL,
    CONSTRAINT [PK_preferences_user_defaults] PRIMARY KEY ([preferences_user_default_id])
)
GO

CREATE TABLE [dbo].[preferences_web] (
    [preferences_web_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [extranet_username] nvarchar(255) NULL,
    [extranet_password] nvarchar(255) NULL,
    [flash_help_url] nvarchar(255) NULL,
    [pdf_help_url] nvarchar(255) NULL,
    [default_preferences_web_map_id] uniqueidentifier NULL,
    CONSTRAINT [PK_preferences_web] PRIMARY KEY ([preferences_web_id])
)
GO

CREATE TABLE [dbo].[project] (
    [project_id] uniqueidentifier NOT NULL,
    [project_name] nvarchar(255) NULL,
    [project_leader_id] uniqueidentifier NULL,
    [contact_id] uniqueidentifier NULL,
    [status] nvarchar(255) NULL,
    [project_number] nvarchar(255) NULL,
    [ol_client_id] smallint NULL,
    [color] nvarchar(255) NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [flag_internal] smallint NULL,
    [originator_id] uniqueidentifier NULL,
    [principle_id] uniqueidentifier NULL,
    [flag_published] smallint NULL,
    [flag_rfp] smallint NULL,
    [flag_selected_project] smallint NULL,
    [flag_slip_approval] smallint NULL,
    [sequence_nr] smallint NULL,
    [clc_category] nvarchar(255) NULL,
    [flag_billable] smallint NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [project_type_id] uniqueidentifier NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [clc_project_leader_name] nvarchar(255) NULL,
    [clc_project_type_name] nvarchar(255) NULL,
    [clc_project_principle_name] nvarchar(255) NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [flag_use_tasks_for_time] smallint NULL,
    [flag_inherit_job_code_phases] smallint NULL,
    [flag_set_budget_by_percent] nvarchar(255) NULL,
    [user_total_budget_fees] float NULL,
    [flag_set_rate] smallint NULL,
    [folder] nvarchar(max) NULL,
    [clc_slip_status_icon] nvarchar(255) NULL,
    [flag_slips_unbilled] smallint NULL,
    [flag_slips_unapproved] smallint NULL,
    [flag_slips_onhold] smallint NULL,
    [clc_inv_mthd] nvarchar(255) NULL,
    [flag_slips_incomplete] smallint NULL,
    [quickview_type] nvarchar(255) NULL,
    [quickview_services] nvarchar(255) NULL,
    [department] nvarchar(255) NULL,
    [project_type_display] nvarchar(255) NULL,
    [clc_code_t_act_fees] float NULL,
    [clc_code_t_act_hrs] float NULL,
    [clc_code_t_act_fees_add] float NULL,
    [clc_code_t_act_hrs_add] float NULL,
    [clc_code_t_act_prcntg] float NULL,
    [clc_code_t_act_prcntg_add] float NULL,
    [clc_code_t_act_rate] float NULL,
    [clc_code_tot_act_rate_add] float NULL,
    [clc_code_t_bgt_fees_fix] float NULL,
    [clc_code_t_bdgt_hrs] float NULL,
    [clc_code_t_bdgt_fees_fix_add] float NULL,
    [clc_code_t_bdgt_hrs_add] float NULL,
    [clc_code_t_bgt_rate] float NULL,
    [clc_code_t_bdgt_rate_add] float NULL,
    [clc_code_t_inv_fees] float NULL,
    [clc_code_t_inv_hrs] float NULL,
    [clc_code_t_inv_fees_add] float NULL,
    [clc_code_t_inv_hrs_add] float NULL,
    [clc_code_t_inv_prcnt] float NULL,
    [clc_code_t_inv_prcnt_add] float NULL,
    [clc_code_t_inv_remng] float NULL,
    [clc_code_t_inv_remng_add] float NULL,
    [clc_flag_draft_invoice_exists] smallint NULL,
    [clc_inv_t_bill_fees] float NULL,
    [clc_inv_t_bill_prcnt] float NULL,
    [clc_phase_t_act_fees] float NULL,
    [clc_phase_t_act_hrs] float NULL,
    [clc_phase_t_act_prcnt] float NULL,
    [clc_phase_t_act_rate] float NULL,
    [clc_t_prcnt_phase_compl] float NULL,
    [clc_phase_t_bgt_fees_fix] float NULL,
    [clc_phase_t_bgt_fees_hrly] float NULL,
    [clc_phase_t_bgt_fees_t] float NULL,
    [clc_phase_t_bgt_hrs] float NULL,
    [clc_phase_t_bgt_prcnt] float NULL,
    [clc_phase_t_bdgt_rate] float NULL,
    [clc_phase_t_inv_fees_fix] float NULL,
    [clc_phase_t_inv_fees_hrly] float NULL,
    [clc_phase_t_inv_fees_remng] float NULL,
    [clc_phase_t_inv_fees_remng_fix] float NULL,
    [clc_phase_t_inv_fees_t] float NULL,
    [clc_phase_t_inv_prcnt] float NULL,
    [clc_project_retainer_balance] float NULL,
    [clc_t_cost] float NULL,
    [clc_t_invoiced] float NULL,
    [clc_t_net] float NULL,
    [clc_t_profit_accrued] float NULL,
    [clc_t_profit_cash] float NULL,
    [clc_t_profitability] float NULL,
    [clc_last_inv_amnt] float NULL,
    [clc_last_inv_date] datetime NULL,
    [clc_t_paid] float NULL,
    [clc_t_project_balance] float NULL,
    [clc_phase_t_act_fees_cap] float NULL,
    [clc_phase_t_act_hrs_cap] float NULL,
    [clc_phase_t_act_prcnt_cap] float NULL,
    [clc_phase_t_act_rate_cap] float NULL,
    [qb_job_name] nvarchar(255) NULL,
    [project_folder_path] nvarchar(max) NULL,
    [clc_phase_t_bdgt_prcnt_fix] float NULL,
    [clc_t_credit] float NULL,
    [clc_phase_t_act_prcnt_t] float NULL,
    [clc_phase_t_act_hrs_t] float NULL,
    [clc_phase_t_act_rate_t] float NULL,
    [clc_phase_t_act_fees_t] float NULL,
    [clc_phase_t_exps] float NULL,
    [qblinkid] nvarchar(255) NULL,
    [clc_phase_t_inv_prcnt_fix] float NULL,
    [invoice_output] smallint NULL,
    [flag_use_estimated_progress] smallint NULL,
    CONSTRAINT [PK_project] PRIMARY KEY ([project_id])
)
GO

CREATE TABLE [dbo].[project_address] (
    [project_address_id] uniqueidentifier NOT NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [project_address1] nvarchar(255) NULL,
    [project_address2] nvarchar(255) NULL,
    [project_city] nvarchar(255) NULL,
    [project_status] nvarchar(255) NULL,
    [project_zip] nvarchar(255) NULL,
    [project_state] nvarchar(255) NULL,
    [project_country] nvarchar(255) NULL,
    CONSTRAINT [PK_project_address] PRIMARY KEY ([project_address_id])
)
GO

CREATE TABLE [dbo].[project_award] (
    [project_award_id] uniqueidentifier NOT NULL,
    [project_id] uniqueidentifier NULL,
    [description] nvarchar(max) NULL,
    [name] nvarchar(255) NULL,
    [award_year] smallint NULL,
    [sort_order] smallint NULL,
    [shuffle] smallint NULL,
    [ol_client_id] smallint NULL,
    [flag_use] smallint NULL,
    [award_image] nvarchar(255) NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [create_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    CONSTRAINT [PK_project_award] PRIMARY KEY ([project_award_id])
)
GO

CREATE TABLE [dbo].[project_bill] (
    [project_bill_id] uniqueidentifier NOT NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [charge_status] nvarchar(255) NULL,
    [flag_compound_interest] smallint NULL,
    [interest_rate] float NULL,
    [interest_terms] uniqueidentifier NULL,
    [last_invoice_amount] float NULL,
    [last_invoice_date] datetime NULL,
    [last_invoice_no] nvarchar(255) NULL,
    [payment_terms] uniqueidentifier NULL,
    [previous_balance] float NULL,
    [project_balance_adjustment] float NULL,
    [invoice_method] nvarchar(255) NULL,
    [flag_cap] smallint NULL,
    [hourly_cap_amount] float NULL,
    [adjustment_type] smallint NULL,
    [adjustment_by] smallint NULL,
    [adjustment_amount] float NULL,
    [adjustment_apply_to] smallint NULL,
    [adjustment_description] nvarchar(max) NULL,
    [expense_markup_by] smallint NULL,
    [expense_markup_amount] float NULL,
    [show_optional_report] smallint NULL,
    [flag_include_statement] smallint NULL,
    [flag_show_retainer] smallint NULL,
    [invoice_report] uniqueidentifier NULL,
    [invoice_message] nvarchar(max) NULL,
    [invoice_title] nvarchar(255) NULL,
    [flag_invoice_msg_top] smallint NULL,
    [tax_rate1] float NULL,
    [tax_rate2] float NULL,
    [unit_cost_size] float NULL,
    [unit_cost_rate] float NULL,
    [unit_cost_units] nvarchar(255) NULL,
    [tax_method] nvarchar(255) NULL,
    [tax_rate_time] float NULL,
    [tax_rate_exp] float NULL,
    [flag_invoice_time] smallint NULL,
    [flag_invoice_time_showrate] smallint NULL,
    [flag_invoice_exp] smallint NULL,
    [flag_invoice_time_showhrs] smallint NULL,
    [invoice_time_method] smallint NULL,
    [invoice_exp_method] smallint NULL,
    [invoice_summarize_by] smallint NULL,
    [flag_invoice_exp_qtyrate] smallint NULL,
    [flag_show_fee_calc] smallint NULL,
    [invoice_balance_due] smallint NULL,
    [dsedpe_rate] float NULL,
    [dsedpe_type] nvarchar(255) NULL,
    [poc_value] float NULL,
    [poc_percent] float NULL,
    [poc_fees_clc] float NULL,
    [invoice_output] smallint NULL,
    [Flag_Show_Task] smallint NULL,
    [Flag_Show_Detailed_Draft] int NULL,
    CONSTRAINT [PK_project_bill] PRIMARY KEY ([project_bill_id])
)
GO

CREATE TABLE [dbo].[project_contact] (
    [project_contact_id] uniqueidentifier NOT NULL,
    [is_active] smallint NULL,
    [contact_id] uniqueidentifier NULL,
    [is_default] smallint NULL,
    [project_number] nvarchar(255) NULL,
    [project_id] uniqueidentifier NULL,
    [contact_role] nvarchar(255) NULL,
    [sort_order] smallint NULL,
    [shuffle] smallint NULL,
    [ol_client_id] smallint NULL,
    [role_id] uniqueidentifier NULL,
    [qblinkid] nvarchar(255) NULL,
    CONSTRAINT [PK_project_contact] PRIMARY KEY ([project_contact_id])
)
GO

CREATE TABLE [dbo].[project_custom_field] (
    [project_id] uniqueidentifier NOT NULL,
    [pref_project_custom_field_id] uniqueidentifier NOT NULL,
    [ol_client_id] smallint NULL,
    [field_value] nvarchar(max) NULL,
    [sort_order] smallint NULL,
    CONSTRAINT [PK_project_custom_field] PRIMARY KEY ([project_id], [pref_project_custom_field_id])
)
GO

CREATE TABLE [dbo].[project_function_codes] (
    [project_function_code_id] uniqueidentifier NOT NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [function_code_id] uniqueidentifier NULL,
    CONSTRAINT [PK_project_function_codes] PRIMARY KEY ([project_function_code_id])
)
GO

CREATE TABLE [dbo].[project_job_code] (
    [project_job_code_id] uniqueidentifier NOT NULL,
    [flag_active] smallint NULL,
    [bill_rate] float NULL,
    [budget_fees] float NULL,
    [budget_hours] float NULL,
    [flag_cap] smallint NULL,
    [project_id] uniqueidentifier NULL,
    [sort_order] smallint NULL,
    [shuffle] smallint NULL,
    [ol_client_id] smallint NULL,
    [job_code_name] nvarchar(255) NULL,
    [parent_id] uniqueidentifier NULL,
    [pref_job_code_id] uniqueidentifier NULL,
    [node_expanded] smallint NULL,
    [node_has_children] smallint NULL,
    [node_last_child] smallint NULL,
    [node_is_parent] smallint NULL,
    [clc_actual_fees] float NULL,
    [clc_actual_hours] float NULL,
    [clc_actual_percent] float NULL,
    [clc_actual_rate] float NULL,
    [clc_budget_rate] float NULL,
    [clc_invoiced_fees] float NULL,
    [clc_invoiced_percent] float NULL,
    [clc_invoiced_remaining] float NULL,
    [budget_rate] float NULL,
    [tax_slipspecific_rate] float NULL,
    [tax_tworates_userate1] smallint NULL,
    [tax_tworates_userate2] smallint NULL,
    [clc_qv_cost] float NULL,
    [clc_qv_billed] float NULL,
    [clc_qv_remaining] float NULL,
    [clc_budget_hours] float NULL,
    [clc_budget_fees] float NULL,
    [clc_quickview_bars] nvarchar(255) NULL,
    [qblinkid] nvarchar(255) NULL,
    [clc_display_jobcodename] nvarchar(255) NULL,
    [parent_id_copy] smallint NULL,
    [modify_date] datetime NULL,
    [QBAccountId1] int NULL,
    [QBAccountId2] int NULL,
    CONSTRAINT [PK_project_job_code] PRIMARY KEY ([project_job_code_id])
)
GO

CREATE TABLE [dbo].[project_member] (
    [project_member_id] uniqueidentifier NOT NULL,
    [project_team_id] uniqueidentifier NULL,
    [role_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [shuffle] int NULL,
    [sort_order] int NULL,
    [bill_rate] float NULL,
    [flag_active] int NULL,
    [flag_approve_slips] int NULL,
    [flag_use_for_proposal] int NULL,
    [user_bio] nvarchar(max) NULL,
    [user_id] uniqueidentifier NULL,
    [project_id] uniqueidentifier NULL,
    [user_photo] nvarchar(255) NULL,
    [clc_total_amount_time] float NULL,
    [clc_total_hours_time] float NULL,
    [clc_total_amount_expense] float NULL,
    [clc_total_hours_expense] float NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [member_role] nvarchar(255) NULL,
    [qblinkid] nvarchar(255) NULL,
    CONSTRAINT [PK_project_member] PRIMARY KEY ([project_member_id])
)
GO

CREATE TABLE [dbo].[project_misc] (
    [project_misc_id] uniqueidentifier NOT NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [completed_year] int NULL,
    [completion_date] datetime NULL,
    [construction_cost] float NULL,
    [construction_measure] float NULL,
    [description_long] nvarchar(max) NULL,
    [description_short] nvarchar(max) NULL,
    [sitework_measurement] float NULL,
    [start_date] datetime NULL,
    [misc] nvarchar(255) NULL,
    [sitework_unit] nvarchar(255) NULL,
    [construction_unit] nvarchar(255) NULL,
    [photo_folder_id] uniqueidentifier NULL,
    [notes_secure] nvarchar(max) NULL,
    CONSTRAINT [PK_project_misc] PRIMARY KEY ([project_misc_id])
)
GO

CREATE TABLE [dbo].[project_phase] (
    [project_phase_id] uniqueidentifier NOT NULL,
    [flag_active] smallint NULL,
    [hourly_fee] float NULL,
    [flag_hourly_cap] smallint NULL,
    [flag_hourly_fee] smallint NULL,
    [phase_name] nvarchar(255) NULL,
    [project_id] uniqueidentifier NULL,
    [flag_show_on_invoice] int NULL,
    [sort_order] smallint NULL,
    [shuffle] smallint NULL,
    [phase_type] nvarchar(255) NULL,
    [ol_client_id] smallint NULL,
    [parent_id] uniqueidentifier NULL,
    [pref_phase_id] uniqueidentifier NULL,
    [flag_tasks_loaded] smallint NULL,
    [budget_fees_hourly] float NULL,
    [budget_fees_fixed] float NULL,
    [budget_hours] float NULL,
    [clc_actual_fees_total] float NULL,
    [clc_actual_hours] float NULL,
    [clc_budget_hours] float NULL,
    [clc_variance_hours] float NULL,
    [clc_variance_fees_total] float NULL,
    [clc_budget_fees_fixed] float NULL,
    [node_expanded] smallint NULL,
    [node_last_child] smallint NULL,
    [node_has_children] smallint NULL,
    [node_is_parent] smallint NULL,
    [clc_actual_percent] float NULL,
    [clc_actual_rate] float NULL,
    [clc_budget_fees_hourly] float NULL,
    [clc_budget_percent] float NULL,
    [clc_invoiced_fees_fixed] float NULL,
    [clc_invoiced_fees_hourly] float NULL,
    [clc_invoiced_fees_remaining] float NULL,
    [clc_invoiced_percent] float NULL,
    [clc_budget_rate] float NULL,
    [clc_node_symbol] nvarchar(255) NULL,
    [clc_node_type] smallint NULL,
    [clc_budget_fees_total] float NULL,
    [budget_percent] float NULL,
    [budget_rate] float NULL,
    [invoice_bill_percent] float NULL,
    [invoice_bill_fees] float NULL,
    [clc_invoiced_fees_remaining_t] float NULL,
    [clc_invoice_bill_fees] float NULL,
    [clc_invoice_bill_percent] float NULL,
    [node_expanded_for_billing] smallint NULL,
    [clc_qv_cost] float NULL,
    [clc_qv_remaining] float NULL,
    [clc_qv_billed] float NULL,
    [clc_actual_hours_cap] float NULL,
    [clc_tasks_actual_hours] float NULL,
    [clc_tasks_budget_hours] float NULL,
    [clc_tasks_percent] float NULL,
    [clc_actual_fees_total_cap] float NULL,
    [clc_budget_percent_fixed] float NULL,
    [clc_quickview_bars] nvarchar(255) NULL,
    [clc_expenses] float NULL,
    [clc_t_bdgt_hrs_compl_tsks] float NULL,
    [invoiced_amount_matrix] float NULL,
    [invoiced_amount_time] float NULL,
    [clc_actual_percent_cap] float NULL,
    [qblinkid] nvarchar(255) NULL,
    [clc_display_phasename] nvarchar(255) NULL,
    [clc_actual_fees_cap_hrly] float NULL,
    [clc_actual_hours_cap_hrly] float NULL,
    [clc_actual_percent_cap_hrly] float NULL,
    [parent_id_copy] smallint NULL,
    [clc_expenses_reimb] float NULL,
    [clc_invoiced_fees_add] float NULL,
    [modify_date] datetime NULL,
    [invoice_sort_order] smallint NULL,
    [node_level] smallint NULL,
    [start_date] datetime NULL,
    [end_date] datetime NULL,
    [clc_tasks_percent_estimated] float NULL,
    CONSTRAINT [PK_project_phase] PRIMARY KEY ([project_phase_id])
)
GO

CREATE TABLE [dbo].[project_phase_job_code] (
    [project_phase_job_code_id] uniqueidentifier NOT NULL,
    [project_phase_id] uniqueidentifier NULL,
    [project_job_code_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_project_phase_job_code] PRIMARY KEY ([project_phase_job_code_id])
)
GO

CREATE TABLE [dbo].[project_profile_code] (
    [project_profile_code_id] uniqueidentifier NOT NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [profile_code_id] uniqueidentifier NULL,
    CONSTRAINT [PK_project_profile_code] PRIMARY KEY ([project_profile_code_id])
)
GO

CREATE TABLE [dbo].[project_publication] (
    [project_publication_id] uniqueidentifier NOT NULL,
    [title] nvarchar(255) NULL,
    [author] nvarchar(255) NULL,
    [page_number] nvarchar(255) NULL,
    [project_id] uniqueidentifier NULL,
    [url] nvarchar(255) NULL,
    [publication_year] smallint NULL,
    [sort_order] smallint NULL,
    [shuffle] smallint NULL,
    [ol_client_id] smallint NULL,
    [flag_use] smallint NULL,
    [publication_name] nvarchar(255) NULL,
    [description] nvarchar(max) NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    CONSTRAINT [PK_project_publication] PRIMARY KEY ([project_publication_id])
)
GO

CREATE TABLE [dbo].[project_task] (
    [project_task_id] uniqueidentifier NOT NULL,
    [project_task_type_id] uniqueidentifier NULL,
    [parent_id] uniqueidentifier NULL,
    [pref_task_id] uniqueidentifier NULL,
    [node_has_children] smallint NULL,
    [status] nvarchar(255) NULL,
    [phase_id] uniqueidentifier NULL,
    [sort_order] int NULL,
    [modify_date] datetime NULL,
    [project_id] uniqueidentifier NULL,
    [task] nvarchar(255) NULL,
    [budget_start_date] datetime NULL,
    [budget_complete_date] datetime NULL,
    [budget_amount] float NULL,
    [budget_hours] float NULL,
    [clc_variance_hours] float NULL,
    [clc_variance_amount] float NULL,
    [clc_percent_complete_actual] float NULL,
    [percent_complete_estimated] float NULL,
    [task_comment] nvarchar(max) NULL,
    [ol_client_id] int NULL,
    [completed_by_id] uniqueidentifier NULL,
    [shuffle] int NULL,
    [clc_actual_amount] float NULL,
    [clc_actual_hours] float NULL,
    [clc_actual_start_date] datetime NULL,
    [clc_actual_complete_date] datetime NULL,
    [dependency_task_id] uniqueidentifier NULL,
    [dependency_type_id] uniqueidentifier NULL,
    [dependency_offset_hrs] float NULL,
    [clc_variance_start_date] datetime NULL,
    [clc_variance_complete_date] datetime NULL,
    [create_date] datetime NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [node_expanded] smallint NULL,
    [node_is_parent] smallint NULL,
    [node_last_child] smallint NULL,
    [clc_node_symbol] nvarchar(255) NULL,
    [clc_node_type] smallint NULL,
    CONSTRAINT [PK_project_task] PRIMARY KEY ([project_task_id])
)
GO

CREATE TABLE [dbo].[project_task_contact] (
    [project_task_contact_id] uniqueidentifier NOT NULL,
    [task_id] uniqueidentifier NULL,
    [contact_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_project_task_contact] PRIMARY KEY ([project_task_contact_id])
)
GO

CREATE TABLE [dbo].[project_task_type] (
    [project_task_type_id] uniqueidentifier NOT NULL,
    [description] nvarchar(max) NULL,
    [project_phase_id] uniqueidentifier NULL,
    [pref_task_type_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_project_task_type] PRIMARY KEY ([project_task_type_id])
)
GO

CREATE TABLE [dbo].[project_task_user] (
    [project_task_user_id] uniqueidentifier NOT NULL,
    [task_id] uniqueidentifier NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [sort_order] int NULL,
    [modify_date] datetime NULL,
    CONSTRAINT [PK_project_task_user] PRIMARY KEY ([project_task_user_id])
)
GO

CREATE TABLE [dbo].[report] (
    [report_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [name] nvarchar(255) NULL,
    [description] nvarchar(max) NULL,
    [sort_order] int NULL,
    [code] nvarchar(255) NULL,
    [user_id] uniqueidentifier NULL,
    [report_type] nvarchar(255) NULL,
    [flag_default] int NULL,
    [query_select] nvarchar(max) NULL,
    [query_from] nvarchar(max) NULL,
    [query_where] nvarchar(max) NULL,
    [query_order] nvarchar(max) NULL,
    [parent_id] uniqueidentifier NULL,
    [query_order_display] nvarchar(max) NULL,
    [base_table_name] nvarchar(255) NULL,
    [flag_system] int NULL,
    [output_format] nvarchar(255) NULL,
    [preview_image] nvarchar(255) NULL,
    [report_category_id] nvarchar(255) NULL,
    [header_path] nvarchar(max) NULL,
    [footer_path] nvarchar(max) NULL,
    [title] nvarchar(255) NULL,
    [sql_query] nvarchar(max) NULL,
    [tab_id] uniqueidentifier NULL,
    [tab_msg] nvarchar(max) NULL,
    [mreports_param01] nvarchar(max) NULL,
    [mreports_param02] nvarchar(max) NULL,
    [mreports_param03] nvarchar(max) NULL,
    [mreports_param04] nvarchar(max) NULL,
    [mreports_param05] nvarchar(max) NULL,
    [mreports_param06] nvarchar(max) NULL,
    [mreports_param07] nvarchar(max) NULL,
    [mreports_param08] nvarchar(max) NULL,
    [mreports_param09] nvarchar(max) NULL,
    [embedded_eval] nvarchar(max) NULL,
    [find_array_nrelements] int NULL,
    [find_array_nrrecords] int NULL,
    [foundset_size] int NULL,
    [foundset_pks] nvarchar(max) NULL,
    [foundset_use] int NULL,
    [report_file_join_id] uniqueidentifier NULL,
    [flag_public] int NULL,
    [find_array] nvarchar(max) NULL,
    [find_array_dataproviders] nvarchar(max) NULL,
    [shuffle] int NULL,
    [flag_active] int NULL,
    [IsCustom] int NULL,
    [mreports_param10] nvarchar(max) NULL,
    [mreports_param11] nvarchar(max) NULL,
    [mreports_param12] nvarchar(100) NULL,
    [SPExeCommand] text NULL,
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
    [report_id] uniqueidentifier NULL,
    [az] nvarchar(255) NULL,
    [name] nvarchar(255) NULL,
    [is_caller] int NULL,
    [report_file_join_id] uniqueidentifier NULL,
    [report_file] nvarchar(255) NULL,
    CONSTRAINT [PK_report_file] PRIMARY KEY ([report_file_id])
)
GO

CREATE TABLE [dbo].[report_file_join] (
    [report_file_join_id] uniqueidentifier NOT NULL,
    [description] nvarchar(max) NULL,
    CONSTRAINT [PK_report_file_join] PRIMARY KEY ([report_file_join_id])
)
GO

CREATE TABLE [dbo].[rfi] (
    [rfi_id] uniqueidentifier NOT NULL,
    [ol_client_id] smallint NULL,
    [user_id] uniqueidentifier NULL,
    [event_id] int NULL,
    [create_date] datetime NULL,
    [create_time] nvarchar(50) NULL,
    [created_by] uniqueidentifier NULL,
    [modify_date] datetime NULL,
    [modify_time] nvarchar(50) NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [date_returned] datetime NULL,
    [date_received] datetime NULL,
    [description] nvarchar(max) NULL,
    [modified_by] uniqueidentifier NULL,
    [clc_event_id_Selected] smallint NULL,
    [clc_due_date] datetime NULL,
    [clc_project_name] nvarchar(255) NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    CONSTRAINT [PK_rfi] PRIMARY KEY ([rfi_id])
)
GO

CREATE TABLE [dbo].[rfi_contact] (
    [rfi_contact_id] uniqueidentifier NOT NULL,
    [rfi_id] uniqueidentifier NULL,
    [contact_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_rfi_contact] PRIMARY KEY ([rfi_contact_id])
)
GO

CREATE TABLE [dbo].[rfi_project] (
    [rfi_project_id] uniqueidentifier NOT NULL,
    [rfi_id] uniqueidentifier NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_rfi_project] PRIMARY KEY ([rfi_project_id])
)
GO

CREATE TABLE [dbo].[security_group] (
    [security_group_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [name] nvarchar(255) NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [is_default] int NULL,
    [description] nvarchar(max) NULL,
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
    [report_id] uniqueidentifier NULL,
    [security_group_id] uniqueidentifier NULL,
    [is_allowed] int NULL,
    [ol_client_id] int NULL,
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

CREATE TABLE [dbo].[submittal] (
    [submittal_id] uniqueidentifier NOT NULL,
    [ol_client_id] smallint NULL,
    [event_id] int NULL,
    [create_date] datetime NULL,
    [csi_nr] nvarchar(255) NULL,
    [color_selected] nvarchar(255) NULL,
    [material_selected] nvarchar(255) NULL,
    [date_returned] datetime NULL,
    [date_referred] datetime NULL,
    [date_returned_to_gc] datetime NULL,
    [nr_copies_rcvd] smallint NULL,
    [nr_copies_returned] smallint NULL,
    [nr_copies_referred] smallint NULL,
    [nr_copies_returned_to_gc] smallint NULL,
    [planned_submittal_date] datetime NULL,
    [user_id] uniqueidentifier NULL,
    [referred_to] nvarchar(255) NULL,
    [comments] nvarchar(max) NULL,
    [submittal_nr] nvarchar(255) NULL,
    [modify_date] datetime NULL,
    [status_date] datetime NULL,
    [submittal_type_id] uniqueidentifier NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [clc_event_date] datetime NULL,
    [clc_project_name] nvarchar(255) NULL,
    [status_id] uniqueidentifier NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [clc_project_name_full] nvarchar(255) NULL,
    [clc_event_description] nvarchar(max) NULL,
    [responsible_user_id] uniqueidentifier NULL,
    [submitted_by] nvarchar(255) NULL,
    [received_date] datetime NULL,
    CONSTRAINT [PK_submittal] PRIMARY KEY ([submittal_id])
)
GO

CREATE TABLE [dbo].[submittal_contact] (
    [submittal_contact_id] uniqueidentifier NOT NULL,
    [submittal_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [contact_id] uniqueidentifier NULL,
    CONSTRAINT [PK_submittal_contact] PRIMARY KEY ([submittal_contact_id])
)
GO

CREATE TABLE [dbo].[submittal_project] (
    [submittal_project_id] uniqueidentifier NOT NULL,
    [submittal_id] uniqueidentifier NULL,
    [project_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    CONSTRAINT [PK_submittal_project] PRIMARY KEY ([submittal_project_id])
)
GO

CREATE TABLE [dbo].[submittal_status_history] (
    [submittal_status_history_id] uniqueidentifier NOT NULL,
    [submittal_id] uniqueidentifier NULL,
    [ol_client_id] smallint NULL,
    [status_date] datetime NULL,
    [user_id] uniqueidentifier NULL,
    [status_id] uniqueidentifier NULL,
    [is_system] smallint NULL,
    [temp_internal] smallint NULL,
    CONSTRAINT [PK_submittal_status_history] PRIMARY KEY ([submittal_status_history_id])
)
GO

CREATE TABLE [dbo].[sync_deleted_items] (
    [sync_deleted_item_id] uniqueidentifier NOT NULL,
    [sync_id_apple] nvarchar(255) NULL,
    [item_type] nvarchar(255) NULL,
    [delete_date] datetime NULL,
    [delete_time] nvarchar(50) NULL,
    [PATH] nvarchar(max) NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [sync_id_outlook] nvarchar(255) NULL,
    [sync_id_entourage] nvarchar(255) NULL,
    [contact_id] uniqueidentifier NULL,
    [event_id] int NULL,
    CONSTRAINT [PK_sync_deleted_items] PRIMARY KEY ([sync_deleted_item_id])
)
GO

CREATE TABLE [dbo].[tax] (
    [tax_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [federal_tax_id_number] nvarchar(255) NULL,
    [state_tax_id_number] nvarchar(255) NULL,
    [tax_method] nvarchar(255) NULL,
    [flat_rate_percent] float NULL,
    [rate1_percent] float NULL,
    [rate2_percent] float NULL,
    [time_slip_rate_percent] float NULL,
    [expense_slip_rate_percent] float NULL,
    [tax_label1] nvarchar(255) NULL,
    [tax_label2] nvarchar(255) NULL,
    [time_slip_rate_is_default] int NULL,
    [expense_slip_rate_is_default] int NULL,
    [qblinkid] nvarchar(255) NULL,
    [modify_date] datetime NULL,
    CONSTRAINT [PK_tax] PRIMARY KEY ([tax_id])
)
GO

CREATE TABLE [dbo].[time_expense] (
    [time_Expense_id] uniqueidentifier NOT NULL,
    [task_id] uniqueidentifier NULL,
    [phase_id] uniqueidentifier NULL,
    [cost_rate] float NULL,
    [hours] float NULL,
    [slip_type_id] int NULL,
    [job_code_id] uniqueidentifier NULL,
    [completion_image] nvarchar(255) NULL,
    [Project_ID] uniqueidentifier NULL,
    [flag_reimbursable] int NULL,
    [clc_completion_image] nvarchar(255) NULL,
    [user_id] uniqueidentifier NULL,
    [slip_date] datetime NULL,
    [bill_rate] float NULL,
    [account_code_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [flag_receipt] int NULL,
    [clc_display_receipt_attached] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    [charge_status_id] int NULL,
    [invoiced_amount] float NULL,
    [total] float NULL,
    [tax1] float NULL,
    [tax2] float NULL,
    [markup] float NULL,
    [flag_tax1] int NULL,
    [flag_tax2] int NULL,
    [clc_slip_code] nvarchar(255) NULL,
    [invoice_id] uniqueidentifier NULL,
    [clc_invoice_number] nvarchar(255) NULL,
    [clc_display_phasename] nvarchar(255) NULL,
    [description] nvarchar(max) NULL,
    [flag_employee_reimbursable] int NULL,
    [flag_employee_paid_out] int NULL,
    [flag_markup] int NULL,
    [rate_type_id] int NULL,
    [create_date] datetime NULL,
    [created_by_id] uniqueidentifier NULL,
    [modify_date] datetime NULL,
    [qblinkid] nvarchar(255) NULL,
    [notes] nvarchar(max) NULL,
    [total_with_tax] float NULL,
    [clc_project_name] nvarchar(255) NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_total] float NULL,
    [clc_time_hours] float NULL,
    [clc_time_total] float NULL,
    [clc_exp_total] float NULL,
    [clc_display_jobcodename] nvarchar(255) NULL,
    [clc_display_taskname] nvarchar(255) NULL,
    [role_id] uniqueidentifier NULL,
    [clc_project_requires_approval] int NULL,
    [tax_method] nvarchar(255) NULL,
    [clc_display_user_name] nvarchar(255) NULL,
    [document_id] uniqueidentifier NULL,
    [employee_role] nvarchar(255) NULL,
    [tax_type_id] int NULL,
    [start_time] datetime NULL,
    [end_time] datetime NULL,
    [task_percent_complete] float NULL,
    [flag_approved] int NULL,
    [approved_by_id] uniqueidentifier NULL,
    [approved_date] datetime NULL,
    [clc_project_principle] int NULL,
    [clc_project_status] nvarchar(255) NULL,
    [clc_project_type] int NULL,
    [clc_display_role_name] nvarchar(255) NULL,
    [clc_display_slip_value] nvarchar(255) NULL,
    [clc_exp_qty] float NULL,
    [end_time_entry] nvarchar(255) NULL,
    [start_time_entry] nvarchar(255) NULL,
    [start_datetime] datetime NULL,
    [end_datetime] datetime NULL,
    CONSTRAINT [PK_time_expense] PRIMARY KEY ([time_Expense_id])
)
GO

CREATE TABLE [dbo].[transaction_items] (
    [transaction_item_id] uniqueidentifier NOT NULL,
    [invoice_id] uniqueidentifier NULL,
    [invoice_id_on] uniqueidentifier NULL,
    [flag_retainer_payment_to] int NULL,
    [project_id] uniqueidentifier NULL,
    [amount] float NULL,
    [trans_id] uniqueidentifier NULL,
    [trans_type] nvarchar(255) NULL,
    [flag_retainer_refund] int NULL,
    [ol_client_id] int NULL,
    [amount_refund] float NULL,
    [amount_refund_retainer] float NULL,
    [flag_payment] int NULL,
    [flag_retainer] int NULL,
    [contact_id] uniqueidentifier NULL,
    [flag_refund] int NULL,
    [flag_credit] int NULL,
    [notes] nvarchar(max) NULL,
    [flag_exported_for_accounting] int NULL,
    [tran_item_date] datetime NULL,
    [create_date] datetime NULL,
    [account_code] nvarchar(255) NULL,
    [account_text] nvarchar(255) NULL,
    [invoice_id_last] uniqueidentifier NULL,
    [flag_export_overpaid] int NULL,
    [created_by_id] uniqueidentifier NULL,
    [modified_by_id] uniqueidentifier NULL,
    [modify_date] datetime NULL,
    [flag_adjustment] int NULL,
    [refund_id] uniqueidentifier NULL,
    [temp_project_number] nvarchar(255) NULL,
    [clc_credit] float NULL,
    [clc_payment] float NULL,
    [clc_retainer] float NULL,
    [clc_refund] float NULL,
    [clc_retainerrefund] float NULL,
    [qblinkid] nvarchar(255) NULL,
    CONSTRAINT [PK_transaction_items] PRIMARY KEY ([transaction_item_id])
)
GO

CREATE TABLE [dbo].[transaction_table] (
    [trans_id] uniqueidentifier NOT NULL,
    [contact_id] uniqueidentifier NULL,
    [flag_retainer] int NULL,
    [flag_payment_from_retainer] int NULL,
    [amount] float NULL,
    [clc_amount_remaining] float NULL,
    [clc_account_balance] float NULL,
    [clc_retainer_balance] float NULL,
    [reference_no] nvarchar(20) NULL,
    [ol_client_id] int NULL,
    [project_id] uniqueidentifier NULL,
    [flag_refund_retainer] int NULL,
    [flag_payment_to_retainer] int NULL,
    [clc_contact_name] nvarchar(255) NULL,
    [flag_credit] int NULL,
    [trans_no] int NULL,
    [transaction_date] datetime NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [account_code] nvarchar(255) NULL,
    [account_name] nvarchar(255) NULL,
    [flag_exported_to_accounting] int NULL,
    [project_number] nvarchar(255) NULL,
    [notes] nvarchar(max) NULL,
    [flag_payment] int NULL,
    [flag_refund] int NULL,
    [last_bill_id] uniqueidentifier NULL,
    [clc_refund] float NULL,
    [clc_retainer] float NULL,
    [clc_payment] float NULL,
    [clc_credit] float NULL,
    [modified_by_id] uniqueidentifier NULL,
    [created_by_id] uniqueidentifier NULL,
    [clc_project_number] nvarchar(255) NULL,
    [clc_project_name] nvarchar(255) NULL,
    [credit_amount] float NULL,
    [retainer_amount] float NULL,
    [temp_project_number] nvarchar(255) NULL,
    [clc_transaction_type] nvarchar(255) NULL,
    [qblinkid] nvarchar(255) NULL,
    [transfer_trans_id] uniqueidentifier NULL,
    CONSTRAINT [PK_transaction_table] PRIMARY KEY ([trans_id])
)
GO

CREATE TABLE [dbo].[user_chart_categories] (
    [user_chart_categorie_id] uniqueidentifier NOT NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    [chart_category_id] uniqueidentifier NULL,
    CONSTRAINT [PK_user_chart_categories] PRIMARY KEY ([user_chart_categorie_id])
)
GO

CREATE TABLE [dbo].[user_contact] (
    [user_contact_id] uniqueidentifier NOT NULL,
    [contact_id] uniqueidentifier NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_user_contact] PRIMARY KEY ([user_contact_id])
)
GO

CREATE TABLE [dbo].[user_home_master_items] (
    [user_home_master_item_id] uniqueidentifier NOT NULL,
    [home_master_item_id] uniqueidentifier NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_user_home_master_items] PRIMARY KEY ([user_home_master_item_id])
)
GO

CREATE TABLE [dbo].[user_hr] (
    [user_hr_id] uniqueidentifier NOT NULL,
    [ol_client_id] int NULL,
    [bill_rate] float NULL,
    [bio] nvarchar(max) NULL,
    [cost_rate] float NULL,
    [dpe_salary] float NULL,
    [dse_salary] float NULL,
    [employee_number] nvarchar(255) NULL,
    [hourly_date_of_adjustment] datetime NULL,
    [hourly_wage] float NULL,
    [overhead_tag] int NULL,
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
    [birth_date] datetime NULL,
    [start_date] datetime NULL,
    [termination_date] datetime NULL,
    [picture_image] nvarchar(255) NULL,
    [is_hourly] int NULL,
    [is_te_prefilled] int NULL,
    [time_expense_slip_date_option] nvarchar(255) NULL,
    [time_expense_slip_proj_option] nvarchar(255) NULL,
    [time_expense_slip_emp_option] nvarchar(255) NULL,
    [time_expense_slip_type_option] nvarchar(255) NULL,
    [comments] nvarchar(max) NULL,
    [user_id] uniqueidentifier NULL,
    [qblinkid] nvarchar(255) NULL,
    [modify_date] datetime NULL,
    CONSTRAINT [PK_user_hr] PRIMARY KEY ([user_hr_id])
)
GO

-- user_registry_id DEFAULT NEWID(): AOCulture.gf_SaveUserPageView inserts rows without the key (the
-- "maintain state" option of Preference/UsersOtherOptions)
CREATE TABLE [dbo].[user_registry] (
    [user_registry_id] uniqueidentifier NOT NULL DEFAULT NEWID(),
    [selected_tab] nvarchar(255) NULL,
    [selectedID] nvarchar(255) NULL,
    [user_id] uniqueidentifier NULL,
    [module_name] nvarchar(255) NULL,
    CONSTRAINT [PK_user_registry] PRIMARY KEY ([user_registry_id])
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
    [report_id] uniqueidentifier NULL,
    [user_id] uniqueidentifier NULL,
    [is_allowed] int NULL,
    [ol_client_id] int NULL,
    [is_custom] int NULL,
    CONSTRAINT [PK_user_security_report] PRIMARY KEY ([users_security_report_id])
)
GO

CREATE TABLE [dbo].[user_stats] (
    [user_stats_id] uniqueidentifier NOT NULL,
    [user_id] uniqueidentifier NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_user_stats] PRIMARY KEY ([user_stats_id])
)
GO

CREATE TABLE [dbo].[user_sync_contact] (
    [user_sync_contact_id] uniqueidentifier NOT NULL,
    [user_id] uniqueidentifier NULL,
    [contact_id] uniqueidentifier NULL,
    [flag_for_search] bit NULL,
    [sync_id_apple] nvarchar(255) NULL,
    [sync_id_entourage] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_user_sync_contact] PRIMARY KEY ([user_sync_contact_id])
)
GO

CREATE TABLE [dbo].[user_sync_email] (
    [user_sync_email_id] uniqueidentifier NOT NULL,
    [user_id] uniqueidentifier NULL,
    [email_id] uniqueidentifier NULL,
    [flag_for_search] bit NULL,
    [sync_id_apple] nvarchar(255) NULL,
    [sync_id_entourage] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    CONSTRAINT [PK_user_sync_email] PRIMARY KEY ([user_sync_email_id])
)
GO

CREATE TABLE [dbo].[user_sync_event] (
    [user_sync_event_id] uniqueidentifier NOT NULL,
    [event_id] int NULL,
    [user_id] uniqueidentifier NULL,
    [flag_for_search] bit NULL,
    [sync_id_apple] nvarchar(255) NULL,
    [sync_id_entourage] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    [sync_id_outlook] nvarchar(255) NULL,
    CONSTRAINT [PK_user_sync_event] PRIMARY KEY ([user_sync_event_id])
)
GO

CREATE TABLE [dbo].[user_sync_options] (
    [user_sync_options_id] uniqueidentifier NOT NULL,
    [mac_contacts_client] nvarchar(255) NULL,
    [mac_events_client] nvarchar(255) NULL,
    [mac_tasks_client] nvarchar(255) NULL,
    [email_show_new_message] int NULL,
    [email_signature] nvarchar(max) NULL,
    [email_signature_type] nvarchar(max) NULL,
    [outlook_folder] nvarchar(max) NULL,
    [personal_mail_folder] nvarchar(max) NULL,
    [sync_contacts_flag] int NULL,
    [sync_emails_flag] int NULL,
    [sync_events_flag] int NULL,
    [sync_tasks_flag] int NULL,
    [use_sync_flag] int NULL,
    [ol_client_id] int NULL,
    [email_default_type] nvarchar(255) NULL,
    [mac_email_client] nvarchar(255) NULL,
    [days_to_sync] int NULL,
    [pc_client] nvarchar(255) NULL,
    [sync_folder] nvarchar(max) NULL,
    [last_sync_contacts] datetime NULL,
    [last_sync_events] datetime NULL,
    [last_sync_emails] datetime NULL,
    [flag_attachments_orig] int NULL,
    [flag_attachments_encoded] int NULL,
    [user_id] uniqueidentifier NULL,
    [qblinkid] nvarchar(255) NULL,
    [flag_upload_attachment_on_server] int NULL,
    [flag_auto_sync_emails] int NULL,
    CONSTRAINT [PK_user_sync_options] PRIMARY KEY ([user_sync_options_id])
)
GO

CREATE TABLE [dbo].[user_table] (
    [user_id] uniqueidentifier NOT NULL,
    [is_deleted] int NULL,
    [user_logon] nvarchar(255) NULL,
    [initials] nvarchar(255) NULL,
    [contact_id] uniqueidentifier NULL,
    [is_active] int NULL,
    [comments] nvarchar(max) NULL,
    [user_password] nvarchar(255) NULL,
    [calendar_set_assigned] int NULL,
    [create_date] datetime NULL,
    [modify_date] datetime NULL,
    [calendar_view] nvarchar(255) NULL,
    [custom_security_options] int NULL,
    [help_web_option] nvarchar(255) NULL,
    [nSlip] nvarchar(255) NULL,
    [principal_flag] int NULL,
    [privilege] nvarchar(255) NULL,
    [project_default] nvarchar(255) NULL,
    [simple_help_flag] int NULL,
    [skype_default_option] int NULL,
    [slip_date_default] nvarchar(255) NULL,
    [slip_employee_default] nvarchar(255) NULL,
    [status] nvarchar(255) NULL,
    [time_slip_type_default] nvarchar(255) NULL,
    [web_map_url_id] uniqueidentifier NULL,
    [security_group_id] uniqueidentifier NULL,
    [color] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    [clc_user_name] nvarchar(255) NULL,
    [modified_by_id] uniqueidentifier NULL,
    [created_by_id] uniqueidentifier NULL,
    [user_sync_options_id] uniqueidentifier NULL,
    [user_hr_id] uniqueidentifier NULL,
    [home_screen_id] uniqueidentifier NULL,
    [clc_lastwk_billable_hrs] float NULL,
    [clc_lastwk_efficiency] float NULL,
    [clc_lastyr_billable_hrs] float NULL,
    [clc_lastyr_efficiency] float NULL,
    [chart_filter_restriction] int NULL,
    [window_height] int NULL,
    [window_width] int NULL,
    [window_x] int NULL,
    [window_y] int NULL,
    [tab_number] int NULL,
    [flag_show_on_eff_report] int NULL,
    [clc_below_eff_target] int NULL,
    [qblinkid] nvarchar(255) NULL,
    [cache_serialized] nvarchar(max) NULL,
    [is_licensed] int NULL,
    [time_project_vl_format] int NULL,
    [flag_update_check] int NULL,
    [todo_look_ahead] int NULL,
    [flag_maintain_state] tinyint NULL,
    [onlineactid] nvarchar(255) NULL,
    [gridUser_Filter_txtStartText] nvarchar(max) NULL,
    [gridUser_Filter_ddOrAnd] nvarchar(max) NULL,
    [gridUser_Filter_txtContains] nvarchar(max) NULL,
    [gridUser_Filter_chkActive] nvarchar(max) NULL,
    [gridUser_Filter_chkOnLeave] nvarchar(max) NULL,
    [gridUser_Filter_chkTerminated] nvarchar(max) NULL,
    [gridUser_Filter_ddFGroup] nvarchar(max) NULL,
    [gridUser_Filter_chkFilter] nvarchar(max) NULL,
    CONSTRAINT [PK_user_table] PRIMARY KEY ([user_id])
)
GO

CREATE TABLE [dbo].[value_lists_values] (
    [vl_values_id] uniqueidentifier NOT NULL,
    [vl_id] int NULL,
    [tmp_id] int NULL,
    [sort_order] int NULL,
    [shuffle] int NULL,
    [qb_type] nvarchar(255) NULL,
    [ol_client_id] int NULL,
    [name] nvarchar(255) NULL,
    [is_system] int NULL,
    [is_default] int NULL,
    [is_active] int NULL,
    [description] nvarchar(max) NULL,
    [code] nvarchar(255) NULL,
    [category] nvarchar(255) NULL,
    [addflag] int NULL,
    CONSTRAINT [PK_value_lists_values] PRIMARY KEY ([vl_values_id])
)
GO

CREATE TABLE [dbo].[work_flow] (
    [work_flow_id] uniqueidentifier NOT NULL,
    [linked_record_id] uniqueidentifier NULL,
    [entry_type] int NULL,
    [work_flow_action] int NULL,
    [action_by] uniqueidentifier NULL,
    [sent_to] nvarchar(255) NULL,
    [notes] nvarchar(max) NULL,
    [work_flow_type] nvarchar(255) NULL,
    [action_date] datetime NULL,
    [due_date] datetime NULL,
    [subject] nvarchar(255) NULL,
    [priority] int NULL,
    CONSTRAINT [PK_work_flow] PRIMARY KEY ([work_flow_id])
)
GO

-- The web service's employee list (003 Employee.GetEmployee) over the users: names from the user's
-- contact, rates from user_hr.
CREATE VIEW [dbo].[Employee] AS
    SELECT UT.[user_id] AS EmployeeID, C.[last_name] AS EmpLName, C.[first_name] AS EmpFName,
        UH.[bill_rate] AS EmpBillRate, UH.[cost_rate] AS EmpCostRate, UT.[status] AS Status,
        UT.[modify_date] AS LastUpdated
    FROM [dbo].[user_table] UT
    LEFT JOIN [dbo].[contact] C ON UT.[contact_id] = C.[contact_id]
    LEFT JOIN [dbo].[user_hr] UH ON UH.[user_id] = UT.[user_id]
GO

CREATE PROCEDURE [dbo].[sp_ContactCommunicationDetailsRevised_INS_byPK]
    @communication_id uniqueidentifier, @communication_type_id uniqueidentifier, @description nvarchar(max),
    @extension nvarchar(255), @contact_id uniqueidentifier, @ol_client_id int, @address_id uniqueidentifier,
    @sort_order int, @shuffle int, @system_type_id int, @qblinkid nvarchar(255)
AS
    INSERT INTO [dbo].[communications] ([communication_id], [communication_type_id], [description], [extension], [contact_id],
        [ol_client_id], [address_id], [sort_order], [shuffle], [system_type_id], [qblinkid])
    VALUES (@communication_id, @communication_type_id, @description, @extension, @contact_id,
        @ol_client_id, @address_id, @sort_order, @shuffle, @system_type_id, @qblinkid)
GO

CREATE PROCEDURE [dbo].[sp_ContactCommunicationDetailsRevised_UPDATE_byPK]
    @communication_id uniqueidentifier, @communication_type_id uniqueidentifier, @description nvarchar(max),
    @extension nvarchar(255), @contact_id uniqueidentifier, @ol_client_id int, @address_id uniqueidentifier,
    @sort_order int, @shuffle int, @system_type_id int, @qblinkid nvarchar(255)
AS
    UPDATE [dbo].[communications] SET [communication_type_id] = @communication_type_id, [description] = @description,
        [extension] = @extension, [contact_id] = @contact_id, [ol_client_id] = @ol_client_id, [address_id] = @address_id,
        [sort_order] = @sort_order, [shuffle] = @shuffle, [system_type_id] = @system_type_id, [qblinkid] = @qblinkid
    WHERE [communication_id] = @communication_id
GO

CREATE PROCEDURE [dbo].[sp_ContactCheckBox_INS_byPK]
    @contact_check_box_id uniqueidentifier, @contact_id uniqueidentifier, @is_selected int, @is_visible int,
    @ol_client_id int, @sort_order int, @vl_values_id uniqueidentifier
AS
    INSERT INTO [dbo].[contact_checkbox] ([contact_check_box_id], [contact_id], [is_selected], [is_visible], [ol_client_id], [sort_order], [vl_values_id])
    VALUES (@contact_check_box_id, @contact_id, @is_selected, @is_visible, @ol_client_id, @sort_order, @vl_values_id)
GO

CREATE PROCEDURE [dbo].[sp_ContactCheckBox_UPDATE_byPK]
    @contact_check_box_id uniqueidentifier, @contact_id uniqueidentifier, @is_selected int, @is_visible int,
    @ol_client_id int, @sort_order int, @vl_values_id uniqueidentifier
AS
    UPDATE [dbo].[contact_checkbox] SET [contact_id] = @contact_id, [is_selected] = @is_selected, [is_visible] = @is_visible,
        [ol_client_id] = @ol_client_id, [sort_order] = @sort_order, [vl_values_id] = @vl_values_id
    WHERE [contact_check_box_id] = @contact_check_box_id
GO

CREATE PROCEDURE [dbo].[sp_email_attachments_save]
    @email_id uniqueidentifier, @filepath nvarchar(max), @document_id uniqueidentifier, @filename_original nvarchar(255),
    @filename_encoded nvarchar(255), @filename_used nvarchar(255), @email_attachment_id uniqueidentifier OUTPUT, @ol_client_id int
AS
    SET @email_attachment_id = NEWID()
    INSERT INTO [dbo].[email_attachment] ([email_attachment_id], [email_id], [filepath], [document_id], [filename_original],
        [filename_encoded], [filename_used], [ol_client_id], [create_date], [modify_date])
    VALUES (@email_attachment_id, @email_id, @filepath, @document_id, @filename_original,
        @filename_encoded, @filename_used, @ol_client_id, GETDATE(), GETDATE())
GO

-- Called after an invoice or a payment of the project is deleted. Each invoice's previous balance
-- is, as when it was made, the amount of the project's earlier invoices less the positive
-- payment items shown on them (neither retainer transfers, overpayments nor refunds).
CREATE PROCEDURE [dbo].[Recal_Inv_Previous_Balance]
    @in_proj uniqueidentifier
AS
    UPDATE [dbo].[invoice] SET [previous_balance] =
        ISNULL((SELECT SUM(ISNULL(p.[invoice_amount], 0)) FROM [dbo].[invoice] p
                WHERE p.[project_id] = @in_proj AND (p.[invoice_date] < [invoice].[invoice_date]
                    OR (p.[invoice_date] = [invoice].[invoice_date] AND p.[create_date] < [invoice].[create_date]))), 0)
      - ISNULL((SELECT SUM(ti.[amount]) FROM [dbo].[transaction_items] ti
                INNER JOIN [dbo].[invoice] p ON ti.[invoice_id_on] = p.[invoice_id]
                WHERE ti.[project_id] = @in_proj AND ISNULL(ti.[flag_retainer_payment_to], 0) = 0
                    AND ISNULL(ti.[amount], 0) > 0 AND ti.[trans_type] <> 'Overpayment' AND ti.[trans_type] <> 'Refund'
                    AND p.[project_id] = @in_proj AND (p.[invoice_date] < [invoice].[invoice_date]
                    OR (p.[invoice_date] = [invoice].[invoice_date] AND p.[create_date] < [invoice].[create_date]))), 0)
    WHERE [project_id] = @in_proj
GO
