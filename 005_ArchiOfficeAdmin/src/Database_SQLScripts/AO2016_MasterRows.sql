-- Master rows for a new data file, run after AO2016_CreateTables.sql, batch by batch like it.
-- The rows the code names by fixed id, reads as the firm's single settings row or needs for a job on a
-- fresh database; the rest of the master data file cannot be read on this machine. minor_version 56 is the last schema
-- patch the create-tables script already holds, so DeployDatabaseChanges runs none of them.
INSERT INTO [ol_client] ([id], [ol_client_id], [company_name], [eo_version], [major_version], [minor_version], [flag_secure_login]) VALUES ('5A0C3B1E-7D2F-4C61-9E48-2B7F0D6A1C93', 1, N'', 0, 2016, 56, 0)
GO
INSERT INTO [user_table] ([user_id], [user_logon], [user_password], [clc_user_name], [security_group_id], [is_active], [status], [is_licensed], [ol_client_id], [contact_id], [user_hr_id], [user_sync_options_id], [calendar_view], [todo_look_ahead], [time_project_vl_format], [skype_default_option], [flag_maintain_state], [modify_date]) VALUES ('C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', 'Admin', 'Admin', N'Admin', '00000001-0000-0000-0000-000000000000', 1, 'Active', 1, 1, 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A16', 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A17', 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A18', 'Weekly', 7, 1, 0, 1, GETDATE())
GO
INSERT INTO [security_group] ([security_group_id], [name], [is_default], [ol_client_id], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000000', N'Administrators', 0, 1, 1)
GO
INSERT INTO [security_group] ([security_group_id], [name], [is_default], [ol_client_id], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000000', N'Standard Users', 1, 1, 2)
GO
INSERT INTO [security_group] ([security_group_id], [name], [is_default], [ol_client_id], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000000', N'Limited Users', 0, 1, 3)
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000001-0000-0000-0000-000000000000', N'System')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000002-0000-0000-0000-000000000000', N'Contacts')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000003-0000-0000-0000-000000000000', N'Documents')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000004-0000-0000-0000-000000000000', N'Calendar')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000005-0000-0000-0000-000000000000', N'Notes')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000006-0000-0000-0000-000000000000', N'Projects')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000007-0000-0000-0000-000000000000', N'Project Tasks')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000008-0000-0000-0000-000000000000', N'Billing & Payments')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('00000009-0000-0000-0000-000000000000', N'Reports')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000A-0000-0000-0000-000000000000', N'Time & Expense')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000B-0000-0000-0000-000000000000', N'RFIs')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000C-0000-0000-0000-000000000000', N'Submittals')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000D-0000-0000-0000-000000000000', N'Drawings')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000E-0000-0000-0000-000000000000', N'Charts')
GO
INSERT INTO [security_privilege_category] ([security_privilege_category_id], [name]) VALUES ('0000000F-0000-0000-0000-000000000000', N'Preferances')
GO
INSERT INTO [event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000001-0000-0000-0000-000000000000', N'Milestone', 1)
GO
INSERT INTO [event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000000', N'To Do', 2)
GO
INSERT INTO [event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000003-0000-0000-0000-000000000000', N'Appointment', 3)
GO
INSERT INTO [event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000004-0000-0000-0000-000000000000', N'Submittal', 4)
GO
INSERT INTO [event_type] ([event_type_id], [name], [sort_order]) VALUES ('00000005-0000-0000-0000-000000000000', N'RFI', 5)
GO
INSERT INTO [pref_project_types] ([pref_project_types_id], [description], [ol_client_id]) VALUES ('00000001-0000-0000-0000-000000000000', N'Billable', 1)
GO
INSERT INTO [pref_project_types] ([pref_project_types_id], [description], [ol_client_id]) VALUES ('00000002-0000-0000-0000-000000000000', N'RFP', 1)
GO
-- The document types: the folder type the code names by id and by the name Folder, EMail (mails and the documents
-- tab's e-mail filter), Image (photos and thumbnails), and one for the other files the code tells apart (report
-- exports, downloads). gf_GetDocType finds a file's type by its extension in ext_pc / ext_mac; the pages show
-- clc_image_scaled as its icon (under AO_Images, as the code's own icon paths).
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('00000016-0000-0000-0000-000000000000', N'Folder', NULL, NULL, N'../AO_Images/Folder.gif')
GO
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('D0C57E00-0000-4000-8000-000000000001', N'EMail', N'eml', N'eml', N'../AO_Images/EMail.jpg')
GO
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('D0C57E00-0000-4000-8000-000000000002', N'Image', N'png jpg jpeg bmp gif tif tiff psd', N'png jpg jpeg bmp gif tif tiff psd', N'../AO_Images/Image.gif')
GO
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('D0C57E00-0000-4000-8000-000000000003', N'PDF', N'pdf', N'pdf', N'../AO_Images/PDF.gif')
GO
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('D0C57E00-0000-4000-8000-000000000004', N'Word', N'doc rtf', N'doc rtf', N'../AO_Images/Word.gif')
GO
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('D0C57E00-0000-4000-8000-000000000005', N'Excel', N'xls csv', N'xls csv', N'../AO_Images/Excel.gif')
GO
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('D0C57E00-0000-4000-8000-000000000006', N'Text', N'txt', N'txt', N'../AO_Images/Text.gif')
GO
INSERT INTO [pref_document_type] ([pref_document_type_id], [ext_type], [ext_pc], [ext_mac], [clc_image_scaled]) VALUES ('D0C57E00-0000-4000-8000-000000000007', N'HTML', N'htm html', N'htm html', N'../AO_Images/HTML.gif')
GO
-- The communication types: one for each system type the code reads by number (1 phone, 2 fax, 3 web page, 4 e-mail,
-- 6 mobile: the contact exports, merge fields and address-book sync), with the icon item_image names in
-- pref_communication_types.Image_Type_Vale (EmailBLL finds a user's e-mail address by item_image 2).
INSERT INTO [pref_communication_types] ([communication_type_id], [description], [system_type_id], [item_image], [is_system_type], [addflag], [ol_client_id], [sort_order]) VALUES ('00000002-0000-0000-0000-000000000000', N'E-mail', 4, 2, 1, 1, 1, 1)
GO
INSERT INTO [pref_communication_types] ([communication_type_id], [description], [system_type_id], [item_image], [is_system_type], [addflag], [ol_client_id], [sort_order]) VALUES ('C0DE7E00-0000-4000-8000-000000000001', N'Phone', 1, 10, 1, 0, 1, 2)
GO
INSERT INTO [pref_communication_types] ([communication_type_id], [description], [system_type_id], [item_image], [is_system_type], [addflag], [ol_client_id], [sort_order]) VALUES ('C0DE7E00-0000-4000-8000-000000000002', N'Mobile', 6, 7, 1, 0, 1, 3)
GO
INSERT INTO [pref_communication_types] ([communication_type_id], [description], [system_type_id], [item_image], [is_system_type], [addflag], [ol_client_id], [sort_order]) VALUES ('C0DE7E00-0000-4000-8000-000000000003', N'Fax', 2, 4, 1, 0, 1, 4)
GO
INSERT INTO [pref_communication_types] ([communication_type_id], [description], [system_type_id], [item_image], [is_system_type], [addflag], [ol_client_id], [sort_order]) VALUES ('C0DE7E00-0000-4000-8000-000000000004', N'Web', 3, 12, 1, 0, 1, 5)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (3, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (4, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (5, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (6, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (7, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (11, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (12, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (14, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (15, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (16, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (17, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (19, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (20, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (21, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (22, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (23, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (24, 1, NULL)
GO
INSERT INTO [value_lists] ([vl_id], [ol_client_id], [description]) VALUES (27, 1, 'RFI Status')
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('E3B0A6C2-1F4D-4B7A-9C58-0D2E6F8A4B11', 1, 'Open', 1, 27)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('E3B0A6C2-1F4D-4B7A-9C58-0D2E6F8A4B12', 2, 'Closed', 1, 27)
GO
-- the phone number format the system formats page restores as its default
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('5A7C1E93-2B64-4D08-8F31-9C2E7A4B6D21', 1, '(###) ###-####', 1, 21)
GO
-- the address tabs (list 19) each new user's contact gets: Work (it takes the firm's address; synced contacts' default) and Home
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [addflag], [ol_client_id], [vl_id]) VALUES ('1A9D3F60-5B27-4E81-A4C3-7D2E9B0F1A01', 1, 'Work', 1, 1, 19)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [addflag], [ol_client_id], [vl_id]) VALUES ('1A9D3F60-5B27-4E81-A4C3-7D2E9B0F1A02', 2, 'Home', 0, 1, 19)
GO
-- the milestones a billable project's General tab offers (no page of the program makes them)
INSERT INTO [pref_milestones] ([pref_milestone_id], [pref_project_types_id], [description], [add_flag], [sort_order], [ol_client_id]) VALUES ('2C7E1B94-3D58-4A06-9F21-6B8D0E4C7A01', '00000001-0000-0000-0000-000000000000', N'Schematic Design', 1, 1, 1)
GO
INSERT INTO [pref_milestones] ([pref_milestone_id], [pref_project_types_id], [description], [add_flag], [sort_order], [ol_client_id]) VALUES ('2C7E1B94-3D58-4A06-9F21-6B8D0E4C7A02', '00000001-0000-0000-0000-000000000000', N'Design Development', 1, 2, 1)
GO
INSERT INTO [pref_milestones] ([pref_milestone_id], [pref_project_types_id], [description], [add_flag], [sort_order], [ol_client_id]) VALUES ('2C7E1B94-3D58-4A06-9F21-6B8D0E4C7A03', '00000001-0000-0000-0000-000000000000', N'Construction Documents', 1, 3, 1)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('6B2E9D41-7C3A-4F58-9E12-0A4D8C6F2B01', 1, '15', 1, 6)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('6B2E9D41-7C3A-4F58-9E12-0A4D8C6F2B02', 2, '30', 1, 6)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('6B2E9D41-7C3A-4F58-9E12-0A4D8C6F2B03', 3, '60', 1, 6)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('0003D61B-0000-0000-0000-000000000000', 1, 'Pending', 1, 17)
GO
-- the drawing statuses (list 14) a project's drawings take on its Logs tab and drawing window
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('D7A1B2C3-0000-4000-8000-000000000001', 1, 'Preliminary', 1, 14)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('D7A1B2C3-0000-4000-8000-000000000002', 2, 'Issued', 1, 14)
GO
INSERT INTO [value_lists_values] ([vl_values_id], [sort_order], [description], [ol_client_id], [vl_id]) VALUES ('D7A1B2C3-0000-4000-8000-000000000003', 3, 'Superseded', 1, 14)
GO
INSERT INTO [chart] ([chart_id], [chart_name]) VALUES ('1987C174-A270-481B-851C-950A984BC779', N'Realisation')
GO
INSERT INTO [chart] ([chart_id], [chart_name]) VALUES ('281CD783-2A42-4F31-ADAB-7F29CC6C61CA', N'Time & Expense')
GO
INSERT INTO [chart] ([chart_id], [chart_name]) VALUES ('3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', N'Accounts Receivable')
GO
INSERT INTO [chart] ([chart_id], [chart_name]) VALUES ('8F517A2F-664D-493F-8126-39B14DEEB9BE', N'Human Resources')
GO
INSERT INTO [chart] ([chart_id], [chart_name]) VALUES ('969EA518-5D3C-4FC1-AAF7-629D435A1206', N'Profitability')
GO
INSERT INTO [chart] ([chart_id], [chart_name]) VALUES ('DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D', N'Invoicing')
GO
INSERT INTO [chart] ([chart_id], [chart_name]) VALUES ('C369D719-AC6D-4004-96A3-5DE1B76E67B6', N'Payments')
GO
-- Each chart page's series: month (yyyy-mm) and amount columns by the labels and aliases the page reads; the page
-- puts its filters in front of each WHERE. Slips by charge status and project kind, finalized invoices, payments.
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000001', 'DE8315BC-5331-4B88-BAF3-D5A51A4C8D3D', N'Invoices', N'SELECT CONVERT(char(7), I.invoice_date, 120) AS MyMonthName, SUM(I.invoice_amount) AS Amount FROM invoice I LEFT JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 GROUP BY CONVERT(char(7), I.invoice_date, 120) ORDER BY MyMonthName')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000002', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', N'Current', N'SELECT ISNULL(SUM(I.invoice_remaining), 0) AS TOTAL FROM invoice I LEFT JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) <= 30')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000003', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', N'31-60', N'SELECT ISNULL(SUM(I.invoice_remaining), 0) AS TOTAL FROM invoice I LEFT JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) BETWEEN 31 AND 60')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000004', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', N'61-90', N'SELECT ISNULL(SUM(I.invoice_remaining), 0) AS TOTAL FROM invoice I LEFT JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) BETWEEN 61 AND 90')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000005', '3B3B98B5-875A-40C0-8699-CFB5E29BA0A7', N'>90', N'SELECT ISNULL(SUM(I.invoice_remaining), 0) AS TOTAL FROM invoice I LEFT JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 AND DATEDIFF(day, I.invoice_date, GETDATE()) > 90')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000006', '8F517A2F-664D-493F-8126-39B14DEEB9BE', N'UnionQuery', N'SELECT DISTINCT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 ORDER BY MyMonthName')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000007', '8F517A2F-664D-493F-8126-39B14DEEB9BE', N'Charge', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.hours), 0) AS Hours FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND P.flag_billable = 1 AND TE.charge_status_id IN (1, -1) GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000008', '8F517A2F-664D-493F-8126-39B14DEEB9BE', N'No Charge', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.hours), 0) AS Hours FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND P.flag_billable = 1 AND TE.charge_status_id = 0 GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000009', '8F517A2F-664D-493F-8126-39B14DEEB9BE', N'Internal', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.hours), 0) AS FEES FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND (P.flag_internal = 1 OR P.flag_rfp = 1) GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000010', '281CD783-2A42-4F31-ADAB-7F29CC6C61CA', N'UnionQuery', N'SELECT DISTINCT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 ORDER BY MyMonthName')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000011', '281CD783-2A42-4F31-ADAB-7F29CC6C61CA', N'Charge', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.total), 0) AS FEES FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND P.flag_billable = 1 AND TE.charge_status_id IN (1, -1) GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000012', '281CD783-2A42-4F31-ADAB-7F29CC6C61CA', N'No Charge', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.total), 0) AS FEES FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND P.flag_billable = 1 AND TE.charge_status_id = 0 GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000013', '281CD783-2A42-4F31-ADAB-7F29CC6C61CA', N'Internal', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.total), 0) AS FEES FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND (P.flag_internal = 1 OR P.flag_rfp = 1) GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000014', '281CD783-2A42-4F31-ADAB-7F29CC6C61CA', N'Reimb. - Expenses', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.total), 0) AS FEES FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 2 AND ISNULL(TE.flag_reimbursable, 0) = 0 GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000015', '281CD783-2A42-4F31-ADAB-7F29CC6C61CA', N'Non-Reimb. - Expenses', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.total), 0) AS FEES FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 2 AND TE.flag_reimbursable = 1 GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000016', '1987C174-A270-481B-851C-950A984BC779', N'UnionQuery', N'SELECT DISTINCT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND TE.hours > 0 ORDER BY MyMonthName')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000017', '1987C174-A270-481B-851C-950A984BC779', N'Charge', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ROUND(SUM(CASE WHEN P.flag_billable = 1 AND TE.charge_status_id IN (1, -1) THEN TE.hours ELSE 0 END) * 100 / SUM(TE.hours), 2) AS EFFICIENCY FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND TE.hours > 0 GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000018', '1987C174-A270-481B-851C-950A984BC779', N'No Charge', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ROUND(SUM(CASE WHEN P.flag_billable = 1 AND TE.charge_status_id = 0 THEN TE.hours ELSE 0 END) * 100 / SUM(TE.hours), 2) AS EFFICIENCY FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE  TE.ol_client_id = 1 AND TE.slip_type_id = 1 AND TE.hours > 0 GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000019', '969EA518-5D3C-4FC1-AAF7-629D435A1206', N'UnionQuery', N'SELECT CONVERT(char(7), I.invoice_date, 120) AS MyMonthName FROM invoice I LEFT JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 UNION SELECT CONVERT(char(7), TE.slip_date, 120) FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE TE.ol_client_id = 1 AND (TE.slip_type_id = 1 OR TE.slip_type_id = 2 AND TE.flag_reimbursable = 1) ORDER BY MyMonthName')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000020', '969EA518-5D3C-4FC1-AAF7-629D435A1206', N'Gross', N'SELECT CONVERT(char(7), I.invoice_date, 120) AS MyMonthName, ISNULL(SUM(I.invoice_amount), 0) AS MyRevenue FROM invoice I LEFT JOIN project P ON P.project_id = I.project_id WHERE  I.ol_client_id = 1 AND I.flag_finalized = 1 GROUP BY CONVERT(char(7), I.invoice_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000021', '969EA518-5D3C-4FC1-AAF7-629D435A1206', N'Cost', N'SELECT CONVERT(char(7), TE.slip_date, 120) AS MyMonthName, ISNULL(SUM(TE.cost_rate * TE.hours), 0) AS TOTALCOST FROM time_expense TE LEFT JOIN project P ON P.project_id = TE.project_id WHERE TE.ol_client_id = 1 AND (TE.slip_type_id = 1 OR TE.slip_type_id = 2 AND TE.flag_reimbursable = 1) GROUP BY CONVERT(char(7), TE.slip_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000022', 'C369D719-AC6D-4004-96A3-5DE1B76E67B6', N'UnionQuery', N'SELECT DISTINCT CONVERT(char(7), T.transaction_date, 120) AS MyMonthName FROM transaction_table T LEFT JOIN project P ON P.project_id = T.project_id WHERE  T.ol_client_id = 1 AND (T.flag_payment = 1 OR T.flag_retainer = 1 AND ISNULL(T.flag_payment_from_retainer, 0) = 0) ORDER BY MyMonthName')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000023', 'C369D719-AC6D-4004-96A3-5DE1B76E67B6', N'Payments', N'SELECT CONVERT(char(7), T.transaction_date, 120) AS MyMonthName, ISNULL(SUM(T.amount), 0) AS amount FROM transaction_table T LEFT JOIN project P ON P.project_id = T.project_id WHERE  T.ol_client_id = 1 AND T.flag_payment = 1 GROUP BY CONVERT(char(7), T.transaction_date, 120)')
GO
INSERT INTO [chart_series] ([series_id], [chart_id], [series_label], [series_sql_query]) VALUES ('5E41E500-0000-4000-8000-000000000024', 'C369D719-AC6D-4004-96A3-5DE1B76E67B6', N'Retainer Payments', N'SELECT CONVERT(char(7), T.transaction_date, 120) AS MyMonthName, ISNULL(SUM(T.amount), 0) AS amount FROM transaction_table T LEFT JOIN project P ON P.project_id = T.project_id WHERE  T.ol_client_id = 1 AND T.flag_retainer = 1 AND ISNULL(T.flag_payment_from_retainer, 0) = 0 GROUP BY CONVERT(char(7), T.transaction_date, 120)')
GO
INSERT INTO [home_master] ([home_master_id], [form_name], [description]) VALUES ('7B2E4D10-0000-4000-8000-000000000001', N'Dashboard', N'Dashboard')
GO
INSERT INTO [home_master] ([home_master_id], [form_name], [description]) VALUES ('7B2E4D10-0000-4000-8000-000000000002', N'News', N'News')
GO
INSERT INTO [home_master] ([home_master_id], [form_name], [description]) VALUES ('7B2E4D10-0000-4000-8000-000000000003', N'TimeExpense', N'TimeExpense')
GO
INSERT INTO [home_master] ([home_master_id], [form_name], [description]) VALUES ('7B2E4D10-0000-4000-8000-000000000004', N'Appointments', N'Appointments')
GO
INSERT INTO [home_master] ([home_master_id], [form_name], [description]) VALUES ('7B2E4D10-0000-4000-8000-000000000005', N'ToDo', N'ToDo')
GO
INSERT INTO [home_master] ([home_master_id], [form_name], [description]) VALUES ('7B2E4D10-0000-4000-8000-000000000006', N'Invoicing', N'Invoicing')
GO
INSERT INTO [home_master] ([home_master_id], [form_name], [description]) VALUES ('7B2E4D10-0000-4000-8000-000000000007', N'Profitability', N'Profitability')
GO
INSERT INTO [preferences_locale] ([preferences_locale_id], [ol_client_id], [currency_locale], [date_format], [time_format], [contact_name_display_format], [user_name_display_format], [flag_use_no_phone_format], [flag_show_currency_to_right]) VALUES ('2D8F6A31-5C47-4E29-B0D3-8A1F7C6E5B24', 1, 'en-US', 'MM/dd/yyyy', 'hh:mm tt', N'{firstname} {lastname}', N'{firstname} {lastname}', 1, 0)
GO
-- the next project and RFP numbers the dashboard's New gives, and the next invoice number (with the default invoice template)
INSERT INTO [preferences] ([pref_id], [ol_client_id], [preferences_locale_id], [project_number], [rfp_number]) VALUES ('6F1C9E47-2A83-4D5B-9E06-C4B7A2D81F35', 1, '2D8F6A31-5C47-4E29-B0D3-8A1F7C6E5B24', '1000', 'RFP-1000')
GO
INSERT INTO [invoice_defaults] ([invoice_defaults_id], [ol_client_id], [flag_show_header_footer], [invoice_balance_due], [invoice_number], [invoice_report]) VALUES ('9A4D2C68-E1B5-4F73-8A20-5D6C3B9E0F47', 1, 0, 0, '1000', '1E7A0C00-0000-4000-8000-00000000000A')
GO
-- The invoice templates: one for each invoice layout of the report centre (Reports/<file_name>.rpc; a detailed draft
-- takes the layout's Detailed one), listed by the billing options' template list.
INSERT INTO [pref_document_template] ([pref_document_template_id], [file_title], [file_name], [is_invoice], [sort_order], [ol_client_id]) VALUES ('1E7A0C00-0000-4000-8000-00000000000A', N'Invoice Type A', N'Invoice Type A', 1, 1, 1)
GO
INSERT INTO [pref_document_template] ([pref_document_template_id], [file_title], [file_name], [is_invoice], [sort_order], [ol_client_id]) VALUES ('1E7A0C00-0000-4000-8000-00000000000B', N'Invoice Type B', N'Invoice Type B', 1, 2, 1)
GO
-- Admin as the users page makes a user (pref_User_functions.InsertUser): his HR row with the new user's defaults,
-- sync options, his contact with an address on each tab and an e-mail on each address, and his home items.
INSERT INTO [user_hr] ([user_hr_id], [user_id], [ol_client_id], [bill_rate], [cost_rate], [dpe_salary], [dse_salary], [is_te_prefilled], [req_hours1], [req_hours2], [req_hours3], [req_hours4], [req_hours5], [req_hours6], [req_hours7], [time_expense_slip_date_option], [time_expense_slip_emp_option], [time_expense_slip_proj_option], [time_expense_slip_type_option]) VALUES ('C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A17', 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', 1, 0, 0, 0, 0, 1, 0, 8, 8, 8, 8, 8, 0, 'Current Date', 'Current User', 'Blank', 'Time')
GO
INSERT INTO [user_sync_options] ([user_sync_options_id], [user_id], [ol_client_id], [email_signature_type], [flag_attachments_encoded], [mac_contacts_client], [mac_email_client], [mac_events_client], [pc_client], [sync_emails_flag], [use_sync_flag]) VALUES ('C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A18', 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', 1, 'Text', 1, 'AddrBook', 'AppleMail', 'iCal', 'Outlook', 1, 1)
GO
INSERT INTO [contact] ([contact_id], [user_id], [contact_name], [first_name], [last_name], [clc_contact_name_display], [company_name], [category], [account_number], [name_suffix], [clc_sync_method], [misc_comments], [misc_keywords], [misc_referred], [misc_assignedto], [create_date], [modify_date], [created_by_id], [modified_by_id], [clc_account_balance], [old_fmp_id], [clc_primary_communication], [clc_retainer_balance], [ol_client_id]) VALUES ('C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A16', 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', N'Admin', N'Admin', N'', N'Admin', N'', N'', N'', N'', N'Outlook', N'', N'', N'', '00000000-0000-0000-0000-000000000000', GETDATE(), GETDATE(), 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', 0, NEWID(), N'', 0, 1)
GO
INSERT INTO [address] ([address_id], [contact_id], [tab_number], [tab_name], [salutation], [first_name], [middle_initial], [last_name], [company_name], [address1], [address2], [city], [state], [zip], [country], [billing_flag], [directory_flag], [mailing_flag], [sync_flag], [modify_date], [ol_client_id]) SELECT NEWID(), 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A16', [sort_order], [description], N'', N'Admin', N'', N'', N'', N'', N'', N'', N'', N'', N'', 0, 0, 0, 0, GETDATE(), 1 FROM [value_lists_values] WHERE [vl_id] = 19
GO
INSERT INTO [communications] ([communication_id], [contact_id], [address_id], [communication_type_id], [system_type_id], [description], [extension], [sort_order], [shuffle], [qblinkid], [ol_client_id]) SELECT NEWID(), [address].[contact_id], [address].[address_id], [communication_type_id], [system_type_id], N'', N'', [sort_order], 0, N'', 1 FROM [address] CROSS JOIN [pref_communication_types] WHERE [address].[contact_id] = 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A16' AND [addflag] <> 0
GO
INSERT INTO [home] ([home_id], [user_id], [home_master_id], [home_name], [flag_system], [ol_client_id]) SELECT NEWID(), 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', [home_master_id], [form_name], CASE WHEN [form_name] IN ('News', 'TimeExpense', 'Appointments', 'ToDo', 'Invoicing', 'Profitability') THEN 1 ELSE 0 END, 1 FROM [home_master]
GO
-- Security privileges: one row for each privilege code the Security enums name, in its category;
-- every security group and every user is allowed each, as DeployDatabaseChanges adds a new privilege.
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Access billing', N'access_billing')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Create invoice', N'create_invoice')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Create nonapproved', N'create_nonapproved')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Create transaction', N'create_transaction')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Delete invoice', N'delete_invoice')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Delete transaction', N'delete_transaction')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Edit invoice', N'edit_invoice')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Edit transaction', N'edit_transaction')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Print invoice', N'print_invoice')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'Print transaction', N'print_transaction')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'View invoice', N'view_invoice')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000008-0000-0000-0000-000000000000', N'View transaction', N'view_transaction')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Assign users', N'assign_users')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Delete all', N'delete_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Delete contacts', N'delete_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Delete docs', N'delete_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Edit', N'edit')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Edit all', N'edit_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'Show', N'show')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'View', N'view')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000004-0000-0000-0000-000000000000', N'View all', N'view_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000002-0000-0000-0000-000000000000', N'Access invoices', N'access_invoices')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000002-0000-0000-0000-000000000000', N'Access transactions', N'access_transactions')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000002-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000002-0000-0000-0000-000000000000', N'Delete all', N'delete_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000002-0000-0000-0000-000000000000', N'Lock', N'lock')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000003-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000003-0000-0000-0000-000000000000', N'Link files', N'link_files')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000003-0000-0000-0000-000000000000', N'Restricted', N'restricted')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000003-0000-0000-0000-000000000000', N'Secure', N'secure')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000003-0000-0000-0000-000000000000', N'Show', N'show')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Assign contacts', N'assign_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Assign docs', N'assign_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Create', N'create')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Delete all', N'delete_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Delete contacts', N'delete_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Delete docs', N'delete_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Edit', N'edit')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Edit all', N'edit_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'Show', N'show')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'View', N'view')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000D-0000-0000-0000-000000000000', N'View all', N'view_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Assign contacts', N'assign_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Assign docs', N'assign_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Create', N'create')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Delete all', N'delete_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Delete contacts', N'delete_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Delete docs', N'delete_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Edit', N'edit')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Edit all', N'edit_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'Show', N'show')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'View', N'view')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000005-0000-0000-0000-000000000000', N'View all', N'view_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000007-0000-0000-0000-000000000000', N'Complete', N'complete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000007-0000-0000-0000-000000000000', N'Create', N'create')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000007-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000007-0000-0000-0000-000000000000', N'Edit', N'edit')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000007-0000-0000-0000-000000000000', N'Edit team', N'edit_team')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Assign contacts', N'assign_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Assign docs', N'assign_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Create', N'create')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Delete all', N'delete_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Delete contacts', N'delete_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Delete docs', N'delete_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Edit', N'edit')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Edit all', N'edit_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'Show', N'show')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'View', N'view')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000B-0000-0000-0000-000000000000', N'View all', N'view_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000009-0000-0000-0000-000000000000', N'Edit', N'edit')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000009-0000-0000-0000-000000000000', N'Export', N'export')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000009-0000-0000-0000-000000000000', N'Save', N'save')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000009-0000-0000-0000-000000000000', N'Share', N'share')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000009-0000-0000-0000-000000000000', N'View shared', N'view_shared')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000001-0000-0000-0000-000000000000', N'Accounting', N'accounting')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000001-0000-0000-0000-000000000000', N'Preferences', N'preferences')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000001-0000-0000-0000-000000000000', N'Support', N'support')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Access billing', N'access_billing')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Access billing budget', N'access_billing_budget')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Access billing invoices', N'access_billing_invoices')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Access billing option', N'access_billing_option')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Access billing transaction', N'access_billing_transaction')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Access general quickview', N'access_general_quickview')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Assign users', N'assign_users')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Create', N'create')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Create folder', N'create_folder')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Create job code', N'create_job_code')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Create phase', N'create_phase')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Create task', N'create_task')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Delete job code', N'delete_job_code')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Delete phase', N'delete_phase')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Delete task', N'delete_task')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Duplicate', N'duplicate')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit details', N'edit_details')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit job code', N'edit_job_code')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit job code rate', N'edit_job_code_rate')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit phase', N'edit_phase')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit project number', N'edit_project_number')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit task', N'edit_task')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit team', N'edit_team')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Edit team rate', N'edit_team_rate')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Publish', N'publish')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'Reassign contact', N'reassign_contact')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'View charts', N'view_charts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'View notes', N'view_notes')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '00000006-0000-0000-0000-000000000000', N'View rate', N'view_rate')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Change phase code', N'change_phase_code')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Delete all', N'delete_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Delete list', N'delete_list')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit all', N'edit_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit charge', N'edit_charge')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit cost', N'edit_cost')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit rate', N'edit_rate')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit tax', N'edit_tax')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit team', N'edit_team')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark apply markup', N'mark_apply_markup')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark approved', N'mark_approved')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark billed', N'mark_billed')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark paid out', N'mark_paid_out')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark reimbursable', N'mark_reimbursable')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark unbilled', N'mark_unbilled')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'No change', N'no_change')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'View all', N'view_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'View hours all', N'view_hours_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'View values', N'view_values')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit charge status', N'edit_charge_status')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit expense cost', N'edit_expense_cost')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit expense rate', N'edit_expense_rate')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit time cost', N'edit_time_cost')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Edit time rate', N'edit_time_rate')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark paid out after approval or billing', N'mark_paid_out_after_AB')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000A-0000-0000-0000-000000000000', N'Mark reimbursable after approval or billing', N'mark_reimbursable_after_AB')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Assign contacts', N'assign_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Assign docs', N'assign_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Change status', N'change_status')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Create', N'create')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Delete', N'delete')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Delete all', N'delete_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Delete contacts', N'delete_contacts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Delete docs', N'delete_docs')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Delete status', N'delete_status')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Edit', N'edit')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Edit all', N'edit_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'Show', N'show')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'View', N'view')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000C-0000-0000-0000-000000000000', N'View all', N'view_all')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000E-0000-0000-0000-000000000000', N'Edit charts', N'edit_charts')
INSERT INTO [security_privilege] ([security_privilege_id], [security_privilege_category_id], [name], [code]) VALUES (NEWID(), '0000000E-0000-0000-0000-000000000000', N'Use charts', N'use_charts')
GO
INSERT INTO [security_group_privilege] ([security_group_privilege_id], [security_group_id], [security_privilege_id], [is_allowed], [ol_client_id]) SELECT NEWID(), [security_group_id], [security_privilege_id], 1, 1 FROM [security_group] CROSS JOIN [security_privilege]
GO
INSERT INTO [user_security_privilege] ([user_security_privilege_id], [security_privilege_id], [is_allowed], [user_id], [ol_client_id], [is_custom]) SELECT NEWID(), [security_privilege_id], 1, [user_id], 1, NULL FROM [security_privilege] CROSS JOIN [user_table]
GO
-- The report centre's groups (report categories, each a heading row of the tree) and the reports 001's pages print by
-- name; each runs the procedure its sql_query names. The Time Card and Project Summary prints of 001 run the SELECT
-- of SPExeCommand, narrowed by the page (an employee's week, @PROJID).
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('00000066-0000-0000-0000-000000000000', N'Time & Expense')
GO
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('0000006A-0000-0000-0000-000000000000', N'Contacts')
GO
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('0000006B-0000-0000-0000-000000000000', N'Projects')
GO
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('0000006C-0000-0000-0000-000000000000', N'Billing')
GO
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('0000006D-0000-0000-0000-000000000000', N'Notes')
GO
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('0000006E-0000-0000-0000-000000000000', N'RFIs')
GO
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('0000006F-0000-0000-0000-000000000000', N'Submittals')
GO
INSERT INTO [report_category] ([report_category_id], [name]) VALUES ('00000070-0000-0000-0000-000000000000', N'Drawings')
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('00000066-0000-0000-0000-000000000000', N'Time & Expense', 1, 0, 1, 1)
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('0000006A-0000-0000-0000-000000000000', N'Contacts', 1, 0, 2, 1)
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('0000006B-0000-0000-0000-000000000000', N'Projects', 1, 0, 3, 1)
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('0000006C-0000-0000-0000-000000000000', N'Billing', 1, 0, 4, 1)
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('0000006D-0000-0000-0000-000000000000', N'Notes', 1, 0, 5, 1)
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('0000006E-0000-0000-0000-000000000000', N'RFIs', 1, 0, 6, 1)
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('0000006F-0000-0000-0000-000000000000', N'Submittals', 1, 0, 7, 1)
GO
INSERT INTO [report] ([report_id], [name], [flag_system], [IsCustom], [sort_order], [ol_client_id]) VALUES ('00000070-0000-0000-0000-000000000000', N'Drawings', 1, 0, 8, 1)
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000040-0000-0000-0000-000000000000', '0000006D-0000-0000-0000-000000000000', '0000006D-0000-0000-0000-000000000000', N'Note List', N'note', N'rpt_NoteList', NULL, 1, 0, 1, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000042-0000-0000-0000-000000000000', '0000006D-0000-0000-0000-000000000000', '0000006D-0000-0000-0000-000000000000', N'Note Detail', N'note', N'rpt_NoteList', NULL, 1, 0, 2, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000041-0000-0000-0000-000000000000', '00000066-0000-0000-0000-000000000000', '00000066-0000-0000-0000-000000000000', N'Time Card', N'time_expense', N'rpt_TimeCard', N'SELECT CONVERT(nvarchar(36), te.time_expense_id) AS TEID, te.slip_date AS SLIPDATE, te.slip_type_id AS SLIPTYPE, ut.clc_user_name AS EMPLOYEE, p.project_number AS PROJNO, p.project_name AS PROJNAME, pp.phase_name AS PHASE, jc.job_code_name AS SERVICETYPE, te.hours AS HOURS, te.bill_rate AS RATE, te.total AS TOTAL, CONVERT(nvarchar(MAX), te.description) AS DESCRIPTION FROM time_expense te LEFT JOIN user_table ut ON ut.user_id = te.user_id LEFT JOIN project p ON p.project_id = te.project_id LEFT JOIN project_phase pp ON pp.project_phase_id = te.phase_id LEFT JOIN project_job_code jc ON jc.project_job_code_id = te.job_code_id WHERE te.slip_type_id = 1', 1, 0, 3, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000043-0000-0000-0000-000000000000', '00000066-0000-0000-0000-000000000000', '00000066-0000-0000-0000-000000000000', N'Time Expense List', N'time_expense', N'rpt_TimeExpenseList', NULL, 1, 0, 4, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000044-0000-0000-0000-000000000000', '0000006E-0000-0000-0000-000000000000', '0000006E-0000-0000-0000-000000000000', N'Request for Information (RFI) Log', N'rfi', N'rpt_RFILog', NULL, 1, 0, 5, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000045-0000-0000-0000-000000000000', '0000006F-0000-0000-0000-000000000000', '0000006F-0000-0000-0000-000000000000', N'Submittal List', N'submittal', N'rpt_SubmittalList', NULL, 1, 0, 6, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000046-0000-0000-0000-000000000000', '00000070-0000-0000-0000-000000000000', '00000070-0000-0000-0000-000000000000', N'Drawing Register', N'drawing', N'rpt_DrawingRegister', NULL, 1, 0, 7, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000119-0000-0000-0000-000000000000', '0000006B-0000-0000-0000-000000000000', '0000006B-0000-0000-0000-000000000000', N'Project Summary', N'project', N'rpt_ProjectSummary', N'SELECT CONVERT(nvarchar(36), p.project_id) AS PROJID, p.project_number AS PROJNO, p.project_name AS PROJNAME, c.contact_name AS CLIENT, p.status AS STATUS, pu.clc_user_name AS PRINCIPAL, lu.clc_user_name AS LEADER, (SELECT ISNULL(SUM(i.invoice_amount), 0) FROM invoice i WHERE i.project_id = p.project_id AND i.flag_finalized = 1) AS INVOICED, (SELECT ISNULL(SUM(i.invoice_remaining), 0) FROM invoice i WHERE i.project_id = p.project_id AND i.flag_finalized = 1) AS BALANCE FROM project p LEFT JOIN contact c ON c.contact_id = p.contact_id LEFT JOIN user_table pu ON pu.user_id = p.principle_id LEFT JOIN user_table lu ON lu.user_id = p.project_leader_id WHERE p.project_id = @PROJID', 1, 0, 8, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000047-0000-0000-0000-000000000000', '0000006C-0000-0000-0000-000000000000', '0000006C-0000-0000-0000-000000000000', N'Invoice Statement', N'invoice', N'rpt_InvoiceStatement', NULL, 1, 0, 9, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000048-0000-0000-0000-000000000000', '0000006C-0000-0000-0000-000000000000', '0000006C-0000-0000-0000-000000000000', N'Print Summary', N'invoice', N'rpt_InvoiceStatement', NULL, 1, 0, 10, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('00000049-0000-0000-0000-000000000000', '0000006C-0000-0000-0000-000000000000', '0000006C-0000-0000-0000-000000000000', N'Invoice Statement by Client', N'invoice', N'rpt_InvoiceStatement', NULL, 1, 0, 11, 1, N'PDF')
GO
INSERT INTO [report] ([report_id], [parent_id], [report_category_id], [name], [base_table_name], [sql_query], [SPExeCommand], [flag_system], [IsCustom], [sort_order], [ol_client_id], [output_format]) VALUES ('0000004A-0000-0000-0000-000000000000', '0000006A-0000-0000-0000-000000000000', '0000006A-0000-0000-0000-000000000000', N'Contact List', N'contact', N'rpt_ContactList', NULL, 1, 0, 12, 1, N'PDF')
GO
-- Every workgroup has each report, allowed for Administrators; Admin has them allowed, with his saved filters (PDF).
INSERT INTO [security_group_report] ([security_group_report_id], [report_id], [security_group_id], [is_allowed], [ol_client_id]) SELECT NEWID(), [report_id], [security_group_id], CASE WHEN [security_group_id] = '00000001-0000-0000-0000-000000000000' THEN 1 ELSE 0 END, 1 FROM [report], [security_group] WHERE [report].[parent_id] IS NOT NULL
GO
INSERT INTO [user_security_report] ([users_security_report_id], [report_id], [user_id], [is_allowed], [ol_client_id]) SELECT NEWID(), [report_id], 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', 1, 1 FROM [report] WHERE [parent_id] IS NOT NULL
GO
INSERT INTO [report_filters] ([report_filters_id], [user_id], [report_id], [report_output]) SELECT NEWID(), 'C1A5E2D4-3B6F-4A87-8D19-6E0F2B4C7A15', [report_id], 'PDF' FROM [report]
GO
