-- Master rows the program reads to run, for a database made from AO2015_CreateTables.sql (the rows
-- the Access master file would add; that file is read through OleDb, which Mono lacks). Load with
-- bash stubs/sqlserver/sqlserver.sh --data DIR --load DBNAME AO2015_MasterRows.sql. Each block says
-- where the code reads its rows; ids the code names are used as they are, the others are fixed
-- literals. security_privilege_category names are the SecModules members as Security.gf_GetOneSecurity and
-- gf_getSecurity map them; security_privilege codes are the members of the *Privilege enums and the
-- codes the pages pass to gf_GetOneSecurity (the 2015 slip codes as the conversion tool renames and
-- adds them). Names not known from the code are the code written out.

INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000001-0000-0000-0000-000000000000', N'System')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000002-0000-0000-0000-000000000000', N'Contacts')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000003-0000-0000-0000-000000000000', N'Documents')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000004-0000-0000-0000-000000000000', N'Calendar')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000005-0000-0000-0000-000000000000', N'Notes')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000006-0000-0000-0000-000000000000', N'Projects')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000007-0000-0000-0000-000000000000', N'Project Tasks')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000008-0000-0000-0000-000000000000', N'Billing & Payments')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000009-0000-0000-0000-000000000000', N'Reports')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000A-0000-0000-0000-000000000000', N'Time & Expense')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000B-0000-0000-0000-000000000000', N'RFIs')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000C-0000-0000-0000-000000000000', N'Submittals')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000D-0000-0000-0000-000000000000', N'Drawings')
INSERT INTO [dbo].[security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000E-0000-0000-0000-000000000000', N'Charts')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0001-0002-000000000001', '00000001-0000-0000-0000-000000000000', N'accounting', N'Accounting')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0001-0002-000000000002', '00000001-0000-0000-0000-000000000000', N'preferences', N'Preferences')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0001-0002-000000000003', '00000001-0000-0000-0000-000000000000', N'support', N'Support')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0002-0002-000000000001', '00000002-0000-0000-0000-000000000000', N'access_invoices', N'Access invoices')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0002-0002-000000000002', '00000002-0000-0000-0000-000000000000', N'access_transactions', N'Access transactions')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0002-0002-000000000003', '00000002-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0002-0002-000000000004', '00000002-0000-0000-0000-000000000000', N'delete_all', N'Delete all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0002-0002-000000000005', '00000002-0000-0000-0000-000000000000', N'lock', N'Lock')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0003-0002-000000000001', '00000003-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0003-0002-000000000002', '00000003-0000-0000-0000-000000000000', N'link_files', N'Link files')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0003-0002-000000000003', '00000003-0000-0000-0000-000000000000', N'restricted', N'Restricted')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0003-0002-000000000004', '00000003-0000-0000-0000-000000000000', N'secure', N'Secure')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0003-0002-000000000005', '00000003-0000-0000-0000-000000000000', N'show', N'Show')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000001', '00000004-0000-0000-0000-000000000000', N'assign_users', N'Assign users')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000002', '00000004-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000003', '00000004-0000-0000-0000-000000000000', N'delete_all', N'Delete all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000004', '00000004-0000-0000-0000-000000000000', N'delete_contacts', N'Delete contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000005', '00000004-0000-0000-0000-000000000000', N'delete_docs', N'Delete docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000006', '00000004-0000-0000-0000-000000000000', N'edit', N'Edit')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000007', '00000004-0000-0000-0000-000000000000', N'edit_all', N'Edit all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000008', '00000004-0000-0000-0000-000000000000', N'show', N'Show')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000009', '00000004-0000-0000-0000-000000000000', N'view', N'View')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0004-0002-000000000010', '00000004-0000-0000-0000-000000000000', N'view_all', N'View all')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000001', '00000005-0000-0000-0000-000000000000', N'assign_contacts', N'Assign contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000002', '00000005-0000-0000-0000-000000000000', N'assign_docs', N'Assign docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000003', '00000005-0000-0000-0000-000000000000', N'create', N'Create')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000004', '00000005-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000005', '00000005-0000-0000-0000-000000000000', N'delete_all', N'Delete all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000006', '00000005-0000-0000-0000-000000000000', N'delete_contacts', N'Delete contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000007', '00000005-0000-0000-0000-000000000000', N'delete_docs', N'Delete docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000008', '00000005-0000-0000-0000-000000000000', N'edit', N'Edit')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000009', '00000005-0000-0000-0000-000000000000', N'edit_all', N'Edit all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000010', '00000005-0000-0000-0000-000000000000', N'show', N'Show')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000011', '00000005-0000-0000-0000-000000000000', N'view', N'View')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0005-0002-000000000012', '00000005-0000-0000-0000-000000000000', N'view_all', N'View all')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000001', '00000006-0000-0000-0000-000000000000', N'access_billing', N'Access billing')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000002', '00000006-0000-0000-0000-000000000000', N'access_billing_budget', N'Access billing budget')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000003', '00000006-0000-0000-0000-000000000000', N'access_billing_invoices', N'Access billing invoices')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000004', '00000006-0000-0000-0000-000000000000', N'access_billing_option', N'Access billing option')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000005', '00000006-0000-0000-0000-000000000000', N'access_billing_transaction', N'Access billing transaction')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000006', '00000006-0000-0000-0000-000000000000', N'access_general_quickview', N'Access Billing Tab / Quick View')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000007', '00000006-0000-0000-0000-000000000000', N'assign_users', N'Assign users')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000008', '00000006-0000-0000-0000-000000000000', N'create', N'Create')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000009', '00000006-0000-0000-0000-000000000000', N'create_folder', N'Create folder')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000010', '00000006-0000-0000-0000-000000000000', N'create_job_code', N'Create job code')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000011', '00000006-0000-0000-0000-000000000000', N'create_phase', N'Create phase')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000012', '00000006-0000-0000-0000-000000000000', N'create_task', N'Create task')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000013', '00000006-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000014', '00000006-0000-0000-0000-000000000000', N'delete_job_code', N'Delete job code')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000015', '00000006-0000-0000-0000-000000000000', N'delete_phase', N'Delete phase')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000016', '00000006-0000-0000-0000-000000000000', N'delete_task', N'Delete task')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000017', '00000006-0000-0000-0000-000000000000', N'duplicate', N'Duplicate')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000018', '00000006-0000-0000-0000-000000000000', N'edit_details', N'Edit details')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000019', '00000006-0000-0000-0000-000000000000', N'edit_job_code', N'Edit job code')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000020', '00000006-0000-0000-0000-000000000000', N'edit_job_code_rate', N'Edit job code rate')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000021', '00000006-0000-0000-0000-000000000000', N'edit_phase', N'Edit phase')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000022', '00000006-0000-0000-0000-000000000000', N'edit_project_number', N'Edit project number')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000023', '00000006-0000-0000-0000-000000000000', N'edit_task', N'Edit task')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000024', '00000006-0000-0000-0000-000000000000', N'edit_team', N'Edit team')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000025', '00000006-0000-0000-0000-000000000000', N'edit_team_rate', N'Edit team rate')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000026', '00000006-0000-0000-0000-000000000000', N'publish', N'Publish')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000027', '00000006-0000-0000-0000-000000000000', N'reassign_contact', N'Reassign contact')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000028', '00000006-0000-0000-0000-000000000000', N'view_charts', N'View charts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000029', '00000006-0000-0000-0000-000000000000', N'view_notes', N'View notes')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0006-0002-000000000030', '00000006-0000-0000-0000-000000000000', N'view_rate', N'View rate')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0007-0002-000000000001', '00000007-0000-0000-0000-000000000000', N'complete', N'Complete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0007-0002-000000000002', '00000007-0000-0000-0000-000000000000', N'create', N'Create')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0007-0002-000000000003', '00000007-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0007-0002-000000000004', '00000007-0000-0000-0000-000000000000', N'edit', N'Edit')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0007-0002-000000000005', '00000007-0000-0000-0000-000000000000', N'edit_team', N'Edit team')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000001', '00000008-0000-0000-0000-000000000000', N'access_billing', N'Access billing')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000002', '00000008-0000-0000-0000-000000000000', N'create_invoice', N'Create invoice')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000003', '00000008-0000-0000-0000-000000000000', N'create_nonapproved', N'Create nonapproved')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000004', '00000008-0000-0000-0000-000000000000', N'create_transaction', N'Create transaction')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000005', '00000008-0000-0000-0000-000000000000', N'delete_invoice', N'Delete invoice')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000006', '00000008-0000-0000-0000-000000000000', N'delete_transaction', N'Delete transaction')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000007', '00000008-0000-0000-0000-000000000000', N'edit_invoice', N'Edit invoice')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000008', '00000008-0000-0000-0000-000000000000', N'edit_transaction', N'Edit transaction')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000009', '00000008-0000-0000-0000-000000000000', N'print_invoice', N'Print invoice')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000010', '00000008-0000-0000-0000-000000000000', N'print_transaction', N'Print transaction')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000011', '00000008-0000-0000-0000-000000000000', N'view_invoice', N'View invoice')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0008-0002-000000000012', '00000008-0000-0000-0000-000000000000', N'view_transaction', N'View transaction')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0009-0002-000000000001', '00000009-0000-0000-0000-000000000000', N'edit', N'Edit')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0009-0002-000000000002', '00000009-0000-0000-0000-000000000000', N'export', N'Export')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0009-0002-000000000003', '00000009-0000-0000-0000-000000000000', N'save', N'Save')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0009-0002-000000000004', '00000009-0000-0000-0000-000000000000', N'share', N'Share')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0009-0002-000000000005', '00000009-0000-0000-0000-000000000000', N'view_shared', N'View shared')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000001', '0000000A-0000-0000-0000-000000000000', N'change_phase_code', N'Change phase code')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000002', '0000000A-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000003', '0000000A-0000-0000-0000-000000000000', N'delete_all', N'Delete all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000004', '0000000A-0000-0000-0000-000000000000', N'delete_list', N'Delete list')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000005', '0000000A-0000-0000-0000-000000000000', N'edit_all', N'Edit all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000006', '0000000A-0000-0000-0000-000000000000', N'edit_charge', N'Edit charge')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000007', '0000000A-0000-0000-0000-000000000000', N'edit_time_cost', N'Edit Time Slip(s) Cost Rate')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000008', '0000000A-0000-0000-0000-000000000000', N'edit_time_rate', N'Edit Time Slip(s) Bill Rate')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000009', '0000000A-0000-0000-0000-000000000000', N'edit_tax', N'Edit tax')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000010', '0000000A-0000-0000-0000-000000000000', N'edit_team', N'Edit team')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000011', '0000000A-0000-0000-0000-000000000000', N'mark_apply_markup', N'Mark apply markup')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000012', '0000000A-0000-0000-0000-000000000000', N'mark_approved', N'Mark approved')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000013', '0000000A-0000-0000-0000-000000000000', N'mark_billed', N'Mark billed')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000014', '0000000A-0000-0000-0000-000000000000', N'mark_paid_out', N'Mark paid out')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000015', '0000000A-0000-0000-0000-000000000000', N'mark_reimbursable', N'Mark reimbursable')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000016', '0000000A-0000-0000-0000-000000000000', N'mark_unbilled', N'Mark unbilled')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000017', '0000000A-0000-0000-0000-000000000000', N'no_change', N'No change')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000018', '0000000A-0000-0000-0000-000000000000', N'view_all', N'View all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000019', '0000000A-0000-0000-0000-000000000000', N'view_hours_all', N'View hours all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000020', '0000000A-0000-0000-0000-000000000000', N'view_values', N'View values')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000021', '0000000A-0000-0000-0000-000000000000', N'edit_charge_status', N'Edit Slip(s) Charge Status')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000022', '0000000A-0000-0000-0000-000000000000', N'edit_expense_rate', N'Edit Expense Slip(s) Bill Rate')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000023', '0000000A-0000-0000-0000-000000000000', N'edit_expense_cost', N'Edit Expense Slip(s) Cost Rate')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000024', '0000000A-0000-0000-0000-000000000000', N'mark_reimbursable_after_AB', N'Mark Slip(s) as Emp Reimb After Approval/Billed')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0010-0002-000000000025', '0000000A-0000-0000-0000-000000000000', N'mark_paid_out_after_AB', N'Mark Slip(s) as Emp Paid Out After Approval/Billed')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000001', '0000000B-0000-0000-0000-000000000000', N'assign_contacts', N'Assign contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000002', '0000000B-0000-0000-0000-000000000000', N'assign_docs', N'Assign docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000003', '0000000B-0000-0000-0000-000000000000', N'create', N'Create')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000004', '0000000B-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000005', '0000000B-0000-0000-0000-000000000000', N'delete_all', N'Delete all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000006', '0000000B-0000-0000-0000-000000000000', N'delete_contacts', N'Delete contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000007', '0000000B-0000-0000-0000-000000000000', N'delete_docs', N'Delete docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000008', '0000000B-0000-0000-0000-000000000000', N'edit', N'Edit')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000009', '0000000B-0000-0000-0000-000000000000', N'edit_all', N'Edit all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000010', '0000000B-0000-0000-0000-000000000000', N'show', N'Show')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000011', '0000000B-0000-0000-0000-000000000000', N'view', N'View')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0011-0002-000000000012', '0000000B-0000-0000-0000-000000000000', N'view_all', N'View all')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000001', '0000000C-0000-0000-0000-000000000000', N'assign_contacts', N'Assign contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000002', '0000000C-0000-0000-0000-000000000000', N'assign_docs', N'Assign docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000003', '0000000C-0000-0000-0000-000000000000', N'change_status', N'Change status')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000004', '0000000C-0000-0000-0000-000000000000', N'create', N'Create')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000005', '0000000C-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000006', '0000000C-0000-0000-0000-000000000000', N'delete_all', N'Delete all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000007', '0000000C-0000-0000-0000-000000000000', N'delete_contacts', N'Delete contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000008', '0000000C-0000-0000-0000-000000000000', N'delete_docs', N'Delete docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000009', '0000000C-0000-0000-0000-000000000000', N'delete_status', N'Delete status')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000010', '0000000C-0000-0000-0000-000000000000', N'edit', N'Edit')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000011', '0000000C-0000-0000-0000-000000000000', N'edit_all', N'Edit all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000012', '0000000C-0000-0000-0000-000000000000', N'show', N'Show')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000013', '0000000C-0000-0000-0000-000000000000', N'view', N'View')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0012-0002-000000000014', '0000000C-0000-0000-0000-000000000000', N'view_all', N'View all')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000001', '0000000D-0000-0000-0000-000000000000', N'assign_contacts', N'Assign contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000002', '0000000D-0000-0000-0000-000000000000', N'assign_docs', N'Assign docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000003', '0000000D-0000-0000-0000-000000000000', N'create', N'Create')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000004', '0000000D-0000-0000-0000-000000000000', N'delete', N'Delete')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000005', '0000000D-0000-0000-0000-000000000000', N'delete_all', N'Delete all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000006', '0000000D-0000-0000-0000-000000000000', N'delete_contacts', N'Delete contacts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000007', '0000000D-0000-0000-0000-000000000000', N'delete_docs', N'Delete docs')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000008', '0000000D-0000-0000-0000-000000000000', N'edit', N'Edit')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000009', '0000000D-0000-0000-0000-000000000000', N'edit_all', N'Edit all')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000010', '0000000D-0000-0000-0000-000000000000', N'show', N'Show')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000011', '0000000D-0000-0000-0000-000000000000', N'view', N'View')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0013-0002-000000000012', '0000000D-0000-0000-0000-000000000000', N'view_all', N'View all')
GO
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0014-0002-000000000001', '0000000E-0000-0000-0000-000000000000', N'edit_charts', N'Edit charts')
INSERT INTO [dbo].[security_privilege] ([security_privilege_id], [security_privilege_category_id], [code], [name]) VALUES ('00000000-0000-0014-0002-000000000002', '0000000E-0000-0000-0000-000000000000', N'use_charts', N'Use charts')
GO
-- home_master: one row per Dashboard panel; form_name is the home_name Dashboard and AOAjax match,
-- in Dashboard's order. Users' home rows are made from these (pref_User_functions.fp_Fill_Homedetails,
-- DataRepaireUtility.gf_RepaireDashboardSetting).
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000001-0000-0000-0000-000000000000', N'TimeExpense', N'TimeExpense')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000002-0000-0000-0000-000000000000', N'Appointments', N'Appointments')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000003-0000-0000-0000-000000000000', N'ToDo', N'ToDo')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000004-0000-0000-0000-000000000000', N'News', N'News')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000005-0000-0000-0000-000000000000', N'Contacts', N'Contacts')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000006-0000-0000-0000-000000000000', N'Projects', N'Projects')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000007-0000-0000-0000-000000000000', N'Invoicing', N'Invoicing')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000008-0000-0000-0000-000000000000', N'Profitability', N'Profitability')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('00000009-0000-0000-0000-000000000000', N'Realization', N'Realization')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('0000000A-0000-0000-0000-000000000000', N'AccountsRecievable', N'AccountsRecievable')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('0000000B-0000-0000-0000-000000000000', N'TEChart', N'TEChart')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('0000000C-0000-0000-0000-000000000000', N'Hours', N'Hours')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('0000000D-0000-0000-0000-000000000000', N'ProjecctPerformance', N'ProjecctPerformance')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('0000000E-0000-0000-0000-000000000000', N'Connected Users', N'Connected Users')
INSERT INTO [dbo].[home_master] ([home_master_id], [form_name], [description]) VALUES ('0000000F-0000-0000-0000-000000000000', N'Payments', N'Payments')
GO
-- event_type: the ids and names the calendar, dashboard, submittal and RFI pages use.
INSERT INTO [dbo].[event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000000', N'Milestone', 1)
INSERT INTO [dbo].[event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000000', N'To Do', 2)
INSERT INTO [dbo].[event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000000', N'Appointment', 3)
INSERT INTO [dbo].[event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000004-0000-0000-0000-000000000000', N'Submittal', 4)
INSERT INTO [dbo].[event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000005-0000-0000-0000-000000000000', N'RFI', 5)
GO
-- pref_document_type: the folder type (Session constant_DocumentTypeFolder, gf_GetDocType("", True));
-- the document pages copy its clc_image_scaled into a String, so it has one, in the folder
-- DocumentsTypes keeps type images in.
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ol_client_id], [clc_image_scaled]) VALUES ('00000016-0000-0000-0000-000000000000', N'Folder', 1, N'..\AOPhotos\DocumentTypes\Folder.png')
-- The common file types, each with its icon: the document pages look a file's type up by its extension
-- in ext_pc or ext_mac (pref_document_type.gf_GetDocType) and save no file whose type has none or has no
-- icon. The icons are blank placeholders, named by type id as DocumentsTypes names an uploaded one.
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000001-0000-0000-0000-000000000000', N'PDF', N'pdf', N'pdf', 1, N'..\AOPhotos\DocumentTypes\00000001-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000002-0000-0000-0000-000000000000', N'Word', N'doc, docx, rtf', N'doc, docx, rtf', 1, N'..\AOPhotos\DocumentTypes\00000002-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000003-0000-0000-0000-000000000000', N'Excel', N'xls, xlsx, csv', N'xls, xlsx, csv', 1, N'..\AOPhotos\DocumentTypes\00000003-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000004-0000-0000-0000-000000000000', N'PowerPoint', N'ppt, pptx', N'ppt, pptx', 1, N'..\AOPhotos\DocumentTypes\00000004-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000005-0000-0000-0000-000000000000', N'Text', N'txt', N'txt', 1, N'..\AOPhotos\DocumentTypes\00000005-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000006-0000-0000-0000-000000000000', N'Image', N'jpg, jpeg, png, gif, bmp, tif, tiff', N'jpg, jpeg, png, gif, bmp, tif, tiff', 1, N'..\AOPhotos\DocumentTypes\00000006-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000007-0000-0000-0000-000000000000', N'CAD', N'dwg, dxf', N'dwg, dxf', 1, N'..\AOPhotos\DocumentTypes\00000007-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000008-0000-0000-0000-000000000000', N'Email', N'eml, msg', N'eml, msg', 1, N'..\AOPhotos\DocumentTypes\00000008-0000-0000-0000-000000000000.png')
INSERT INTO [dbo].[pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [ol_client_id], [clc_image_scaled]) VALUES ('00000009-0000-0000-0000-000000000000', N'Archive', N'zip', N'zip', 1, N'..\AOPhotos\DocumentTypes\00000009-0000-0000-0000-000000000000.png')
GO
-- value_lists_values: the map site InsertUser gives each new user (vl_id 22, name 'Google Maps'), and
-- the contact address tabs (vl_id 19, addflag 1; contact.aspx needs at least one to count the tabs).
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000022', 22, 1, N'Google Maps', 1)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order], [addflag]) VALUES ('00000001-0000-0000-0000-000000000019', 19, 1, N'Business', N'Business', 1, 1)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order], [addflag]) VALUES ('00000002-0000-0000-0000-000000000019', 19, 1, N'Home', N'Home', 2, 1)
-- The lists pages bind and then read SelectedItem from, or offer with no row: payment terms in days
-- (vl_id 6, numeric descriptions, which BillingDefaults lists), phone number formats (vl_id 21, which
-- SystemFormats stores by description), note types (7), drawing statuses (14) and submittal statuses
-- (17; a new submittal shows its blank first choice as "Pending").
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000006', 6, 1, N'0', N'0', 1)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000006', 6, 1, N'15', N'15', 2)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000006', 6, 1, N'30', N'30', 3)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000004-0000-0000-0000-000000000006', 6, 1, N'45', N'45', 4)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000005-0000-0000-0000-000000000006', 6, 1, N'60', N'60', 5)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000021', 21, 1, N'(###) ###-####', N'(###) ###-####', 1)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000021', 21, 1, N'###-###-####', N'###-###-####', 2)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000021', 21, 1, N'###.###.####', N'###.###.####', 3)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000007', 7, 1, N'General', N'General', 1)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000007', 7, 1, N'Phone Call', N'Phone Call', 2)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000007', 7, 1, N'Meeting', N'Meeting', 3)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000004-0000-0000-0000-000000000007', 7, 1, N'Email', N'Email', 4)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000005-0000-0000-0000-000000000007', 7, 1, N'Letter', N'Letter', 5)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000014', 14, 1, N'Preliminary', N'Preliminary', 1)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000014', 14, 1, N'For Review', N'For Review', 2)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000014', 14, 1, N'Approved', N'Approved', 3)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000004-0000-0000-0000-000000000014', 14, 1, N'Issued for Construction', N'Issued for Construction', 4)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000005-0000-0000-0000-000000000014', 14, 1, N'Superseded', N'Superseded', 5)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('0003D61B-0000-0000-0000-000000000000', 17, 1, N'Pending', N'Pending', 0)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000017', 17, 1, N'Approved', N'Approved', 1)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000017', 17, 1, N'Approved as Noted', N'Approved as Noted', 2)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000017', 17, 1, N'Revise and Resubmit', N'Revise and Resubmit', 3)
INSERT INTO [dbo].[value_lists_values] ([vl_values_id], [vl_id], [ol_client_id], [name], [description], [sort_order]) VALUES ('00000004-0000-0000-0000-000000000017', 17, 1, N'Rejected', N'Rejected', 4)
-- pref_bill_label: the invoice slip columns Preferences > Billing Labels renames (display_label is the
-- column, paramvalue the label printed).
INSERT INTO [dbo].[pref_bill_label] ([pref_bill_label_id], [display_label], [paramvalue], [rep_section], [sort_order], [ol_client_id]) VALUES ('00000001-0000-0000-0000-0000000000b1', N'Date', N'Date', N'InvoiceSlips', 1, 1)
INSERT INTO [dbo].[pref_bill_label] ([pref_bill_label_id], [display_label], [paramvalue], [rep_section], [sort_order], [ol_client_id]) VALUES ('00000002-0000-0000-0000-0000000000b1', N'Employee', N'Employee', N'InvoiceSlips', 2, 1)
INSERT INTO [dbo].[pref_bill_label] ([pref_bill_label_id], [display_label], [paramvalue], [rep_section], [sort_order], [ol_client_id]) VALUES ('00000003-0000-0000-0000-0000000000b1', N'Description', N'Description', N'InvoiceSlips', 3, 1)
INSERT INTO [dbo].[pref_bill_label] ([pref_bill_label_id], [display_label], [paramvalue], [rep_section], [sort_order], [ol_client_id]) VALUES ('00000004-0000-0000-0000-0000000000b1', N'Hours', N'Hours', N'InvoiceSlips', 4, 1)
INSERT INTO [dbo].[pref_bill_label] ([pref_bill_label_id], [display_label], [paramvalue], [rep_section], [sort_order], [ol_client_id]) VALUES ('00000005-0000-0000-0000-0000000000b1', N'Rate', N'Rate', N'InvoiceSlips', 5, 1)
INSERT INTO [dbo].[pref_bill_label] ([pref_bill_label_id], [display_label], [paramvalue], [rep_section], [sort_order], [ol_client_id]) VALUES ('00000006-0000-0000-0000-0000000000b1', N'Amount', N'Amount', N'InvoiceSlips', 6, 1)
GO
-- preferences_locale: the client's locale, which AOCulture reads at every login (a missing row leaves
-- the culture name empty); en_US and MM/DD/YYYY are the stored forms the code reads.
INSERT INTO [dbo].[preferences_locale] ([preferences_locale_id], [currency_locale], [date_format], [ol_client_id]) VALUES ('00000001-0000-0000-0000-000000000000', N'en_US', N'MM/DD/YYYY', 1)
GO
-- preferences and invoice_defaults: the client's one row of each, which the setup's settings page
-- (frmOtherSettings) only updates (document paths, legacy invoices path); invoice_number is the
-- number Invoice.invoiceNumber_increment counts on from (prefix, separator, digits). The Project, RFP
-- and Billing Defaults pages read the other columns set here into controls without a NULL check.
-- tax: the client's tax row BillingTax reads (no tax; every rate 0, which CDbl needs).
INSERT INTO [dbo].[preferences] ([pref_id], [ol_client_id], [preferences_locale_id], [project_number], [rfp_number], [department], [default_area_unit_of_measure], [use_contact_address], [use_contact_address_rfp])
    VALUES ('00000001-0000-0000-0000-000000000000', 1, '00000001-0000-0000-0000-000000000000', N'', N'', N'', N'', 0, 0)
-- The new-project code copies invoice_defaults into the project's project_bill row (payment terms of 30
-- days, expense markup 0 %, PDF output, the standard invoice layout) and reads each without a NULL check.
INSERT INTO [dbo].[invoice_defaults] ([invoice_defaults_id], [ol_client_id], [invoice_number], [flag_show_header_footer], [invoice_balance_due], [payment_terms_days], [slips_require_approval], [timer_round_to_minutes], [expense_markup_use_percent], [expense_markup], [billing_eff_target_prcnt], [billing_period_timespan], [pref_invoice_output], [invoice_report])
    VALUES ('00000001-0000-0000-0000-000000000000', 1, N'INV-1000', 0, 0, '00000003-0000-0000-0000-000000000006', 0, 0, 1, 0, 0, N'Monthly', 0, 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03')
INSERT INTO [dbo].[tax] ([tax_id], [ol_client_id], [tax_method], [flat_rate_percent], [rate1_percent], [rate2_percent], [time_slip_rate_percent], [expense_slip_rate_percent], [time_slip_rate_is_default], [expense_slip_rate_is_default])
    VALUES ('00000001-0000-0000-0000-000000000000', 1, N'no_tax', 0, 0, 0, 0, 0, 0, 0)
GO
-- pref_project_types: the fixed ids and display names ProjectAddNewProject gives billable, RFP and
-- internal projects (Project.gfgetProjectType looks them up by description).
INSERT INTO [dbo].[pref_project_types] ([pref_project_types_id], [description], [ol_client_id]) VALUES ('00000001-0000-0000-0000-000000000000', N'Billable', 1)
INSERT INTO [dbo].[pref_project_types] ([pref_project_types_id], [description], [ol_client_id]) VALUES ('00000002-0000-0000-0000-000000000000', N'RFP', 1)
INSERT INTO [dbo].[pref_project_types] ([pref_project_types_id], [description], [ol_client_id]) VALUES ('00000003-0000-0000-0000-000000000000', N'Internal', 1)
GO
-- pref_communication_types: the e-mail type, the fixed id the billing and user pages look e-mail
-- addresses up by (system_type_id 4 is e-mail in the contact export).
INSERT INTO [dbo].[pref_communication_types] ([communication_type_id], [description], [system_type_id], [addflag], [sort_order], [ol_client_ID]) VALUES ('00000002-0000-0000-0000-000000000000', N'Email', 4, 1, 1, 1)
-- The other system types the sync's contact import (AOAjax fp_FinalizeSync) files numbers under:
-- 1 phone, 2 fax, 3 web page, 6 mobile (not added to a new contact by default).
INSERT INTO [dbo].[pref_communication_types] ([communication_type_id], [description], [system_type_id], [addflag], [sort_order], [ol_client_ID]) VALUES ('00000001-0000-0000-0000-000000000000', N'Phone', 1, 0, 2, 1)
INSERT INTO [dbo].[pref_communication_types] ([communication_type_id], [description], [system_type_id], [addflag], [sort_order], [ol_client_ID]) VALUES ('00000003-0000-0000-0000-000000000000', N'Fax', 2, 0, 3, 1)
INSERT INTO [dbo].[pref_communication_types] ([communication_type_id], [description], [system_type_id], [addflag], [sort_order], [ol_client_ID]) VALUES ('00000004-0000-0000-0000-000000000000', N'Web', 3, 0, 4, 1)
INSERT INTO [dbo].[pref_communication_types] ([communication_type_id], [description], [system_type_id], [addflag], [sort_order], [ol_client_ID]) VALUES ('00000006-0000-0000-0000-000000000000', N'Mobile', 6, 0, 5, 1)
GO
-- security_group: the Administrator group, the fixed id pref_User_functions counts administrators
-- by, allowed every privilege.
INSERT INTO [dbo].[security_group] ([security_group_id], [ol_client_id], [name], [sort_order], [shuffle], [is_default]) VALUES ('00000001-0000-0000-0000-000000000000', 1, N'Administrator', 0, 0, 0)
INSERT INTO [dbo].[security_group_privilege] ([security_group_privilege_id], [security_group_id], [security_privilege_id], [is_allowed], [ol_client_id])
    SELECT NEWID(), '00000001-0000-0000-0000-000000000000', [security_privilege_id], 1, 1 FROM [dbo].[security_privilege]
GO
-- report, report_category: the Report Center's "Project List" (the report 001 ProjectList prints by
-- name, filtering PROJID; its sort choices in Reports.4/.5 are the columns below) under one heading,
-- in the category the report rights pages (WorkGroupReports, UsersReports) list it by.
-- Reports of a kind the Report Center (Reports.6, Reports.8) reads filters for by report id carry that
-- id: Project List 00000002 (project STATUS), Print Summary 00000008 (the project billing summary's
-- show-outstanding box), Invoice Statement 00000115 and Invoice List 0000001D (INVDATE range), Time
-- Expense List 00000078 (slip date range).
INSERT INTO [dbo].[report_category] ([report_category_id], [name]) VALUES (N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04', N'Project Reports')
INSERT INTO [dbo].[report] ([report_id], [name], [sort_order], [flag_system], [IsCustom], [ol_client_id]) VALUES ('c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Project Reports', 1, 1, 0, 1)
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('00000002-0000-0000-0000-000000000000', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Project List', N'Project List', 1, 1, 0, N'project', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT LOWER(CAST(P.project_id AS nvarchar(36))) AS PROJID, P.project_number AS PROJNO, P.project_name AS PROJNAME, P.project_type_display AS PROJTYPE, P.status AS STATUS, PC.first_name AS PRINCFIRST, PC.last_name AS PRINCLAST, LC.first_name AS LEADERFIRST, LC.last_name AS LEADERLAST, C.first_name AS CONFIRST, C.last_name AS CONLAST FROM project P LEFT JOIN user_table PU ON P.principle_id = PU.user_id LEFT JOIN contact PC ON PU.contact_id = PC.contact_id LEFT JOIN user_table LU ON P.project_leader_id = LU.user_id LEFT JOIN contact LC ON LU.contact_id = LC.contact_id LEFT JOIN contact C ON P.contact_id = C.contact_id')
-- report: "Invoice Statement by Client", the client statement 001 Contact_Invoice and Project_Invoices
-- print by name, filtering CONID (the client's contact id) over the finalized invoices.
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a05', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Invoice Statement by Client', N'Invoice Statement by Client', 2, 1, 0, N'invoice', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT LOWER(CAST(I.contact_id AS nvarchar(36))) AS CONID, C.contact_name AS CONNAME, I.invoice_number AS INVNO, I.invoice_date AS INVDATE, P.project_number AS PROJNO, P.project_name AS PROJNAME, I.invoice_amount AS INVAMOUNT, ISNULL(I.invoice_paid, 0) AS INVPAID, ISNULL(I.invoice_amount, 0) - ISNULL(I.invoice_paid, 0) AS BALANCE FROM invoice I INNER JOIN contact C ON I.contact_id = C.contact_id LEFT JOIN project P ON I.project_id = P.project_id WHERE I.flag_finalized = 1')
-- report: "Contact List" and "Event List", the lists 001 ContactList and EventList print by name,
-- filtering CONID (sorted by CONLAST) and EVENTID over the listed contacts and events. The Contact List
-- has a row per address (the address's names first): its sorts (Reports.4) read COMPANY, CONLAST,
-- CONFIRST, CONCITY, CONSTATE, CONZIP and TABNO, its address choices (Reports.5) BILLING, MAILING and
-- DIRECTORY.
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('f2a7c1d0-3e5b-4a9c-8d61-7b2e4f0c1a02', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Contact List', N'Contact List', 6, 1, 0, N'contact', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT LOWER(CAST(C.contact_id AS nvarchar(36))) AS CONID, ISNULL(A.first_name, C.first_name) AS CONFIRST, ISNULL(A.last_name, C.last_name) AS CONLAST, C.contact_name AS CONNAME, ISNULL(A.company_name, C.company_name) AS COMPANY, C.contact_type AS CONTYPE, A.tab_number AS TABNO, A.tab_name AS TABNAME, A.address1 AS ADDRESS1, A.address2 AS ADDRESS2, A.city AS CONCITY, A.state AS CONSTATE, A.zip AS CONZIP, A.country AS COUNTRY, ISNULL(A.billing_flag, 0) AS BILLING, ISNULL(A.mailing_flag, 0) AS MAILING, ISNULL(A.directory_flag, 0) AS DIRECTORY FROM contact C LEFT JOIN address A ON A.contact_id = C.contact_id')
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('f2a7c1d0-3e5b-4a9c-8d61-7b2e4f0c1a03', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Event List', N'Event List', 7, 1, 0, N'event', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT E.event_id AS EVENTID, E.name AS EVENTNAME, E.event_type AS EVENTTYPE, E.start_datetime AS STARTDATE, E.end_datetime AS ENDDATE, E.duration AS HOURS, P.project_number AS PROJNO, P.project_name AS PROJNAME FROM event E LEFT JOIN project P ON E.project_id = P.project_id')
-- report: "Invoice Statement" and "Print Summary", the project statement and billing summary 001
-- Project_Invoices (the project's Invoices tab) prints by name, filtering PROJNO.
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('00000115-0000-0000-0000-000000000000', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Invoice Statement', N'Invoice Statement', 3, 1, 0, N'invoice', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT P.project_number AS PROJNO, P.project_name AS PROJNAME, I.invoice_number AS INVNO, I.invoice_date AS INVDATE, I.invoice_amount AS INVAMOUNT, ISNULL(I.invoice_paid, 0) AS INVPAID, ISNULL(I.invoice_amount, 0) - ISNULL(I.invoice_paid, 0) AS BALANCE FROM invoice I INNER JOIN project P ON I.project_id = P.project_id WHERE I.flag_finalized = 1')
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('00000008-0000-0000-0000-000000000000', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Print Summary', N'Print Summary', 4, 1, 0, N'invoice', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT P.project_number AS PROJNO, P.project_name AS PROJNAME, COUNT(I.invoice_id) AS INVCOUNT, SUM(ISNULL(I.invoice_amount, 0)) AS INVAMOUNT, SUM(ISNULL(I.invoice_paid, 0)) AS INVPAID, SUM(ISNULL(I.invoice_amount, 0) - ISNULL(I.invoice_paid, 0)) AS BALANCE FROM invoice I INNER JOIN project P ON I.project_id = P.project_id WHERE I.flag_finalized = 1 GROUP BY P.project_number, P.project_name')
-- report: "Project Summary", the billing summary 001 ProjectSummary prints for its project (the
-- report whose SPExeCommand query takes the project as @PROJID); the Report Center runs its sql_query,
-- the same summary for every project.
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query], [SPExeCommand])
    VALUES ('00000119-0000-0000-0000-000000000000', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Project Summary', N'Project Summary', 5, 1, 0, N'project', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT P.project_number AS PROJNO, P.project_name AS PROJNAME, (SELECT SUM(ISNULL(I.invoice_amount, 0)) FROM invoice I WHERE I.project_id = P.project_id AND I.flag_finalized = 1) AS INVAMOUNT, (SELECT SUM(ISNULL(I.invoice_paid, 0)) FROM invoice I WHERE I.project_id = P.project_id AND I.flag_finalized = 1) AS INVPAID, (SELECT SUM(ISNULL(TE.total, 0)) FROM time_expense TE WHERE TE.project_id = P.project_id AND TE.completion_image NOT LIKE ''%slip_billed%'') AS UNBILLED FROM project P',
    N'SELECT P.project_number AS PROJNO, P.project_name AS PROJNAME, (SELECT SUM(ISNULL(I.invoice_amount, 0)) FROM invoice I WHERE I.project_id = P.project_id AND I.flag_finalized = 1) AS INVAMOUNT, (SELECT SUM(ISNULL(I.invoice_paid, 0)) FROM invoice I WHERE I.project_id = P.project_id AND I.flag_finalized = 1) AS INVPAID, (SELECT SUM(ISNULL(TE.total, 0)) FROM time_expense TE WHERE TE.project_id = P.project_id AND TE.completion_image NOT LIKE ''%slip_billed%'') AS UNBILLED FROM project P WHERE P.project_id = @PROJID')
-- report: "Transaction List", the list 001 TransactionListf (ListForms/TransactionList) prints,
-- filtering TRANSID to the transactions it lists; its base table is named as the Report Center's
-- Search (Reports.7) names it.
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('e1f0a3c4-2b6d-4c8e-9a71-5d3f2b1c0a03', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Transaction List', N'Transaction List', 6, 1, 0, N'TRANSACTION', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT LOWER(CAST(T.trans_id AS nvarchar(36))) AS TRANSID, T.trans_no AS TRANSNO, T.transaction_date AS TRANSDATE, C.contact_name AS CONNAME, T.clc_transaction_type AS TRANSTYPE, T.amount AS AMOUNT, T.notes AS NOTES FROM transaction_table T LEFT JOIN contact C ON T.contact_id = C.contact_id')
-- The "Document List" (the report 001 DocumentList prints by name, filtering DOCID) under a heading
-- of its own; its Contact sort reads CONLAST and CONFIRST (a document's contact).
INSERT INTO [dbo].[report_category] ([report_category_id], [name]) VALUES (N'd5c2a7e0-4b1f-4e93-8c6a-2f9b7e1d3a04', N'Document Reports')
INSERT INTO [dbo].[report] ([report_id], [name], [sort_order], [flag_system], [IsCustom], [ol_client_id]) VALUES ('d5c2a7e0-4b1f-4e93-8c6a-2f9b7e1d3a01', N'Document Reports', 2, 1, 0, 1)
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('d5c2a7e0-4b1f-4e93-8c6a-2f9b7e1d3a02', 'd5c2a7e0-4b1f-4e93-8c6a-2f9b7e1d3a01', N'Document List', N'Document List', 1, 1, 0, N'document', 1, N'd5c2a7e0-4b1f-4e93-8c6a-2f9b7e1d3a04',
    N'SELECT LOWER(CAST(D.document_id AS nvarchar(36))) AS DOCID, D.title AS TITLE, D.description AS DESCRIPTION, D.clc_file_type AS FILETYPE, D.document_date AS DOCDATE, P.project_number AS PROJNO, P.project_name AS PROJNAME, U.clc_user_name AS CREATEDBY, (SELECT MIN(C.last_name) FROM document_contact DC INNER JOIN contact C ON C.contact_id = DC.contact_id WHERE DC.document_id = D.document_id) AS CONLAST, (SELECT MIN(C.first_name) FROM document_contact DC INNER JOIN contact C ON C.contact_id = DC.contact_id WHERE DC.document_id = D.document_id) AS CONFIRST FROM document D LEFT JOIN document_project DP ON DP.document_id = D.document_id LEFT JOIN project P ON P.project_id = DP.project_id LEFT JOIN user_table U ON U.user_id = D.created_by_id')
-- report: "Employee Performance", the efficiency report 001 UsersQuickView prints by name with the
-- figures and date range as formula values. Report 00000028 in PrintReport: it runs the text of
-- SPExeCommand from its first SELECT, with @FromDate/@ToDate set from the FromDate/ToDate values;
-- the query is the one UsersQuickView lists its grid by. The Report Center reads its sql_query first
-- (the same SELECT) before it takes the SPExeCommand.
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query], [SPExeCommand])
    VALUES ('00000028-0000-0000-0000-000000000000', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Employee Performance', N'Employee Performance', 5, 1, 0, N'time_expense', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT TBL.UserName AS EMPLOYEE, CHrs AS CHARGEABLE, NCHrs AS NONCHARGEABLE, IHrs AS INTERNAL, THrs AS TOTAL, RequiredHrs AS REQUIRED, CASE WHEN RequiredHrs > 0 THEN CHrs / RequiredHrs ELSE 0 END AS EFFICIENCY FROM (SELECT U.user_id, MAX(clc_user_name) AS UserName, SUM(ISNULL(CHrs,0)) AS CHrs, SUM(ISNULL(NCHrs,0)) AS NCHrs, SUM(ISNULL(IHrs,0)) AS IHrs, SUM(ISNULL(CHrs,0)) + SUM(ISNULL(NCHrs,0)) + SUM(ISNULL(IHrs,0)) AS THrs, MAX((datediff(day, -7, @ToDate)/7-datediff(day, -6, @FromDate)/7) * ISNULL(req_hours2, 0) + (datediff(day, -6, @ToDate)/7-datediff(day, -5, @FromDate)/7) * ISNULL(req_hours3, 0) + (datediff(day, -5, @ToDate)/7-datediff(day, -4, @FromDate)/7) * ISNULL(req_hours4, 0) + (datediff(day, -4, @ToDate)/7-datediff(day, -3, @FromDate)/7) * ISNULL(req_hours5, 0) + (datediff(day, -3, @ToDate)/7-datediff(day, -2, @FromDate)/7) * ISNULL(req_hours6, 0) + (datediff(day, -2, @ToDate)/7-datediff(day, -1, @FromDate)/7) * ISNULL(req_hours7, 0) + (datediff(day, -1, @ToDate)/7-datediff(day, 0, @FromDate)/7) * ISNULL(req_hours1, 0)) AS RequiredHrs FROM user_table U INNER JOIN user_hr UH ON U.user_id = UH.user_id LEFT JOIN (SELECT user_id, CASE WHEN charge_status_id = 1 AND project_type_display <> ''Internal'' AND slip_type_id = 1 THEN hours END AS CHrs, CASE WHEN charge_status_id = 0 AND project_type_display <> ''Internal'' AND slip_type_id = 1 THEN hours END AS NCHrs, CASE WHEN project_type_display = ''Internal'' AND slip_type_id = 1 THEN hours END AS IHrs FROM time_expense TE INNER JOIN project P ON TE.project_id = P.project_id WHERE TE.slip_date BETWEEN @FromDate AND @ToDate) TBL ON U.user_id = TBL.user_id WHERE U.status = ''Active'' AND ISNULL(U.is_deleted, 0) <> 1 AND ISNULL(overhead_tag, 0) <> 1 GROUP BY U.user_id) TBL',
    N'DROP PROCEDURE [dbo].[sp_employee_performance] GO CREATE PROCEDURE [dbo].[sp_employee_performance] @FromDate datetime, @ToDate datetime AS SELECT TBL.UserName AS EMPLOYEE, CHrs AS CHARGEABLE, NCHrs AS NONCHARGEABLE, IHrs AS INTERNAL, THrs AS TOTAL, RequiredHrs AS REQUIRED, CASE WHEN RequiredHrs > 0 THEN CHrs / RequiredHrs ELSE 0 END AS EFFICIENCY FROM (SELECT U.user_id, MAX(clc_user_name) AS UserName, SUM(ISNULL(CHrs,0)) AS CHrs, SUM(ISNULL(NCHrs,0)) AS NCHrs, SUM(ISNULL(IHrs,0)) AS IHrs, SUM(ISNULL(CHrs,0)) + SUM(ISNULL(NCHrs,0)) + SUM(ISNULL(IHrs,0)) AS THrs, MAX((datediff(day, -7, @ToDate)/7-datediff(day, -6, @FromDate)/7) * ISNULL(req_hours2, 0) + (datediff(day, -6, @ToDate)/7-datediff(day, -5, @FromDate)/7) * ISNULL(req_hours3, 0) + (datediff(day, -5, @ToDate)/7-datediff(day, -4, @FromDate)/7) * ISNULL(req_hours4, 0) + (datediff(day, -4, @ToDate)/7-datediff(day, -3, @FromDate)/7) * ISNULL(req_hours5, 0) + (datediff(day, -3, @ToDate)/7-datediff(day, -2, @FromDate)/7) * ISNULL(req_hours6, 0) + (datediff(day, -2, @ToDate)/7-datediff(day, -1, @FromDate)/7) * ISNULL(req_hours7, 0) + (datediff(day, -1, @ToDate)/7-datediff(day, 0, @FromDate)/7) * ISNULL(req_hours1, 0)) AS RequiredHrs FROM user_table U INNER JOIN user_hr UH ON U.user_id = UH.user_id LEFT JOIN (SELECT user_id, CASE WHEN charge_status_id = 1 AND project_type_display <> ''Internal'' AND slip_type_id = 1 THEN hours END AS CHrs, CASE WHEN charge_status_id = 0 AND project_type_display <> ''Internal'' AND slip_type_id = 1 THEN hours END AS NCHrs, CASE WHEN project_type_display = ''Internal'' AND slip_type_id = 1 THEN hours END AS IHrs FROM time_expense TE INNER JOIN project P ON TE.project_id = P.project_id WHERE TE.slip_date BETWEEN @FromDate AND @ToDate) TBL ON U.user_id = TBL.user_id WHERE U.status = ''Active'' AND ISNULL(U.is_deleted, 0) <> 1 AND ISNULL(overhead_tag, 0) <> 1 GROUP BY U.user_id) TBL')
-- report: "Time Expense List" and "Invoice List", the lists 001 TEList (Time & Expense > List) and
-- InvoiceList (Billing > Invoice List) print by name, filtering TEID and INVID to the listed slips and
-- invoices.
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('00000078-0000-0000-0000-000000000000', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Time Expense List', N'Time Expense List', 8, 1, 0, N'time_expense', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT LOWER(CAST(TE.time_expense_id AS nvarchar(36))) AS TEID, TE.slip_date AS SLIPDATE, CASE WHEN TE.slip_type_id = 1 THEN ''Time'' ELSE ''Expense'' END AS SLIPTYPE, U.clc_user_name AS EMPLOYEE, P.project_number AS PROJNO, P.project_name AS PROJNAME, TE.clc_display_phasename AS PHASE, TE.clc_display_jobcodename AS JOBCODE, TE.description AS DESCRIPTION, TE.hours AS HOURS, TE.bill_rate AS RATE, TE.total AS TOTAL FROM time_expense TE LEFT JOIN project P ON TE.project_id = P.project_id LEFT JOIN user_table U ON TE.user_id = U.user_id')
INSERT INTO [dbo].[report] ([report_id], [parent_id], [name], [title], [sort_order], [flag_system], [IsCustom], [base_table_name], [ol_client_id], [report_category_id], [sql_query])
    VALUES ('0000001D-0000-0000-0000-000000000000', 'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a01', N'Invoice List', N'Invoice List', 9, 1, 0, N'invoice', 1, N'c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a04',
    N'SELECT LOWER(CAST(I.invoice_id AS nvarchar(36))) AS INVID, I.invoice_number AS INVNO, I.invoice_date AS INVDATE, P.project_number AS PROJNO, P.project_name AS PROJNAME, C.contact_name AS CONNAME, CASE WHEN I.flag_draft = 1 THEN ''Draft'' ELSE ''Final'' END AS STATUS, I.invoice_amount AS INVAMOUNT, ISNULL(I.invoice_paid, 0) AS INVPAID, ISNULL(I.invoice_amount, 0) - ISNULL(I.invoice_paid, 0) AS BALANCE FROM invoice I LEFT JOIN project P ON I.project_id = P.project_id LEFT JOIN contact C ON I.contact_id = C.contact_id')
INSERT INTO [dbo].[security_group_report] ([security_group_report_id], [report_id], [security_group_id], [is_allowed], [ol_client_id])
    SELECT NEWID(), [report_id], '00000001-0000-0000-0000-000000000000', 1, 1 FROM [dbo].[report]
GO
-- pref_document_template: the standard invoice layout "Invoice Type A" (a reserved name in
-- mdlPreference; Invoice.13/14 print <file_name>.rpc from the Reports folder for is_invoice 1).
INSERT INTO [dbo].[pref_document_template] ([pref_document_template_id], [file_name], [file_title], [is_invoice], [ol_client_id], [is_system_folder]) VALUES ('c0a1e5b2-7d4e-4f0a-9a51-3e2b8f6d1a03', N'Invoice Type A', N'Invoice Type A', 1, 1, 0)
GO
-- user_table: the Admin user as frmNewdatabase.fp_updateCompanyTable makes it (it adds its own only
-- when user_table is empty), in the Administrator group and given that group's privileges, reports
-- and home panels the way pref_User_functions.fp_Fill_Security_Group and fp_Fill_Homedetails give
-- a new user theirs.
INSERT INTO [dbo].[user_table] ([user_id], [user_logon], [user_password], [is_active], [status], [is_licensed], [ol_client_id], [security_group_id], [clc_user_name], [initials], [contact_id], [user_hr_id], [user_sync_options_id], [calendar_view], [todo_look_ahead], [web_map_url_id], [time_project_vl_format], [skype_default_option])
    VALUES ('00000001-0000-0000-0000-000000000000', N'Admin', N'Admin', 1, N'Active', 1, 1, '00000001-0000-0000-0000-000000000000', N'Admin', N'A', '00000001-0000-0000-0000-0000000000c1', '00000001-0000-0000-0000-0000000000a1', '00000001-0000-0000-0000-0000000000a2', N'Weekly', 7, '00000001-0000-0000-0000-000000000022', 1, 0)
INSERT INTO [dbo].[user_security_privilege] ([user_security_privilege_id], [security_privilege_id], [is_allowed], [user_id], [ol_client_id])
    SELECT NEWID(), [security_privilege_id], [is_allowed], '00000001-0000-0000-0000-000000000000', 1 FROM [dbo].[security_group_privilege] WHERE [security_group_id] = '00000001-0000-0000-0000-000000000000'
INSERT INTO [dbo].[user_security_report] ([users_security_report_id], [report_id], [user_id], [is_allowed], [ol_client_id])
    SELECT NEWID(), [report_id], '00000001-0000-0000-0000-000000000000', [is_allowed], 1 FROM [dbo].[security_group_report] WHERE [security_group_id] = '00000001-0000-0000-0000-000000000000'
INSERT INTO [dbo].[home] ([home_id], [home_name], [home_master_id], [user_id], [flag_system], [ol_client_id])
    SELECT NEWID(), [form_name], [home_master_id], '00000001-0000-0000-0000-000000000000',
        CASE WHEN [form_name] IN (N'News', N'TimeExpense', N'Appointments', N'ToDo', N'Invoicing', N'Profitability') THEN 1 ELSE 0 END, 1 FROM [dbo].[home_master]
-- The Admin user's name, rates and time-slip defaults (user_hr), sync options, and contact with an
-- address per address tab and its e-mail, as pref_User_functions.InsertUser gives every user: time
-- slips read the cost rate from user_hr, invoices and employee lists join the user's contact.
INSERT INTO [dbo].[user_hr] ([user_hr_id], [user_id], [ol_client_id], [bill_rate], [cost_rate], [dpe_salary], [dse_salary], [req_hours1], [req_hours2], [req_hours3], [req_hours4], [req_hours5], [req_hours6], [req_hours7], [is_te_prefilled], [time_expense_slip_date_option], [time_expense_slip_proj_option], [time_expense_slip_emp_option], [time_expense_slip_type_option])
    VALUES ('00000001-0000-0000-0000-0000000000a1', '00000001-0000-0000-0000-000000000000', 1, 0, 0, 0, 0, 0, 8, 8, 8, 8, 8, 0, 1, N'Current Date', N'Blank', N'Current User', N'Time')
INSERT INTO [dbo].[user_sync_options] ([user_sync_options_id], [user_id], [ol_client_id], [mac_contacts_client], [mac_events_client], [email_signature_type], [sync_emails_flag], [use_sync_flag], [mac_email_client], [pc_client], [flag_attachments_encoded])
    VALUES ('00000001-0000-0000-0000-0000000000a2', '00000001-0000-0000-0000-000000000000', 1, N'AddrBook', N'iCal', N'Text', 1, 1, N'AppleMail', N'Outlook', 1)
INSERT INTO [dbo].[contact] ([contact_id], [contact_name], [ol_client_id], [company_name], [category], [user_id], [account_number], [first_name], [last_name], [name_suffix], [clc_flag_active], [clc_flag_sync], [flag_lock], [clc_contact_name_display], [clc_sync_method], [misc_comments], [misc_keywords], [misc_referred], [misc_assignedto], [create_date], [modify_date], [created_by_id], [modified_by_id], [clc_account_balance], [old_fmp_id], [clc_primary_communication], [clc_retainer_balance])
    VALUES ('00000001-0000-0000-0000-0000000000c1', N'Admin', 1, N'', N'', '00000001-0000-0000-0000-000000000000', N'', N'Admin', N'', N'', 0, 0, 0, N'Admin', N'Outlook', N'', N'', N'', '00000000-0000-0000-0000-000000000000', GETDATE(), GETDATE(), '00000001-0000-0000-0000-000000000000', '00000001-0000-0000-0000-000000000000', 0, NEWID(), N'', 0)
INSERT INTO [dbo].[address] ([address_id], [contact_id], [ol_client_id], [tab_number], [tab_name], [first_name], [last_name], [company_name], [billing_flag], [directory_flag], [sync_flag], [qblinkid], [create_date], [modify_date], [created_by_id], [modified_by_id])
    VALUES ('00000001-0000-0000-0000-0000000000d1', '00000001-0000-0000-0000-0000000000c1', 1, 1, N'Business', N'Admin', N'', N'', 0, 0, 0, N'', GETDATE(), GETDATE(), '00000000-0000-0000-0000-000000000000', '00000000-0000-0000-0000-000000000000')
INSERT INTO [dbo].[address] ([address_id], [contact_id], [ol_client_id], [tab_number], [tab_name], [first_name], [last_name], [company_name], [billing_flag], [directory_flag], [sync_flag], [qblinkid], [create_date], [modify_date], [created_by_id], [modified_by_id])
    VALUES ('00000002-0000-0000-0000-0000000000d1', '00000001-0000-0000-0000-0000000000c1', 1, 2, N'Home', N'Admin', N'', N'', 0, 0, 0, N'', GETDATE(), GETDATE(), '00000000-0000-0000-0000-000000000000', '00000000-0000-0000-0000-000000000000')
INSERT INTO [dbo].[communications] ([communication_id], [ol_Client_ID], [description], [extension], [communication_type_id], [sort_order], [shuffle], [address_id], [contact_id], [system_type_id], [qblinkid])
    VALUES (NEWID(), 1, N'', N'', '00000002-0000-0000-0000-000000000000', 1, 0, '00000001-0000-0000-0000-0000000000d1', '00000001-0000-0000-0000-0000000000c1', 4, N'')
INSERT INTO [dbo].[communications] ([communication_id], [ol_Client_ID], [description], [extension], [communication_type_id], [sort_order], [shuffle], [address_id], [contact_id], [system_type_id], [qblinkid])
    VALUES (NEWID(), 1, N'', N'', '00000002-0000-0000-0000-000000000000', 1, 0, '00000002-0000-0000-0000-0000000000d1', '00000001-0000-0000-0000-0000000000c1', 4, N'')
GO
-- security_group: "Staff", the default workgroup a new user joins (pref_User_functions.InsertUser and
-- the Users pages read the one with is_default), allowed every privilege but the System ones and every
-- report.
INSERT INTO [dbo].[security_group] ([security_group_id], [ol_client_id], [name], [sort_order], [shuffle], [is_default]) VALUES ('00000002-0000-0000-0000-000000000000', 1, N'Staff', 1, 0, 1)
INSERT INTO [dbo].[security_group_privilege] ([security_group_privilege_id], [security_group_id], [security_privilege_id], [is_allowed], [ol_client_id])
    SELECT NEWID(), '00000002-0000-0000-0000-000000000000', [security_privilege_id], CASE WHEN [security_privilege_category_id] = '00000001-0000-0000-0000-000000000000' THEN 0 ELSE 1 END, 1 FROM [dbo].[security_privilege]
INSERT INTO [dbo].[security_group_report] ([security_group_report_id], [report_id], [security_group_id], [is_allowed], [ol_client_id])
    SELECT NEWID(), [report_id], '00000002-0000-0000-0000-000000000000', 1, 1 FROM [dbo].[report]
GO
-- chart, chart_series: the Home-screen charts the Invoicing, AR, Payments, Profitability and
-- Realization pages read by their fixed chart_id. Each page adds its filters by replacing the one WHERE of a series query, on aliases I
-- (invoice) or T (transaction_table) and P (project); Invoicing reads MyMonthName and Amount, AR reads
-- TOTAL from the series labelled Current, 31-60, 61-90 and >90; Payments reads MyMonthName and amount
-- from 'Payments' and 'Retainer Payments' and the months from 'UnionQuery', and its default filter
-- replaces the text "WHERE  T.ol_client_id = 1"; Profitability reads MyRevenue ('Gross') and TOTALCOST
-- ('Cost') and Realization EFFICIENCY ('Charge', 'No Charge'), both with a 'UnionQuery' of the months.
-- Profitability narrows its union's two parts where they read "WHERE  I.ol_client_id = 1 AND" and "WHERE TE.ol_client_id = 1 AND".
INSERT INTO [dbo].[chart] ([chart_id], [chart_name]) VALUES ('DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D', N'Invoiced')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('DE8315BC-0001-4B88-BAF3-D5A51A4C8D3D', N'SELECT CONVERT(varchar(2), MONTH(I.invoice_date)) + ''/'' + CONVERT(varchar(4), YEAR(I.invoice_date)) AS MyMonthName, SUM(I.invoice_amount) AS Amount FROM invoice I INNER JOIN project P ON P.project_id = I.project_id WHERE I.flag_finalized = 1 GROUP BY YEAR(I.invoice_date), MONTH(I.invoice_date) ORDER BY YEAR(I.invoice_date), MONTH(I.invoice_date)', N'Invoices', 'DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D')
INSERT INTO [dbo].[chart] ([chart_id], [chart_name]) VALUES ('3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', N'Accounts Receivable')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('3B3B98B5-0001-40C0-8699-CFB5E29BA0A7', N'SELECT ISNULL(SUM(I.invoice_amount - ISNULL(I.invoice_paid, 0)), 0) AS TOTAL FROM invoice I INNER JOIN project P ON P.project_id = I.project_id WHERE I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) <= 30', N'Current', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('3B3B98B5-0002-40C0-8699-CFB5E29BA0A7', N'SELECT ISNULL(SUM(I.invoice_amount - ISNULL(I.invoice_paid, 0)), 0) AS TOTAL FROM invoice I INNER JOIN project P ON P.project_id = I.project_id WHERE I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) BETWEEN 31 AND 60', N'31-60', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('3B3B98B5-0003-40C0-8699-CFB5E29BA0A7', N'SELECT ISNULL(SUM(I.invoice_amount - ISNULL(I.invoice_paid, 0)), 0) AS TOTAL FROM invoice I INNER JOIN project P ON P.project_id = I.project_id WHERE I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) BETWEEN 61 AND 90', N'61-90', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('3B3B98B5-0004-40C0-8699-CFB5E29BA0A7', N'SELECT ISNULL(SUM(I.invoice_amount - ISNULL(I.invoice_paid, 0)), 0) AS TOTAL FROM invoice I INNER JOIN project P ON P.project_id = I.project_id WHERE I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) > 90', N'>90', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7')
INSERT INTO [dbo].[chart] ([chart_id], [chart_name]) VALUES ('C369D719-AC6D-4004-96A3-5DE1B76E67B6', N'Payments')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('C369D719-0001-40C0-8699-CFB5E29BA0A7', N'SELECT CONVERT(varchar(2), MONTH(T.transaction_date)) + ''/'' + CONVERT(varchar(4), YEAR(T.transaction_date)) AS MyMonthName, SUM(T.amount) AS amount FROM transaction_table T INNER JOIN project P ON P.project_id = T.project_id WHERE  T.ol_client_id = 1 AND T.flag_payment = 1 GROUP BY YEAR(T.transaction_date), MONTH(T.transaction_date)', N'Payments', 'C369D719-AC6D-4004-96A3-5DE1B76E67B6')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('C369D719-0002-40C0-8699-CFB5E29BA0A7', N'SELECT CONVERT(varchar(2), MONTH(T.transaction_date)) + ''/'' + CONVERT(varchar(4), YEAR(T.transaction_date)) AS MyMonthName, SUM(T.amount) AS amount FROM transaction_table T INNER JOIN project P ON P.project_id = T.project_id WHERE  T.ol_client_id = 1 AND T.flag_retainer = 1 AND T.flag_payment_to_retainer = 1 GROUP BY YEAR(T.transaction_date), MONTH(T.transaction_date)', N'Retainer Payments', 'C369D719-AC6D-4004-96A3-5DE1B76E67B6')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('C369D719-0003-40C0-8699-CFB5E29BA0A7', N'SELECT DISTINCT CONVERT(varchar(2), MONTH(T.transaction_date)) + ''/'' + CONVERT(varchar(4), YEAR(T.transaction_date)) AS MyMonthName, YEAR(T.transaction_date) AS Y, MONTH(T.transaction_date) AS M FROM transaction_table T INNER JOIN project P ON P.project_id = T.project_id WHERE  T.ol_client_id = 1 AND (T.flag_payment = 1 OR (T.flag_retainer = 1 AND T.flag_payment_to_retainer = 1)) ORDER BY Y, M', N'UnionQuery', 'C369D719-AC6D-4004-96A3-5DE1B76E67B6')
INSERT INTO [dbo].[chart] ([chart_id], [chart_name]) VALUES ('969EA518-5D3C-4FC1-AAF7-629D435A1206', N'Profitability')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('969EA518-0001-4FC1-AAF7-629D435A1206', N'SELECT CONVERT(varchar(2), MONTH(I.invoice_date)) + ''/'' + CONVERT(varchar(4), YEAR(I.invoice_date)) AS MyMonthName, SUM(I.invoice_amount) AS MyRevenue FROM invoice I INNER JOIN project P ON P.project_id = I.project_id WHERE I.flag_finalized = 1 GROUP BY YEAR(I.invoice_date), MONTH(I.invoice_date)', N'Gross', '969EA518-5D3C-4FC1-AAF7-629D435A1206')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('969EA518-0002-4FC1-AAF7-629D435A1206', N'SELECT CONVERT(varchar(2), MONTH(TE.slip_date)) + ''/'' + CONVERT(varchar(4), YEAR(TE.slip_date)) AS MyMonthName, SUM(CASE WHEN TE.slip_type_id = 1 THEN ISNULL(TE.hours, 0) * ISNULL(TE.cost_rate, 0) ELSE ISNULL(TE.total, 0) END) AS TOTALCOST FROM time_expense TE INNER JOIN project P ON P.project_id = TE.project_id WHERE TE.ol_client_id = 1 GROUP BY YEAR(TE.slip_date), MONTH(TE.slip_date)', N'Cost', '969EA518-5D3C-4FC1-AAF7-629D435A1206')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('969EA518-0003-4FC1-AAF7-629D435A1206', N'SELECT CONVERT(varchar(2), MONTH(I.invoice_date)) + ''/'' + CONVERT(varchar(4), YEAR(I.invoice_date)) AS MyMonthName FROM invoice I INNER JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 UNION SELECT CONVERT(varchar(2), MONTH(TE.slip_date)) + ''/'' + CONVERT(varchar(4), YEAR(TE.slip_date)) AS MyMonthName FROM time_expense TE INNER JOIN project P ON P.project_id = TE.project_id WHERE TE.ol_client_id = 1 AND TE.slip_date IS NOT NULL', N'UnionQuery', '969EA518-5D3C-4FC1-AAF7-629D435A1206')
INSERT INTO [dbo].[chart] ([chart_id], [chart_name]) VALUES ('1987C174-A270-481B-851C-950A984BC779', N'Realization')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('1987C174-0001-481B-851C-950A984BC779', N'SELECT CONVERT(varchar(2), MONTH(TE.slip_date)) + ''/'' + CONVERT(varchar(4), YEAR(TE.slip_date)) AS MyMonthName, ROUND(100.0 * SUM(CASE WHEN TE.charge_status_id = 1 THEN TE.hours ELSE 0 END) / SUM(TE.hours), 0) AS EFFICIENCY FROM time_expense TE INNER JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND TE.hours > 0 GROUP BY YEAR(TE.slip_date), MONTH(TE.slip_date)', N'Charge', '1987C174-A270-481B-851C-950A984BC779')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('1987C174-0002-481B-851C-950A984BC779', N'SELECT CONVERT(varchar(2), MONTH(TE.slip_date)) + ''/'' + CONVERT(varchar(4), YEAR(TE.slip_date)) AS MyMonthName, ROUND(100.0 * SUM(CASE WHEN TE.charge_status_id = 1 THEN 0 ELSE TE.hours END) / SUM(TE.hours), 0) AS EFFICIENCY FROM time_expense TE INNER JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND TE.hours > 0 GROUP BY YEAR(TE.slip_date), MONTH(TE.slip_date)', N'No Charge', '1987C174-A270-481B-851C-950A984BC779')
INSERT INTO [dbo].[chart_series] ([series_id], [series_sql_query], [series_label], [chart_id]) VALUES ('1987C174-0003-481B-851C-950A984BC779', N'SELECT DISTINCT CONVERT(varchar(2), MONTH(TE.slip_date)) + ''/'' + CONVERT(varchar(4), YEAR(TE.slip_date)) AS MyMonthName, YEAR(TE.slip_date) AS Y, MONTH(TE.slip_date) AS M FROM time_expense TE INNER JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND TE.hours > 0 ORDER BY Y, M', N'UnionQuery', '1987C174-A270-481B-851C-950A984BC779')
GO
