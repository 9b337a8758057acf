/*
 * Converts an older product datafile into a SQL Server database over OLE DB and then upgrades it
 * in place. StartConversion opens both connections, lists the tables for the source version in
 * g_ConvertFrom, and copies each one through one of three transfer routines chosen by that
 * version; version 1 also runs updateDatFile to rebuild invoice figures, template folders and
 * document paths. It then replays the source's triggers, procedures, functions and views and runs
 * the yearly update chain, keyed on ol_client.major_version and gated by minor_version. Callers
 * set the connection, path-style and Errfile fields first; every step writes to cnDestination,
 * reports through objProgress and polls gb_cancelpressed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Linq;
using System.Management;
using System.Net.Sockets;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Windows.Forms;
using AOConvert.Properties;

namespace AOConvert
{
    /// <summary>
    /// Holds the connection settings, the two open connections, the progress form and the log
    /// writer as instance state, so one instance drives one conversion. StartConversion runs the
    /// whole sequence. The WMI, share and ACL helpers are static and need none of this state.
    /// </summary>
    public class AOConvertMain
    {

        /// <summary>
        /// Written into progTables.Value by updateDatFile and by each yearly update routine while
        /// they run. The tables bar therefore sits at a fixed position during those steps instead
        /// of showing a table index.
        /// </summary>
        const int TABLE = 133;

        /// <summary>
        /// Polled after every row by fnTransferTable and fnTransferTableNET and after every updated
        /// row by OnRowUpdated. It is static, so one value is shared by all instances. In
        /// OnRowUpdated a No answer to the confirmation clears it again and the copy goes on.
        /// </summary>
        public static bool gb_cancelpressed;

        // Source Variables
        public string gs_ArchiOfficeServer;
        /// <summary>
        /// Sent as the ENG value of the version-1 connection string. It is combined there with
        /// gs_ArchiOfficeServer as the tcpip host and gs_ArchiOfficePort as the port.
        /// gs_ArchiOfficeServer is also used as the server prefix when Mac paths are rewritten as
        /// \\ paths.
        /// </summary>
        public string gs_ArchiOfficwENG;
        /// <summary>
        /// Inserted as text into the Port value of the tcpip link. It is not parsed or checked
        /// before the connection opens.
        /// </summary>
        public string gs_ArchiOfficePort;
        /// <summary>
        /// Initial Catalog of the destination connection. Every write of the conversion, including
        /// schema changes and script execution, goes to this database.
        /// </summary>
        public string gs_SQLDB;
        /// <summary>
        /// Chooses the destination login. True uses SSPI integrated security and ignores
        /// gs_LoginName and gs_Password. False puts those two values into the connection string.
        /// </summary>
        public bool gs_isWinAuth;
        /// <summary>
        /// Initial Catalog of the source connection whenever g_ConvertFrom is not 1, that is
        /// whenever the source is read through SQLOLEDB.
        /// </summary>
        public string gs_NetSQLDB;
        /// <summary>
        /// Makes the same login choice as gs_isWinAuth, but for the SQL Server source. When it is
        /// false, gs_NetLoginName and gs_NetPassword are sent.
        /// </summary>
        public bool gs_NetisWinAuth;
        /// <summary>
        /// Opened by fp_ConnectToDBs. It is read by the three transfer routines,
        /// ff_FillReportFilter and fp_CopyTriggerAndProcedure. Every other query in the class uses
        /// cnDestination.
        /// </summary>
        public OleDbConnection cnSource;

        // Destination Variables
        public OleDbConnection cnDestination;
        /// <summary>
        /// Created in StartConversion. Almost every later step writes labels, counters and bar
        /// values to it, so those methods need StartConversion to have created it first.
        /// </summary>
        public frmProgress objProgress;
        /// <summary>
        /// When true, template and document paths come from the Mac path columns and are rewritten
        /// as \\server paths using gs_ArchiOfficeServer. When false, the Windows path is kept or
        /// turned into a UNC path through a mapped drive or a new share.
        /// </summary>
        public bool gb_UseMacPath;
        /// <summary>
        /// Log used by every stage. It must be assigned before StartConversion, because even the
        /// connection-failure handler writes to it.
        /// </summary>
        public StreamWriter Errfile;
        /// <summary>
        /// Selects the source version. 1 uses the first provider and fnTransferTable, 2 uses
        /// fnTransferTableNET, and 3 or more use fnTransferTableNETNew. It also decides which
        /// optional table names StartConversion lists, and ff_FillReportFilter treats 5 apart from
        /// lower values.
        /// </summary>
        public short g_ConvertFrom;
        /// <summary>
        /// User id written into user_security_report rows when a user_table row has an empty
        /// user_id.
        /// </summary>
        public string g_AdminUser;
        /// <summary>
        /// Destination Data Source. It is used together with gs_LoginName and gs_Password, and
        /// those two are read only when gs_isWinAuth is false.
        /// </summary>
        public string gs_ServerName = "";
        public string gs_LoginName = "";
        public string gs_Password = "";

        /// <summary>
        /// Source Data Source and SQL login for the SQL Server source path. They are read only when
        /// g_ConvertFrom is not 1.
        /// </summary>
        public string gs_NetServerName = "";
        public string gs_NetLoginName = "";
        public string gs_NetPassword = "";

        /// <summary>
        /// Filled by fp_ConnectToDBs with the destination connection string it built. It holds a
        /// value only after a connect attempt has reached that step.
        /// </summary>
        public string strConnDest = "";

        /// <summary>
        /// Display name set by the constructor. It is used in log lines, message boxes, the
        /// progress title and the cancel prompt.
        /// </summary>
        public string gs_ProductName = "";
        public string gs_ShortProductName = "";

        /// <summary>
        /// Chooses the full and short product names from the resource strings: isEO selects the EO
        /// pair, otherwise the AO pair is used. Nothing else is set here, so the caller must fill
        /// in the connection fields, g_ConvertFrom and Errfile before calling StartConversion.
        /// </summary>
        public AOConvertMain(bool isEO)
        {
            if (isEO)
            {
                gs_ProductName = AOConvert.Properties.Resources.ProductNameFullEO;
                gs_ShortProductName = AOConvert.Properties.Resources.ProductCodeEO;
            }
            else
            {
                gs_ProductName = AOConvert.Properties.Resources.ProductNameFullAO;
                gs_ShortProductName = AOConvert.Properties.Resources.ProductCodeAO;
            }
        }

        /// <summary>
        /// Builds both connection strings from the fields and opens the source first, then the
        /// destination. Any exception, whether from a malformed string or a failed open, writes a
        /// version-specific line to Errfile and returns false. If the source opened before the
        /// destination failed, it stays open in cnSource. Versions other than 1, 2 and 3 all log
        /// the same text.
        /// </summary>
        private bool fp_ConnectToDBs()
        {

            try
            {
                String strConnSource;
                // Version 1 talks to the older engine over TCP, using the server, engine name and
                // port fields with the login written into the string itself. Every other version
                // reads a SQL Server database through SQLOLEDB.
                if (g_ConvertFrom == 1)
                {
                    strConnSource = "Provider=SAOLEDB.11;UID=dba;PWD=sql;ENG=" + gs_ArchiOfficwENG + ";DBN=archioffice;LINKS=tcpip(host=" + gs_ArchiOfficeServer + ";Port=" + gs_ArchiOfficePort + ";DoBroadcast=Direct;Verify=Yes)";
                }
                else
                {
                    // Archioffice Connection Modified to support connection to Archioffice SQL datafile
                    if (!gs_NetisWinAuth)
                        strConnSource = "Provider=SQLOLEDB;Persist Security Info=True;Connect Timeout=500;Data Source=" + gs_NetServerName + ";Initial Catalog=" + gs_NetSQLDB + ";User ID=" + gs_NetLoginName + ";Password=" + gs_NetPassword + ";";
                    else
                        strConnSource = "Provider=SQLOLEDB;;Integrated Security=SSPI;Connect Timeout=500;Persist Security Info=False;Data Source=" + gs_NetServerName + ";Initial Catalog=" + gs_NetSQLDB + ";";
                }
                // The destination is always SQL Server; this branch only chooses a SQL login or
                // integrated security. The 500-second Connect Timeout applies to opening the
                // connection, not to commands run on it.
                if (!gs_isWinAuth)
                    strConnDest = "Provider=SQLOLEDB;Persist Security Info=True;Connect Timeout=500;Data Source=" + gs_ServerName + ";Initial Catalog=" + gs_SQLDB + ";User ID=" + gs_LoginName + ";Password=" + gs_Password + ";";
                else
                    strConnDest = "Provider=SQLOLEDB;;Integrated Security=SSPI;Connect Timeout=500;Persist Security Info=False;Data Source=" + gs_ServerName + ";Initial Catalog=" + gs_SQLDB + ";";
                // Both objects are assigned before either Open, so they exist on the instance even
                // when an open fails.
                cnSource = new OleDbConnection(strConnSource);
                cnDestination = new OleDbConnection(strConnDest);
                cnSource.Open();
                cnDestination.Open();
                return true;
            }
            catch (Exception ex)
            {
                if (g_ConvertFrom == 1)
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName + " 2010/2011 datfile.");
                else if (g_ConvertFrom == 2)
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName + " 2012 datfile.");
                else if (g_ConvertFrom == 3)
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName + " 2013 datfile.");
                else
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName + " 2014 datfile.");

                // The exception text goes only to the console. The log keeps just the generic line
                // written above.
                Console.Write(ex.Message);
                return false;
            }

        }
        /// <summary>
        /// Runs the whole conversion and returns true only if connecting, every table copy and
        /// ff_ApplyUpdates all succeed. isArchiveDB only keeps the progress form hidden; the copy
        /// still drives its controls. Any exception returns false with no log line, and the early
        /// return paths leave objProgress open.
        /// </summary>
        public bool StartConversion(bool isArchiveDB = false)
        {
            try
            {
                // A failed connection shows a message that names the source version chosen by
                // g_ConvertFrom. Values from 5 upward all use the last text.
                bool isSuccess = fp_ConnectToDBs();
                if (!(isSuccess))
                {
                    if (g_ConvertFrom == 1)
                        MessageBox.Show(gs_ProductName + " " + Resources.Year + " was not able to connect to " + gs_ProductName + " 2010/2011 datafile.");
                    else if (g_ConvertFrom == 2)
                        MessageBox.Show(gs_ProductName + " " + Resources.Year + " was not able to connect to " + gs_ProductName + " 2012 datafile.");
                    else if(g_ConvertFrom==3)
                        MessageBox.Show(gs_ProductName + " " + Resources.Year + " was not able to connect to " + gs_ProductName + " 2013 datafile.");
                    else if (g_ConvertFrom == 4)
                        MessageBox.Show(gs_ProductName + " " + Resources.Year + " was not able to connect to " + gs_ProductName + " 2014 datafile.");
                    else
                        MessageBox.Show(gs_ProductName + " " + Resources.Year + " was not able to connect to " + gs_ProductName + " 2015 datafile.");
                    return false;
                }
                // The list order is the copy order and also the numbering shown in the progress
                // text. Tables that exist only in some source versions are added conditionally.
                // For example, with g_ConvertFrom 1 'ChartFilters', 'home' and 'report' are left
                // out, and 'transaction' and 'user' replace 'transaction_table' and 'user_table'.
                ArrayList objTableNames = new ArrayList();
                objTableNames.Add("account_code");
                objTableNames.Add("accounting");
                objTableNames.Add("address");
                objTableNames.Add("AOSTable");
                objTableNames.Add("calendar_category");
                // Only sources newer than version 1 have these two chart tables.
                if (g_ConvertFrom > 1)
                {
                    objTableNames.Add("ChartFilters");
                    objTableNames.Add("chart_series_param");
                }
                objTableNames.Add("communications");
                objTableNames.Add("contact");
                objTableNames.Add("contact_checkbox");
                objTableNames.Add("contact_misc");
                objTableNames.Add("dev");
                objTableNames.Add("document");
                objTableNames.Add("document_access");
                objTableNames.Add("document_contact");
                objTableNames.Add("document_project");
                objTableNames.Add("document_security");
                objTableNames.Add("document_security_group");
                objTableNames.Add("drawing");
                objTableNames.Add("drawing_contact");
                objTableNames.Add("drawing_document");
                objTableNames.Add("drawing_project");
                objTableNames.Add("email");
                objTableNames.Add("email_attachment");
                objTableNames.Add("event");
                objTableNames.Add("event_attendee");
                objTableNames.Add("event_document");
                objTableNames.Add("event_recurrence");
                objTableNames.Add("event_type");
                objTableNames.Add("file_assets");
                if (g_ConvertFrom > 1)
                    objTableNames.Add("home");
                objTableNames.Add("home_elements");
                objTableNames.Add("home_master_items");
                objTableNames.Add("home_master_tabs");
                objTableNames.Add("import_destination");
                objTableNames.Add("import_source");
                objTableNames.Add("import_template");
                objTableNames.Add("invoice");
                objTableNames.Add("invoice_defaults");
                objTableNames.Add("invoice_lineitems");
                // invoice_options, and user_registry further down, are copied only from version 3
                // and later sources. When ff_ApplyUpdates2013 runs, it creates invoice_options
                // rows from project_bill.
                if (g_ConvertFrom > 2)
                    objTableNames.Add("invoice_options");
                objTableNames.Add("note");
                objTableNames.Add("note_contact");
                objTableNames.Add("note_document");
                objTableNames.Add("note_project");
                objTableNames.Add("ol_client");
                objTableNames.Add("pref_address_tab");
                objTableNames.Add("pref_bill_label");
                objTableNames.Add("pref_communication_types");
                objTableNames.Add("pref_contact_custom_checkbox");
                objTableNames.Add("pref_document_template");
                objTableNames.Add("pref_document_template_filter");
                objTableNames.Add("pref_document_type");
                objTableNames.Add("pref_job_codes");
                objTableNames.Add("pref_milestones");
                objTableNames.Add("pref_note_type");
                objTableNames.Add("pref_phases");
                objTableNames.Add("pref_phases_job_codes");
                objTableNames.Add("pref_project_custom_field");
                objTableNames.Add("pref_project_team");
                objTableNames.Add("pref_project_team_member");
                objTableNames.Add("pref_project_types");
                objTableNames.Add("pref_task");
                objTableNames.Add("pref_task_type");
                objTableNames.Add("pref_task_user");
                objTableNames.Add("preferences");
                objTableNames.Add("preferences_locale");
                objTableNames.Add("preferences_printer");
                objTableNames.Add("preferences_tree");
                objTableNames.Add("preferences_user");
                objTableNames.Add("preferences_user_defaults");
                objTableNames.Add("preferences_web");
                objTableNames.Add("project");
                objTableNames.Add("project_address");
                objTableNames.Add("project_award");
                objTableNames.Add("project_bill");
                objTableNames.Add("project_contact");
                objTableNames.Add("project_custom_field");
                objTableNames.Add("project_function_codes");
                objTableNames.Add("project_job_code");
                objTableNames.Add("project_member");
                objTableNames.Add("project_misc");
                objTableNames.Add("project_phase");
                objTableNames.Add("project_phase_job_code");
                objTableNames.Add("project_profile_code");
                objTableNames.Add("project_publication");
                objTableNames.Add("project_task");
                objTableNames.Add("project_task_contact");
                objTableNames.Add("project_task_type");
                objTableNames.Add("project_task_user");
                objTableNames.Add("QBProjectAccounts");
                if (g_ConvertFrom > 1)
                    objTableNames.Add("report");
                objTableNames.Add("report_category");
                objTableNames.Add("rfi");
                objTableNames.Add("rfi_contact");
                objTableNames.Add("rfi_project");
                objTableNames.Add("search_criteria");
                objTableNames.Add("search_parameters");
                objTableNames.Add("security_group");
                objTableNames.Add("security_group_privilege");
                objTableNames.Add("security_group_report");
                objTableNames.Add("security_privilege");
                objTableNames.Add("security_privilege_category");
                objTableNames.Add("slider_user");
                objTableNames.Add("submittal");
                objTableNames.Add("submittal_contact");
                objTableNames.Add("submittal_project");
                objTableNames.Add("submittal_status_history");
                objTableNames.Add("sync_deleted_items");
                objTableNames.Add("tax");
                objTableNames.Add("temp_user_document_project_folder");
                objTableNames.Add("temp_user_document_project_folder_filtered");
                objTableNames.Add("temp_user_document_project_folder_tree");
                objTableNames.Add("time_expense");
                objTableNames.Add("tmp_time_expense_summary");
                objTableNames.Add("tmp_user_document_project_folder");
                objTableNames.Add("tmp_user_document_project_folder_filtered");
                objTableNames.Add("tmp_user_document_project_folder_tree");
                // Version 1 keeps the old table names. fnTransferTable maps 'transaction' and
                // 'user' to their '_table' destination names, while the SQL Server sources already
                // use the destination names.
                if (g_ConvertFrom > 1)
                    objTableNames.Add("transaction_table");
                else
                    objTableNames.Add("transaction");
                objTableNames.Add("transaction_items");
                if (g_ConvertFrom > 1)
                    objTableNames.Add("user_table");
                else
                    objTableNames.Add("user");
                objTableNames.Add("user_chart_categories");
                objTableNames.Add("user_contact");
                objTableNames.Add("user_document_filter");
                objTableNames.Add("user_document_filter_params");
                objTableNames.Add("user_home_master_items");
                objTableNames.Add("user_hr");
                objTableNames.Add("user_list_filter");
                objTableNames.Add("user_pref_document_template_filter");
                objTableNames.Add("user_security_privilege");
                objTableNames.Add("user_security_report");
                objTableNames.Add("user_stats");
                objTableNames.Add("user_sync_contact");
                objTableNames.Add("user_sync_email");
                objTableNames.Add("user_sync_event");
                objTableNames.Add("user_sync_options");
                if (g_ConvertFrom > 2)
                    objTableNames.Add("user_registry");
                objTableNames.Add("value_lists");
                objTableNames.Add("value_lists_values");
                // The tables bar counts tables, so its maximum is the list length. The records bar
                // is sized for each table by the transfer routine.
                objProgress = new frmProgress();
                objProgress.progTables.Maximum = objTableNames.Count;
                objProgress.Text = gs_ProductName + " " + Resources.Year + " Conversion Tool";
                // An archive run still creates the form but keeps it hidden, because every step
                // updates its controls.
                if (!isArchiveDB)
                    objProgress.Show();
                // Only the version-1 path runs updateDatFile. It works on the tables that were
                // just copied, so it must follow the loop.
                if (g_ConvertFrom == 1)//convert from 2010/2011
                {
                    for (int i = 0; i <= objTableNames.Count - 1; i++)
                    {
                        // The index passed on is 1-based so the progress text reads 'n of total'.
                        // The first table that fails stops the loop, and the remaining tables are
                        // not copied.
                        if (!(fnTransferTable(objTableNames[i].ToString(), i + 1, objTableNames.Count)))
                        {
                            Errfile.WriteLine("Error occured while converting existing " + gs_ProductName + " datafile to " + gs_ProductName + Resources.Year + ".");
                            return false;
                        }
                    }
                    updateDatFile();
                }
                else if (g_ConvertFrom == 2)//convert from 2012
                {
                    // Version 2 copies values one row at a time without conversion, apart from
                    // dates below the SQL Server datetime range and non-GUID submitted_by values.
                    for (int i = 0; i <= objTableNames.Count - 1; i++)
                    {
                        if (!(fnTransferTableNET(objTableNames[i].ToString(), i + 1, objTableNames.Count)))
                        {
                            Errfile.WriteLine("Error occured while converting existing " + gs_ProductName + " datafile to " + gs_ProductName + Resources.Year + ".");
                            return false;
                        }
                    }
                }
                else if (g_ConvertFrom >= 3)//convert from 2013
                {
                    // Version 3 and later insert a whole page per adapter update, after first
                    // deleting destination rows that have the same key.
                    for (int i = 0; i <= objTableNames.Count - 1; i++)
                    {
                        if (!(fnTransferTableNETNew(objTableNames[i].ToString(), i + 1, objTableNames.Count)))
                        {
                            Errfile.WriteLine("Error occured while converting existing " + gs_ProductName + " datafile to " + gs_ProductName + Resources.Year + ".");
                            return false;
                        }
                    }
                }
                // Runs for every version after copying. Because it comes before ff_ApplyUpdates,
                // the procedure scripts run by the update routines are executed after the
                // definitions copied from the source.
                fp_CopyTriggerAndProcedure();
                // The result of the yearly update chain becomes the result of the conversion. The
                // progress form is closed only on this path.
                isSuccess = ff_ApplyUpdates();
                objProgress.Close();
                return isSuccess;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Executes a statement with positional '?' parameters and discards any exception, so the
        /// caller gets no signal of success. The command is always bound to cnDestination, whatever
        /// connection is passed in. It is used for schema additions and fix-ups whose failure must
        /// not stop the run, such as adding a column that may already exist.
        /// </summary>
        private void fp_ByPassError(OleDbConnection objConnection, string sSQL, params object[] pValues)
        {
            try
            {
                OleDbCommand objCommand = new OleDbCommand(sSQL);

                objCommand.Connection = cnDestination;
                foreach (object pValue in pValues)
                    objCommand.Parameters.AddWithValue("?", pValue ?? DBNull.Value);
                objCommand.ExecuteNonQuery();
            }
            catch (Exception objException)
            {

            }
        }

        /// <summary>
        /// Returns the first column of the first row as text, bound to cnDestination like
        /// fp_ByPassError. An empty string comes back for a NULL value, for no rows (ExecuteScalar
        /// returns null and ToString then throws) and for any error, so callers cannot tell these
        /// cases apart.
        /// </summary>
        private string fp_GetQueryScalar(OleDbConnection objConnection, string sSQL, params object[] pValues)
        {
            try
            {
                string s = "";
                OleDbCommand objCommand = new OleDbCommand(sSQL);

                objCommand.Connection = cnDestination;
                foreach (object pValue in pValues)
                    objCommand.Parameters.AddWithValue("?", pValue ?? DBNull.Value);
                s = objCommand.ExecuteScalar().ToString();
                return s;
            }
            catch (Exception objException)
            {
                return "";
            }
        }

        /// <summary>
        /// Fix-up for version-1 sources, run on cnDestination after the copy. It recomputes invoice
        /// line totals, normalises signs and flags, sets the document storage root, builds the
        /// template folders and rebuilds every template and document path. Each statement goes
        /// through fp_ByPassError, so one failing statement does not stop the next. Only an
        /// exception outside those calls ends the method early, and it does so silently.
        /// </summary>
        private void updateDatFile()
        {
            try
            {
                // Populate clc_budget_fees_fixed in invoice_lineitems from corresponding project_phase record

                string sSQL = "UPDATE invoice_lineitems ";
                DataTable dt = null;
                // Copies each phase's fixed budget onto the line items that reference it. The CASE
                // expressions in the loop below divide by this copied value.
                sSQL += "SET invoice_lineitems.clc_budget_fees_fixed = project_phase.clc_budget_fees_fixed";
                sSQL += " FROM invoice_lineitems INNER JOIN project_phase  ";
                sSQL += " ON invoice_lineitems.project_phase_id=project_phase.project_phase_id ";

                fp_ByPassError(cnDestination, sSQL);
                sSQL = "SELECT IL.invoice_lineitem_id, IL.project_phase_id, IL.invoice_id, I.invoice_date FROM invoice_lineitems IL INNER JOIN invoice I ON IL.invoice_id=I.invoice_id;";
                // With GetAllRows true, gf_GetDataTable uses the maxRecords argument. At most 3000
                // line items are therefore read here, and the 30000 page size is ignored.
                dt = gf_GetDataTable(cnDestination, sSQL, 0, 30000, 3000, true);
                string amount;
                int c = 0;
                // The maximum is one above the row count so the last value set in the loop always
                // fits the bar.
                objProgress.progRecords.Maximum = dt.Rows.Count + 1;
                foreach (DataRow dr in dt.Rows)
                {
                    c++;
                    sSQL = "SELECT SUM(amount) FROM invoice_lineitems WHERE invoice_id IN ";
                    // DATEDIFF(MINUTE, this line's invoice_date, other invoice_date) < 0 keeps
                    // only invoices dated strictly earlier than this line's invoice. The sum is
                    // what was already billed on the same phase before it.
                    sSQL += "(SELECT invoice_id FROM invoice WHERE DATEDifF(MINUTE, ?, invoice_date) < 0) ";
                    sSQL += "AND project_phase_id= ?;";

                    amount = fp_GetQueryScalar(cnDestination, sSQL, dr["invoice_date"], dr["project_phase_id"].ToString());
                    // An empty result means there was no earlier invoice, the sum was NULL or the
                    // query failed; all three are treated as zero.
                    if (amount == "")
                        amount = "0";

                    // Worked example: budget 1000, earlier invoices 250 and this line's amount 100
                    // give clc_invoiced_fees_fixed 250, clc_invoiced_percent 0.25,
                    // invoice_bill_fees 100, invoice_bill_percent 0.1 and
                    // clc_invoiced_fees_remaining 750. A missing or zero budget leaves both
                    // percentages NULL. The earlier sum is spliced in as text, so its string form
                    // must read as a SQL number.
                    sSQL = "UPDATE invoice_lineitems SET clc_invoiced_fees_fixed = " + amount + ", ";
                    sSQL += "clc_invoiced_percent = CASE WHEN ISNULL(clc_budget_fees_fixed, 0) > 0 THEN " + amount + " / clc_budget_fees_fixed ELSE NULL END, ";
                    sSQL += "invoice_bill_fees = amount, ";
                    sSQL += "invoice_bill_percent = CASE WHEN ISNULL(clc_budget_fees_fixed, 0) > 0 THEN amount / clc_budget_fees_fixed ELSE NULL END, ";
                    sSQL += "clc_invoiced_fees_remaining = ISNULL(clc_budget_fees_fixed, 0) - " + amount;
                    sSQL += " WHERE invoice_lineitem_id = ?;";
                    fp_ByPassError(cnDestination, sSQL, dr["invoice_lineitem_id"].ToString());
                    objProgress.lblTableName.Text = "Upgrading Table invoice_lineitems";
                    objProgress.txtProg.Text = c.ToString() + "/" + dt.Rows.Count.ToString();
                    objProgress.progTables.Value = TABLE;
                    objProgress.progRecords.Value = c;
                    // Pumps the message queue so the form repaints and its buttons respond. The
                    // loop runs on the UI thread.
                    Application.DoEvents();
                }
                sSQL = "UPDATE user_sync_contact SET flag_for_search=1;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE user_sync_event SET flag_for_search=1;";
                fp_ByPassError(cnDestination, sSQL);

                // After this block, payment, retainer, credit and refund amounts are stored as
                // positive values. Only negative values are touched, so running it a second time
                // changes nothing.
                sSQL = "UPDATE invoice SET payment_received=payment_received*-1 WHERE payment_received<0;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE invoice SET retainer_payment_from=retainer_payment_from*-1 WHERE retainer_payment_from<0;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE invoice SET credit_payment=credit_payment*-1 WHERE credit_payment<0;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE invoice SET refund_amount=refund_amount*-1 WHERE refund_amount<0;";
                fp_ByPassError(cnDestination, sSQL);

                sSQL = "DELETE FROM sync_deleted_items;";
                fp_ByPassError(cnDestination, sSQL);
                // Fills the event_type text from the matching type row only where the text is
                // missing or empty; text that is already there is kept.
                sSQL = "UPDATE E Set E.event_type = ET.name FROM event E INNER JOIN event_type ET ON E.event_type_id=ET.event_type_id WHERE E.event_type IS NULL OR E.event_type = '';";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE Event set duration=clc_duration WHERE clc_duration is not Null;";
                fp_ByPassError(cnDestination, sSQL);
                // Adds one home row for every user and home_master pair. user_table is queried
                // here, which works because the table copy has already finished.
                fp_InsertHomeRecords();
                string docPath = "";
                // MAX returns a single value even if preferences has several rows. With no row or
                // a NULL path, docPath becomes an empty string.
                if (gb_UseMacPath)
                    docPath = "SELECT MAX(doc_storage_path_mac) FROM preferences;";
                else
                    docPath = "SELECT MAX(doc_storage_path_win) FROM preferences;";
                docPath = fp_GetQueryScalar(cnDestination, docPath);
                // A Windows path that is not already UNC is first resolved through a mapped drive.
                // If the result still does not start with \\, the folder is shared and addressed
                // by this machine's IPv4 address. Example: with Z: mapped to \\host\share, Z:\Docs
                // becomes \\host\share\Docs.
                if (!(gb_UseMacPath) && !(docPath.StartsWith(@"\\")))
                {
                    docPath = GetUniversalName(docPath);
                    if (!docPath.StartsWith(@"\\"))
                    {
                        docPath = ConvertLocalFilePathsToUNCPath(docPath);
                    }
                }

                // For Mac paths the Windows root is built as '\\' + server + Mac path. For
                // example, server 'fs1' and '/Volumes/Docs' give '\\fs1/Volumes/Docs'. The forward
                // slashes are turned into backslashes a few statements later.
                if (gb_UseMacPath)
                {
                    sSQL = "UPDATE preferences SET doc_storage_path_win='\\\\' + ? + doc_storage_path_mac;";
                    fp_ByPassError(cnDestination, sSQL, gs_ArchiOfficeServer);
                }
                else
                {
                    sSQL = "UPDATE preferences SET doc_storage_path_win=?;";
                    fp_ByPassError(cnDestination, sSQL, docPath);
                }
                if (gb_UseMacPath)
                {
                    sSQL = "UPDATE preferences SET doc_link_path_win='\\\\' + ? + doc_link_path_mac;";
                    fp_ByPassError(cnDestination, sSQL, gs_ArchiOfficeServer);
                }
                // Must run after doc_storage_path_win has been written above. On Windows it builds
                // the template folders under that stored root, and on Mac it prefixes the Mac path
                // with the server.
                fp_CreateFolderStructure();
                // Turns the stored root into backslash form. This runs after
                // fp_CreateFolderStructure has already used the root.
                sSQL = "UPDATE preferences SET doc_storage_path_win=replace(doc_storage_path_win,'/','\\')";
                fp_ByPassError(cnDestination, sSQL);
                // On Windows the link root simply mirrors the storage root. On Mac it was built
                // from doc_link_path_mac above.
                if (!(gb_UseMacPath))
                {
                    sSQL = "UPDATE preferences SET doc_link_path_win=doc_storage_path_win";
                    fp_ByPassError(cnDestination, sSQL);
                }
                // Makes these two template file names match the names fp_CreateFolderStructure
                // copies the files under.
                sSQL = "UPDATE pref_document_template set file_name ='4F LienWavier.rtf' where file_title='4F. Lien Waiver';";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE pref_document_template set file_name ='4F SwornStatement.rtf' where file_title='4F. Sworn Statement';";
                fp_ByPassError(cnDestination, sSQL);

                // Both branches build root + '/Templates2012/' + the template's PC path with its
                // title removed + the file name, or the title when the file name is empty. Only
                // rows without a path are filled, so rows fp_CreateFolderStructure has already set
                // keep their path.
                if (gb_UseMacPath)
                {
                    sSQL = "UPDATE pref_document_template SET file_unc_path= (select preferences.doc_storage_path_win from preferences)+ '/Templates2012/'+replace(file_path_pc,file_title,'') + '' + CASE WHEN ISNULL(FILE_NAME,'')='' THEN file_title ELSE   FILE_NAME END WHERE file_unc_path is NULL;";
                }
                else
                {
                    sSQL = "UPDATE pref_document_template SET file_unc_path=(select preferences.doc_storage_path_win from preferences)+ '/Templates2012/'+replace(file_path_pc,file_title,'') + '' + CASE WHEN ISNULL(FILE_NAME,'')='' THEN file_title ELSE   FILE_NAME END WHERE file_unc_path is NULL;";
                }
                fp_ByPassError(cnDestination, sSQL);
                // First collapses each '\/' pair into one backslash, then turns the remaining
                // forward slashes into backslashes. Mixed separators end up as single backslashes.
                sSQL = "UPDATE pref_document_template SET file_unc_path=replace(file_unc_path,'\\/','\\')";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE pref_document_template SET file_unc_path=replace(file_unc_path,'/','\\')";
                fp_ByPassError(cnDestination, sSQL);
                // These four statements each strip one leading '/' or '\' from file_path_pc or
                // file_unc_path. Only the first character is removed per statement.
                sSQL = "UPDATE pref_document_template set file_path_pc=case when Left(file_path_pc,1)='/' THEN substring(file_path_pc,2,len(file_path_pc)) else file_path_pc end;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE pref_document_template set file_path_pc=case when Left(file_path_pc,1)='\\' THEN substring(file_path_pc,2,len(file_path_pc)) else file_path_pc end;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE pref_document_template set file_unc_path=case when Left(file_unc_path,1)='/' THEN substring(file_unc_path,2,len(file_unc_path)) else file_unc_path end;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE pref_document_template set file_unc_path=case when Left(file_unc_path,1)='\\' THEN substring(file_unc_path,2,len(file_unc_path)) else file_unc_path end;";
                fp_ByPassError(cnDestination, sSQL);

                // Windows drops a trailing dot from file and folder names. Names ending in '.' and
                // storage structures ending in './' therefore lose the dot: 'Plans.' becomes
                // 'Plans' and 'A/B./' becomes 'A/B/'.
                if (!(gb_UseMacPath))
                {
                    sSQL = "update document set file_name= substring(file_name, 1, (len(file_name) - 1)) from document where right(file_name,1)='.';";
                    fp_ByPassError(cnDestination, sSQL);

                    sSQL = "update document set file_storage_structure= substring(file_storage_structure, 1, (len(file_storage_structure) - 2))+'/' from document where right(file_storage_structure,2)='./';";
                    fp_ByPassError(cnDestination, sSQL);
                }
                // Removes the file name from file_storage_structure so that it holds only the
                // folder part. The three statements cover a name followed by '\', a name followed
                // by '/', and a bare name.
                sSQL = "update document set file_storage_structure=replace(file_storage_structure,file_name+'\\','') WHERE file_name is not NULL;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "update document set file_storage_structure=replace(file_storage_structure,file_name+'/','') WHERE file_name is not NULL;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "update document set file_storage_structure=replace(file_storage_structure,file_name,'') WHERE file_name is not NULL;";
                fp_ByPassError(cnDestination, sSQL);

                // Non-link documents get root + '\' + folder part + file name. Only an is_link
                // value of NULL counts as a non-link here.
                sSQL = "UPDATE document SET file_unc_path=(select preferences.doc_storage_path_win from preferences)+'\\' + file_storage_structure + file_name WHERE file_name is not NULL AND is_link is null;";
                fp_ByPassError(cnDestination, sSQL);
                // Links keep their own location. On Windows the stored folder part is already a
                // full path; on Mac it gets the '\\' + server prefix. For linked folders only the
                // folder part is used, and on Windows its trailing '/' is dropped.
                if (!(gb_UseMacPath))
                {
                    sSQL = "UPDATE document SET file_unc_path= file_storage_structure + file_name WHERE file_name is not NULL AND is_link =1;";
                    fp_ByPassError(cnDestination, sSQL);

                    sSQL = "UPDATE document SET file_unc_path= substring(file_storage_structure,1,(len(file_storage_structure) - 1)) WHERE (right(file_storage_structure,1)='/') AND (is_link =1 AND is_Folder=1);";
                    fp_ByPassError(cnDestination, sSQL);
                }
                else
                {
                    sSQL = "UPDATE document SET file_unc_path= '\\\\' + ? + file_storage_structure + file_name WHERE file_name is not NULL AND is_link =1;";
                    fp_ByPassError(cnDestination, sSQL, gs_ArchiOfficeServer);
                    sSQL = "UPDATE document SET file_unc_path=  '\\\\' + ? + file_storage_structure WHERE is_link =1 AND is_Folder=1;";
                    fp_ByPassError(cnDestination, sSQL, gs_ArchiOfficeServer);
                }
                // Children that still have no path inherit the parent's path + '\' + their own
                // file name. This is a single UPDATE, so it only reaches children whose parent had
                // a path before the statement ran. Deeper rows are handled by the two fallbacks
                // below.
                sSQL = "UPDATE e SET e.file_unc_path =d.file_unc_path  + '\\'+ e.file_name  from document d, document e WHERE d.document_id=e.parent_id and e.file_unc_path is null;";
                fp_ByPassError(cnDestination, sSQL);
                // Folders without a file name get root + folder part + title. Any row still
                // without a path after that gets root + folder part.
                sSQL = "update document set file_unc_path=(select preferences.doc_storage_path_win from preferences)+'\\' + file_storage_structure + title WHERE (file_unc_path is NULL and file_name is NULL) and (is_folder=1 and title is not null);";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "update document set file_unc_path=(select preferences.doc_storage_path_win from preferences)+'\\' + file_storage_structure  WHERE file_unc_path is NULL and file_name is NULL;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE document set file_unc_path=replace(file_unc_path,'/','\\');";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE project_phase SET clc_tasks_percent = ( clc_t_bdgt_hrs_compl_tsks / clc_tasks_budget_hours);";
                fp_ByPassError(cnDestination, sSQL);
                // These two statements fill pref_document_type_id and clc_file_type_id from each
                // other wherever one is NULL. A row where both are NULL stays NULL.
                sSQL = "UPDATE pref_document_template SET PREF_DOCUMENT_TYPE_ID=clc_file_type_id where PREF_DOCUMENT_TYPE_ID IS null;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE pref_document_template SET clc_file_type_id=PREF_DOCUMENT_TYPE_ID where clc_file_type_id IS null;";
                fp_ByPassError(cnDestination, sSQL);
                // Fills a missing system type on each communication from its communication type
                // row.
                sSQL = "UPDATE C Set C.system_type_id=PC.system_type_id FROM communications C INNER JOIN Pref_Communication_Types PC on PC.Communication_type_id=C.communication_type_id  WHERE C.system_type_id is null;";
                fp_ByPassError(cnDestination, sSQL);
                // Turns <Field> placeholders into {Field}; for example '<First> <Last>' becomes
                // '{First} {Last}'.
                sSQL = "UPDATE preferences_locale set contact_name_display_format=replace(replace(contact_name_display_format,'<','{'),'>','}'),user_name_display_format=replace(replace(user_name_display_format,'<','{'),'>','}') ;";
                fp_ByPassError(cnDestination, sSQL);
                sSQL = "UPDATE invoice set is_legacy_invoice=1;";
                fp_ByPassError(cnDestination, sSQL);
                // Estimated percent per phase = (budget hours of completed tasks + budget hours ×
                // estimated percent of the other tasks) / all budget hours, rounded to 2 places.
                // HAVING leaves out phases whose total budget is zero. Example: a completed task
                // of 10 h and an open task of 20 h at 0.5 give (10 + 10) / 30 = 0.67.
                sSQL = "UPDATE pp SET pp.clc_tasks_percent_estimated = PT.clc_percent_estimate FROM project_phase pp INNER JOIN  ";
                sSQL += " (SELECT phase_id, ROUND((SUM(CASE WHEN status = 'Completed' THEN ISNULL(budget_hours, 0) ELSE 0 END) + SUM(CASE WHEN status <> 'Completed' THEN ISNULL(budget_hours,0) * ";
                sSQL += " ISNULL(percent_complete_estimated,0) ELSE 0 END)) / SUM(ISNULL(budget_hours,0)),2) AS clc_percent_estimate FROM project_task GROUP BY phase_id HAVING SUM(budget_hours) > 0) PT ON pp.project_phase_id = PT.phase_id";
                fp_ByPassError(cnDestination, sSQL);
                // Deletes invoice templates that are not system files, except the one titled
                // 'Invoices'.
                sSQL = "DELETE FROM  pref_document_template WHERE is_invoice = 1 AND (is_system_file = 0 OR is_system_file IS NULL) AND file_title <> 'Invoices';";
                fp_ByPassError(cnDestination, sSQL);
            }
            catch (Exception ex)
            {
            }

        }

        /// <summary>
        /// Creates a Templates2012 folder tree under the document storage root and copies template
        /// files into it from the root's Templates folder. It also applies folder and file
        /// permissions and writes each new path to pref_document_template.file_unc_path. An empty
        /// storage root ends the method before anything is created. Errors on one row are
        /// swallowed, and the loop moves on to the next row.
        /// </summary>
        private void fp_CreateFolderStructure()
        {
            try
            {
                string sSQL = "";
                if (gb_UseMacPath)
                    sSQL = "SELECT doc_storage_path_mac FROM preferences;";
                else
                    sSQL = "SELECT doc_storage_path_win FROM preferences;";
                // Takes the first row's path. On Windows this is the value updateDatFile has just
                // written.
                string s = fp_GetQueryScalar(cnDestination, sSQL);
                if (s == "")
                    return;
                string storage;
                string templates;
                // For Mac paths, s becomes '\\' + server + Mac path, so every path built below is
                // a network path. On Windows, s is used exactly as stored.
                if (gb_UseMacPath)
                {
                    storage = @"\\" + gs_ArchiOfficeServer + s + @"\Storage";
                    templates = @"\\" + gs_ArchiOfficeServer + s + @"\Templates 2012\Storage";
                    storage = storage.Replace("/", @"\");
                    templates = templates.Replace("/", @"\");
                    s = @"\\" + gs_ArchiOfficeServer + s;
                }

                DataTable dt = null;
                int c = 0;
                // Reads at most 3000 template rows, because with GetAllRows true the maxRecords
                // argument is used.
                sSQL = "SELECT pref_document_template_id,pref_document_type_id,file_path_pc,file_path_mac,file_name,file_title,parent_id FROM pref_document_template;";
                dt = gf_GetDataTable(cnDestination, sSQL, 0, 30000, 3000, true);
                string filename, filepath, sourceFile, destFile, directoryPath;
                filepath = "";
                filename = "";
                sourceFile = "";
                destFile = "";
                directoryPath = "";
                c = 0;
                while (c < dt.Rows.Count)
                {
                    // Mac mode uses file_path_mac without its leading '/', and falls back to
                    // file_path_pc when that is empty.
                    if (gb_UseMacPath)
                    {
                        filepath = dt.Rows[c]["file_path_mac"].ToString();
                        if (filepath.Length > 0 && filepath.Substring(0, 1) == "/")
                            filepath = filepath.Substring(1);
                        if (filepath == "")
                            filepath = dt.Rows[c]["file_path_pc"].ToString();
                    }
                    else
                    {
                        filepath = dt.Rows[c]["file_path_pc"].ToString();
                    }
                    filename = dt.Rows[c]["file_name"].ToString();
                    // Rows with these two names are skipped entirely: no folder is made, no file
                    // is copied and no path is updated.
                    if (filename != "Invoice Type A" && filename != "Invoice Type B")
                    {
                        // A row with no file name is treated as a folder. Its path is created
                        // under Templates2012, except for 'Invoices', and stored as its
                        // file_unc_path.
                        if (filename == "")
                        {
                            //create folder structure
                            try
                            {
                                if (!(gb_UseMacPath))
                                {
                                    // A trailing dot is dropped on Windows paths, matching the
                                    // document name fix in updateDatFile.
                                    if (filepath.EndsWith("."))
                                        filepath = filepath.Substring(0, filepath.Length - 1);
                                }
                                if (filepath != "Invoices")
                                {
                                    directoryPath = s + @"\Templates2012\" + filepath;
                                    // CreateDirectory also creates missing parent folders and does
                                    // nothing if the folder already exists, so a rerun does not
                                    // fail here.
                                    Directory.CreateDirectory(directoryPath);
                                    DirectoryInfo di = new DirectoryInfo(directoryPath);
                                    gp_ApplyFolderPermission(di);
                                    sSQL = "UPDATE pref_document_template set file_unc_path=? WHERE pref_document_template_id=?";
                                    fp_ByPassError(cnDestination, sSQL, directoryPath, dt.Rows[c]["pref_document_template_id"].ToString());
                                }
                            }
                            catch (Exception ex)
                            {
                            }
                        }
                        else
                        {
                            try
                            {
                                // Cuts the template title out of its path to leave the folder
                                // part, and replaces 'Gerneral' with 'General' in that path.
                                filepath = filepath.Replace(dt.Rows[c]["file_title"].ToString(), "");
                                filepath = filepath.Replace("Gerneral", "General");
                                //Find the parent template file structure
                                string parentid = dt.Rows[c]["parent_id"].ToString();
                                // When the template has a parent, the parent's file_path_pc
                                // replaces the folder derived above. If the parent lookup fails,
                                // filepath becomes empty and the file is placed directly in
                                // Templates2012.
                                if (parentid != "")
                                {
                                    if (gb_UseMacPath)
                                        sSQL = "SELECT file_path_pc FROM pref_document_template WHERE pref_document_template_id=?;";
                                    else
                                        sSQL = "SELECT file_path_pc FROM pref_document_template WHERE pref_document_template_id=?;";
                                    parentid = fp_GetQueryScalar(cnDestination, sSQL, parentid);
                                    filepath = parentid;
                                }
                                if (filepath.Length > 0 && filepath.Substring(0, 1) == "/")
                                    filepath = filepath.Substring(1);
                                if (!(gb_UseMacPath))
                                {
                                    if (filepath.EndsWith("."))
                                        filepath = filepath.Substring(0, filepath.Length - 1);
                                }
                                // These two file names are rewritten to the forms set in
                                // updateDatFile. The source file is then looked up under the new
                                // name too.
                                if (filename == "4F Sworn Statement.rtf")
                                    filename = "4F SwornStatement.rtf";
                                if (filename == "4F Lien Wavier.rtf")
                                    filename = "4F LienWavier.rtf";
                                // Example on Windows with root \\host\docs, path 'Contracts' and
                                // file 'A.rtf': the source is \\host\docs\Templates\A.rtf and the
                                // target is \\host\docs\Templates2012\Contracts\A.rtf.
                                sourceFile = s + @"\Templates\" + filename;
                                destFile = s + @"\Templates2012\" + filepath + @"\" + filename;
                                directoryPath = s + @"\Templates2012\" + filepath;

                                if (gb_UseMacPath)
                                {
                                    sourceFile = sourceFile.Replace("/", @"\");
                                    destFile = destFile.Replace("/", @"\");
                                    directoryPath = directoryPath.Replace("/", @"\");
                                }
                                try
                                {
                                    Directory.CreateDirectory(directoryPath);
                                    DirectoryInfo di = new DirectoryInfo(directoryPath);
                                    gp_ApplyFolderPermission(di);
                                }
                                catch (Exception ex)
                                {
                                }

                                // Only names containing a dot are copied. File.Copy does not
                                // overwrite, so an existing target throws; that is swallowed and
                                // the path is still recorded below.
                                if (filename.Contains("."))
                                {
                                    try
                                    {
                                        File.Copy(sourceFile, destFile);
                                        gp_ApplyFolderFilePermission(destFile);
                                    }
                                    catch (Exception ex)
                                    {
                                    }
                                    sSQL = "UPDATE pref_document_template set file_unc_path=? WHERE pref_document_template_id=?";
                                    fp_ByPassError(cnDestination, sSQL, destFile, dt.Rows[c]["pref_document_template_id"].ToString());
                                }
                            }
                            catch (Exception ex)
                            {
                            }
                        }
                    }
                    c = c + 1;
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Copies subfolders recursively first, then the files, into target. The first exception,
        /// such as a file already present (CopyTo does not overwrite), ends the copy at that point
        /// with no report.
        /// </summary>
        public static void CopyFolder(DirectoryInfo source, DirectoryInfo target)
        {
            try
            {
                foreach (DirectoryInfo dir in source.GetDirectories())
                    CopyFolder(dir, target.CreateSubdirectory(dir.Name));
                foreach (FileInfo file in source.GetFiles())
                    file.CopyTo(Path.Combine(target.FullName, file.Name));
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Inserts a home row for every user × home_master pair, so 3 users and 10 forms give 30
        /// inserts; nothing checks for rows that already exist. flag_system is 0 for the four named
        /// forms and 1 for all others. A failing insert, a null table from gf_GetDataTable, or an
        /// empty table (objCommand is still null at Dispose) ends the method in the empty catch.
        /// </summary>
        private void fp_InsertHomeRecords()
        {
            try
            {
                string sSQL = "";
                DataTable homeUserDataTable = null;
                DataTable homeMasterDataTable = null;
                OleDbCommand objCommand = null;

                sSQL = "SELECT user_id FROM user_table;";

                homeUserDataTable = gf_GetDataTable(cnDestination, sSQL, 0, 30000, 3000, true);
                sSQL = "SELECT * FROM home_master;";
                homeMasterDataTable = gf_GetDataTable(cnDestination, sSQL, 0, 30000, 3000, true);

                int c = 0;
                int g = 0;
                for (c = 0; c <= homeUserDataTable.Rows.Count - 1; c++)
                {
                    for (g = 0; g <= homeMasterDataTable.Rows.Count - 1; g++)
                    {
                        sSQL = "INSERT INTO home(home_id,home_name,ol_client_id,user_id,home_master_id,flag_system) VALUES('";
                        // Each row gets a fresh GUID as its id, written into the SQL text.
                        sSQL += Guid.NewGuid().ToString();
                        sSQL += "','";
                        sSQL += homeMasterDataTable.Rows[g]["form_name"].ToString();
                        sSQL += "',1,'";
                        sSQL += homeUserDataTable.Rows[c]["user_id"].ToString();
                        sSQL += "','";
                        sSQL += homeMasterDataTable.Rows[g]["home_master_id"].ToString();
                        if (homeMasterDataTable.Rows[g]["form_name"].ToString() == "Contacts" || homeMasterDataTable.Rows[g]["form_name"].ToString() == "Projects" || homeMasterDataTable.Rows[g]["form_name"].ToString() == "Realization" || homeMasterDataTable.Rows[g]["form_name"].ToString() == "AccountsRecievable")
                            sSQL += "',0";
                        else
                            sSQL += "',1";
                        sSQL += ");";
                        objCommand = new OleDbCommand(sSQL);
                        objCommand.Connection = cnDestination;
                        objCommand.ExecuteNonQuery();
                    }
                }
                objCommand.Dispose();
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Copies one table from the version-1 source row by row, converting values to the
        /// destination schema. Numeric ids become GUIDs through gf_NumbertoGUID, out-of-range dates
        /// become NULL, and image markers become colour words or relative paths. Source rows are
        /// read in pages of up to 50000, and each row is inserted by its own adapter.Update.
        /// Returns false on cancel or on an exception outside the per-row handlers; per-row insert
        /// failures are logged and skipped.
        /// </summary>
        private bool fnTransferTable(string ls_TableName, int nIndex, int totalTables)
        {
            try
            {

                string sSQL;
                sSQL = "SELECT * FROM [" + ls_TableName + "];";
                // project_member and document are read with an explicit column list instead of *,
                // so only the listed source columns reach the destination.
                if (ls_TableName == "project_member")
                {
                    sSQL = "SELECT [project_member_id],[project_team_id],[role_id],[ol_client_id],[shuffle],[sort_order],[bill_rate],[flag_active],[flag_approve_slips]";
                    sSQL += ",[flag_use_for_proposal],[user_bio],[user_id],[project_id],[clc_total_amount_time],[clc_total_hours_time] ,[clc_total_amount_expense]";
                    sSQL += " ,[clc_total_hours_expense] ,[create_date],[modify_date],[created_by_id],[modified_by_id],[member_role],[qblinkid] FROM [project_member];";
                }
                if (ls_TableName == "document")
                {
                    sSQL = "SELECT [document_id],[create_date],[modify_date],[document_date],[pref_document_type_id],[pref_document_template_id],[description],[title],";
                    sSQL += "[record_type],[parent_id],[sort_order],[ol_client_id],[sequence_nr],[last_viewed_by_id],[source],[proposal_use_flag],[last_viewed_date],";
                    sSQL += "[default_contact_id],[clc_file_type_id],[clc_file_type],[created_by_id],[zip_password],[modified_by_id],[clc_project_number],[clc_project_name],";
                    sSQL += "[clc_contact_name],[clc_project_id],[clc_file_ext],[clc_file_size],[clc_project_name_full],[shuffle],[document_status],[doc_path],[is_folder],";
                    sSQL += "[is_link],[create_key],[file_name],[is_email],[use_v9filepath],[is_attachment],[clc_project_folder],[lock_status],[file_storage_structure],";
                    sSQL += "[flag_use],[temp_internal] FROM document";
                }

                DataTable dtSource = null;
                DataTable dtDestination = new DataTable();
                OleDbDataAdapter adapter = null;
                OleDbCommandBuilder builder = null;
                string TableName;
                TableName = "";
                // The two renamed tables are written to their '_table' destination names. The
                // source query and the row count still use the old names.
                if (ls_TableName == "transaction" || ls_TableName == "user")
                    TableName = ls_TableName + "_table";
                else
                    TableName = ls_TableName;

                Errfile.WriteLine("Start Converting Table : " + ls_TableName);
                // WHERE 1=2 returns no rows but gives dtDestination the destination schema. The
                // command builder derives its INSERT from this SELECT.
                adapter = new OleDbDataAdapter("SELECT * FROM [" + TableName + "] WHERE 1=2;", cnDestination);
                adapter.Fill(dtDestination);
                builder = new OleDbCommandBuilder(adapter);
                Boolean primaryKey = false;
                // OverwriteChanges only affects generated UPDATE and DELETE statements; this
                // routine only adds rows, so only INSERTs are sent.
                builder.ConflictOption = ConflictOption.OverwriteChanges;

                //Get Total Row count from the table
                double nTotalRowCount = 0;
                string sSQLRowCount;
                sSQLRowCount = "SELECT COUNT(*) FROM [" + ls_TableName + "] ;";
                OleDbCommand cmdSelect = new OleDbCommand(sSQLRowCount, cnSource);
                if (cmdSelect.Connection.State == ConnectionState.Closed)
                    cmdSelect.Connection.Open();
                nTotalRowCount = Convert.ToDouble(cmdSelect.ExecuteScalar());

                int nBatchSize = 0;
                // Example: 120000 rows give a batch of 50000 and pages 0, 1 and 2 (nRecords 0,
                // 50000, 100000). 30000 rows give one page of 30000, and 0 rows skip the loop
                // entirely.
                if (nTotalRowCount > 50000)
                {
                    nBatchSize = 50000;
                }
                else
                {
                    nBatchSize = (int)nTotalRowCount;
                }

                int nPage = 0;
                int TotRowCount = 0;

                int nRecords = 0;
                while (nRecords < nTotalRowCount)
                {
                    // The page number is narrowed to short, and gf_GetDataTable starts each page
                    // at page × batch size. If that call fails it returns null, and the foreach
                    // then throws into the method's outer catch.
                    dtSource = gf_GetDataTable(cnSource, sSQL, (short)nPage, nBatchSize, 500000, false);

                    objProgress.progRecords.Maximum = (int)nTotalRowCount;

                    foreach (DataRow dr in dtSource.Rows)
                    {
                        TotRowCount = TotRowCount + 1;

                        DataRow drNew = dtDestination.NewRow();
                        foreach (DataColumn dc in dtSource.Columns)
                        {
                            try
                            {
                                // SQL Server datetime cannot hold values before the cutoff built
                                // here. Older values are stored as NULL so the insert does not
                                // fail.
                                if (dc.DataType.FullName == "System.DateTime" && dr[dc].ToString().Trim() != "" && Convert.ToDateTime(dr[dc]) < new DateTime(1753, 1, 1))
                                {
                                    drNew[dc.ColumnName] = DBNull.Value;
                                    continue;
                                }
                                // submitted_by holds a number in the source. A parsable value
                                // becomes a GUID through gf_NumbertoGUID, and anything else
                                // becomes Guid.Empty.
                                if (dtDestination.Columns[dc.ColumnName].DataType.FullName == "System.Guid" && dc.ColumnName == "submitted_by")
                                {
                                    long lReturn;
                                    try
                                    {
                                        if (long.TryParse(dr[dc].ToString(), out lReturn))
                                            drNew[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                        else
                                            drNew[dc.ColumnName] = System.Guid.Empty;
                                    }
                                    catch (Exception ex)
                                    {
                                        drNew[dc.ColumnName] = System.Guid.Empty;
                                    }
                                    continue;
                                }

                                // GUID destination columns fed by non-string source columns take
                                // the number-to-GUID path. So does payment_terms, which may arrive
                                // as text.
                                if (dtDestination.Columns[dc.ColumnName].DataType.FullName == "System.Guid" && (dc.DataType.FullName != "System.String" || dc.ColumnName == "payment_terms"))
                                {
                                    if (dc.ColumnName == "payment_terms" && TableName == "invoice")
                                    {
                                        // payment_terms may be stored like '12.0'. The part before
                                        // the dot is parsed, giving '12', and gf_NumbertoGUID(12)
                                        // yields {0000000C-0000-0000-0000-000000000000}. An empty
                                        // value leaves the column unset.
                                        string TermID = dr[dc].ToString().Split(".".ToCharArray())[0];
                                        if (TermID != "")
                                        {
                                            TermID = int.Parse(TermID).ToString();

                                            drNew[dc.ColumnName] = gf_NumbertoGUID(long.Parse(TermID));
                                        }
                                        continue;
                                    }
                                    else if (dr[dc].ToString().Trim() != "" && long.Parse(dr[dc].ToString()) <= 0)
                                    {
                                        // For a zero or negative id the destination key column is
                                        // looked up. If this column is the key, primaryKey is set,
                                        // so the failed insert that follows is logged without a
                                        // message box.
                                        int val = (int)dr[dc];
                                        string primarykey = GetprimaryKey(TableName,cnDestination);
                                        if (dc.Caption == primarykey)
                                            primaryKey = true;
                                    }
                                    // Positive ids always become GUIDs. Zero is converted only for
                                    // the listed tables; any other zero, negative or blank value
                                    // leaves the column at its default.
                                    if (dr[dc].ToString().Trim() != "" && long.Parse(dr[dc].ToString()) > 0)
                                        drNew[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                    else if (dr[dc].ToString().Trim() != "" && long.Parse(dr[dc].ToString()) >= 0 && (ls_TableName == "tmp_user_document_project_folder_filtered" || ls_TableName == "tmp_user_document_project_folder_tree" || ls_TableName == "invoice_lineitems" || ls_TableName == "temp_user_document_project_folder_filtered" || ls_TableName == "temp_user_document_project_folder_tree" || ls_TableName == "project_custom_field"))
                                        drNew[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                }
                                else
                                {
                                    // Binary columns are copied only for ol_client and skipped in
                                    // every other table.
                                    if (dc.DataType.FullName == "System.Byte[]")
                                    {
                                        if (ls_TableName == "ol_client")
                                            drNew[dc.ColumnName] = dr[dc];
                                        else
                                            continue;
                                    }
                                    // Infinity and NaN floats and blank decimals are skipped,
                                    // which leaves the column at its default. SQL Server float
                                    // columns cannot store Infinity or NaN.
                                    if (dr[dc].ToString() == "Infinity" || dr[dc].ToString().ToUpper() == "NAN")
                                    {
                                        continue;
                                    }
                                    if (dc.DataType.FullName == "System.Decimal" && dr[dc].ToString().Trim() == "")
                                    {
                                        continue;
                                    }
                                    // contact.clc_flag_billing held image references. Each of the
                                    // four known ones is replaced by a colour word; for example
                                    // the red flag image becomes 'red'. A value matching none of
                                    // them is left unset.
                                    if (ls_TableName == "contact" && dc.Caption == "clc_flag_billing")
                                    {
                                        if (dr[dc].ToString().Contains("media:///checkbox_checked.gif"))
                                            drNew[dc.ColumnName] = dr[dc].ToString().Replace("media:///checkbox_checked.gif", "yellow");
                                        if (dr[dc].ToString().Contains("media:///checkbox_unchecked.gif"))
                                            drNew[dc.ColumnName] = dr[dc].ToString().Replace("media:///checkbox_unchecked.gif", "white");
                                        if (dr[dc].ToString().Contains("media:///bill_flag_red.gif"))
                                            drNew[dc.ColumnName] = dr[dc].ToString().Replace("media:///bill_flag_red.gif", "red");
                                        if (dr[dc].ToString().Contains("media:///bill_flag_green.gif"))
                                            drNew[dc.ColumnName] = dr[dc].ToString().Replace("media:///bill_flag_green.gif", "green");
                                    }
                                    else
                                    {
                                        if (ls_TableName == "time_expense")
                                        {
                                            if (dc.Caption == "completion_image" || dc.Caption == "clc_completion_image")
                                            {
                                                drNew[dc.ColumnName] = dr[dc].ToString().Replace("media:///", "../AO_Images/");
                                                continue;
                                            }
                                        }
                                        drNew[dc.ColumnName] = dr[dc];

                                    }
                                }
                                // trans_id is also copied as an integer into trans_no. A
                                // non-numeric trans_id throws and lands in the per-column catch.
                                if (TableName == "transaction_table" && dc.ColumnName == "trans_id")
                                    if (!String.IsNullOrEmpty(dr[dc].ToString()))
                                        drNew["trans_no"] = int.Parse(dr[dc].ToString());
                            }
                            catch (Exception ex)
                            {
                                // A column failure only shows a message. The row is still inserted
                                // with whatever columns were set.
                                MessageBox.Show(ex.Message);
                            }
                        }

                        try
                        {
                            // Each row is added, sent with Update and accepted, so dtDestination
                            // never holds more than one pending row. On failure RejectChanges
                            // drops that row and the copy continues. Failures in invoice_lineitems
                            // and pref_document_type are not logged or shown.
                            dtDestination.Rows.Add(drNew);
                            adapter.Update(dtDestination);

                            dtDestination.AcceptChanges();
                        }
                        catch (Exception ex)
                        {
                            if (ls_TableName != "invoice_lineitems" && ls_TableName != "pref_document_type")// duplicate records were found in these tables while converting
                            {
                                if (primaryKey == false)
                                    MessageBox.Show(ex.Message);
                                Errfile.WriteLine("Error occured : " + ex.Message);
                            }
                            dtDestination.RejectChanges();
                            primaryKey = false;
                        }
                        try
                        {
                            // Cancel is checked after every row. Returning false here makes
                            // StartConversion stop without copying the remaining tables.
                            if (gb_cancelpressed == true)
                            {
                                return false;
                            }

                            objProgress.lblTableName.Text = "Upgrading Table " + ls_TableName + " (" + nIndex.ToString() + " of " + totalTables.ToString() + ")";
                            objProgress.txtProg.Text = TotRowCount.ToString() + "/" + nTotalRowCount;
                            objProgress.progTables.Value = nIndex;
                            objProgress.progRecords.Value = TotRowCount;
                            Application.DoEvents();
                        }
                        catch (Exception exc)
                        {
                            MessageBox.Show(exc.StackTrace + "\n\r" + exc.Message);
                            Errfile.WriteLine("Error occured : " + exc.Message);
                        }
                    }
                    // nRecords advances by the full batch size, not by the rows actually read, so
                    // the loop ends once page × batch size covers the count.
                    nPage++;
                    nRecords = nRecords + nBatchSize;
                }
                objProgress.progRecords.Value = 0;
                Errfile.WriteLine("Sucessfully Converted Table : " + ls_TableName);
                return true;
            }
            catch (Exception e)
            {
                Errfile.WriteLine("Error occured : " + e.Message);
                MessageBox.Show(e.Message + "\n\r" + e.StackTrace);
                return false;
            }
        }
        /// <summary>
        /// Copies one table from a version-2 SQL Server source row by row. Paging, insert, error
        /// and cancel handling are the same as in fnTransferTable. Values pass unchanged except
        /// out-of-range dates and a non-GUID submitted_by. Table names are the same on both sides.
        /// </summary>
        private bool fnTransferTableNET(string ls_TableName, int nIndex, int totalTables)
        {
            try
            {

                string sSQL;
                sSQL = "SELECT * FROM [" + ls_TableName + "]";
                // Only report rows with isCustom 1 or 3 are copied. The row count below covers the
                // whole table, so the page loop runs as often as the full table needs and later
                // pages can come back empty.
                if (ls_TableName == "report")
                {
                    sSQL += " WHERE isCustom = 1 OR isCustom = 3;";
                }

                DataTable dtSource = null;
                DataTable dtDestination = new DataTable();
                OleDbDataAdapter adapter = null;
                OleDbCommandBuilder builder = null;
                string TableName = ls_TableName;

                Errfile.WriteLine("Start Converting Table : " + ls_TableName);
                adapter = new OleDbDataAdapter("SELECT * FROM [" + TableName + "] WHERE 1=2;", cnDestination);
                adapter.Fill(dtDestination);
                builder = new OleDbCommandBuilder(adapter);
                Boolean primaryKey = false;
                builder.ConflictOption = ConflictOption.OverwriteChanges;

                //Get Total Row count from the table
                double nTotalRowCount = 0;
                string sSQLRowCount;
                sSQLRowCount = "SELECT COUNT(*) FROM [" + ls_TableName + "] ;";
                OleDbCommand cmdSelect = new OleDbCommand(sSQLRowCount, cnSource);
                if (cmdSelect.Connection.State == ConnectionState.Closed)
                    cmdSelect.Connection.Open();

                // Only a timeout whose message matches this text exactly is retried, with a
                // 500-second command timeout. Any other failure leaves the count at 0; the table
                // is then copied with no rows but still logged as converted.
                try
                {
                    nTotalRowCount = Convert.ToDouble(cmdSelect.ExecuteScalar());
                }
                catch (Exception exc)
                {
                    if (exc.Message.ToUpper() == "QUERY TIMEOUT EXPIRED")
                    {
                        cmdSelect.CommandTimeout = 500;
                        nTotalRowCount = Convert.ToDouble(cmdSelect.ExecuteScalar());
                    }
                }

                int nBatchSize = 0;
                if (nTotalRowCount > 50000)
                {
                    nBatchSize = 50000;
                }
                else
                {
                    nBatchSize = (int)nTotalRowCount;
                }

                int nPage = 0;
                int TotRowCount = 0;

                int nRecords = 0;
                while (nRecords < nTotalRowCount)
                {
                    dtSource = gf_GetDataTable(cnSource, sSQL, (short)nPage, nBatchSize, 500000, false);

                    objProgress.progRecords.Maximum = (int)nTotalRowCount;

                    foreach (DataRow dr in dtSource.Rows)
                    {
                        TotRowCount = TotRowCount + 1;

                        DataRow drNew = dtDestination.NewRow();
                        foreach (DataColumn dc in dtSource.Columns)
                        {
                            try
                            {
                                if (dc.DataType.FullName == "System.DateTime" && dr[dc].ToString().Trim() != "" && Convert.ToDateTime(dr[dc]) < new DateTime(1753, 1, 1))
                                {
                                    drNew[dc.ColumnName] = DBNull.Value;
                                    continue;
                                }

                                // Unlike the version-1 path, the number-to-GUID conversion happens
                                // only when the source column is not already a GUID.
                                if (dtDestination.Columns[dc.ColumnName].DataType.FullName == "System.Guid" && dtSource.Columns[dc.ColumnName].DataType.FullName != "System.Guid" && dc.ColumnName == "submitted_by")
                                {
                                    long lReturn;
                                    try
                                    {
                                        if (long.TryParse(dr[dc].ToString(), out lReturn))
                                            drNew[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                        else
                                            drNew[dc.ColumnName] = System.Guid.Empty;
                                    }
                                    catch (Exception ex)
                                    {
                                        drNew[dc.ColumnName] = System.Guid.Empty;
                                    }
                                    continue;
                                }
                                drNew[dc.ColumnName] = dr[dc];
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show(ex.Message);
                            }
                        }
                        try
                        {
                            dtDestination.Rows.Add(drNew);
                            adapter.Update(dtDestination);

                            dtDestination.AcceptChanges();
                        }
                        catch (Exception ex)
                        {
                            if (ls_TableName != "invoice_lineitems" && ls_TableName != "pref_document_type")// duplicate records were found in these tables while converting
                            {
                                if (primaryKey == false)
                                    MessageBox.Show(ex.Message);
                                Errfile.WriteLine("Error occured : " + ex.Message);
                            }
                            dtDestination.RejectChanges();
                            primaryKey = false;
                        }
                        try
                        {
                            if (gb_cancelpressed == true)
                            {
                                return false;
                            }

                            objProgress.lblTableName.Text = "Upgrading Table " + ls_TableName + " (" + nIndex.ToString() + " of " + totalTables.ToString() + ")";
                            objProgress.txtProg.Text = TotRowCount.ToString() + "/" + nTotalRowCount;
                            objProgress.progTables.Value = nIndex;
                            objProgress.progRecords.Value = TotRowCount;
                            Application.DoEvents();
                        }
                        catch (Exception exc)
                        {
                            MessageBox.Show(exc.StackTrace + "\n\r" + exc.Message);
                            Errfile.WriteLine("Error occured : " + exc.Message);
                        }
                    }
                    nPage++;
                    nRecords = nRecords + nBatchSize;
                }
                objProgress.progRecords.Value = 0;
                Errfile.WriteLine("Sucessfully Converted Table : " + ls_TableName);
                return true;
            }
            catch (Exception e)
            {
                Errfile.WriteLine("Error occured : " + e.Message);
                MessageBox.Show(e.Message + "\n\r" + e.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// Runs the sp_pkeys procedure for the table on the given connection and returns column 3
        /// of its result, COLUMN_NAME. For a composite key the last row read wins; for a table with
        /// no key the result is an empty string.
        /// </summary>
        public string GetprimaryKey(string tableName, OleDbConnection cnDestination)
        {
            string val="";
            OleDbCommand cmd = new OleDbCommand("sp_pkeys", cnDestination);
            using (cmd)
            {
                cmd.CommandType = CommandType.StoredProcedure;
                // AddWithValue first stores the enum as the value. The assignment then replaces it
                // with tableName, so the parameter carries the table name.
                cmd.Parameters.AddWithValue("@table_name",SqlDbType.NVarChar).Value= tableName;
                OleDbDataReader rdr = cmd.ExecuteReader();
                while (rdr.Read())
                {
                    val = rdr[3].ToString();
                }
            }
            return val;
        }
        /// <summary>
        /// Builds a GUID string by writing the number in hexadecimal into the first 8-digit group,
        /// padded with zeros, with zeros everywhere else. Example: 255 gives 'FF', padded to
        /// '000000FF', so the result is {000000FF-0000-0000-0000-000000000000}. Values needing more
        /// than 8 hex digits, including every negative long, make Remove throw.
        /// </summary>
        public string gf_NumbertoGUID(long lNumber)
        {
            string sPart2 = @"-0000-0000-0000-000000000000}";
            string sNumber = lNumber.ToString("X");
            sNumber = ("00000000".Remove(0, sNumber.Length) + sNumber);
            string sGUID = "{" + sNumber + sPart2;

            return sGUID;
        }

        /// <summary>
        /// Fills a table named TC from the query. With GetAllRows it reads up to maxRecords rows
        /// from the start and ignores the page arguments. Otherwise it reads pPageSize rows
        /// starting at record pCurrentPage × pPageSize, so page 2 of 50000 starts at record 100000.
        /// Returns null on any error, so callers must expect null.
        /// </summary>
        public DataTable gf_GetDataTable(OleDbConnection pcnGlobal, string SQL, short pCurrentPage, int pPageSize, int maxRecords, bool GetAllRows)
        {
            OleDbDataAdapter objAdapter = new OleDbDataAdapter(SQL, pcnGlobal);
            DataSet dsResult = new DataSet();
            DataTable dtbl = new DataTable();
            int intEndRecord = 0;
            // The product is computed in int and, whatever its name, is passed to Fill as the
            // first record of the page.
            intEndRecord = pCurrentPage * pPageSize;
            try
            {
                if (GetAllRows)
                {
                    objAdapter.Fill(dsResult, 0, maxRecords, "TC");
                    dtbl = dsResult.Tables["TC"];
                    return dtbl;
                }
                else
                {
                    objAdapter.Fill(dsResult, intEndRecord, pPageSize, "TC");
                    dtbl = dsResult.Tables["TC"];
                    return dtbl;
                }
            }
            catch (Exception ex)
            {
                return null;
            }
            finally
            {
                dtbl.Dispose();
                dsResult.Dispose();
                objAdapter.Dispose();
            }
        }

        /// <summary>
        /// Maps a drive-letter path to the network path behind the mapped drive through WMI
        /// Win32_NetworkConnection. Empty strings, and strings with a colon after index 1, are
        /// returned unchanged. A path starting with '\' is returned in Uri form, and a drive with
        /// no network mapping returns the input. Any exception also returns the input, for example
        /// a one-character string failing Substring.
        /// </summary>
        public static string GetUniversalName(string sFilePath)
        {
            try
            {
                if (sFilePath == string.Empty || (sFilePath.IndexOf(":") > 1))
                    return sFilePath;
                if (sFilePath.StartsWith(@"\"))
                    return new Uri(sFilePath).ToString();
                // LocalName is the first two characters, such as 'Z:'. Backslashes and quotes are
                // escaped to keep the WQL string literal intact.
                ManagementObjectSearcher win32NetworkConnctionSearcher = new ManagementObjectSearcher("SELECT RemoteName FROM win32_NetworkConnection WHERE LocalName = '" + sFilePath.Substring(0, 2).Replace(@"\", @"\\").Replace("'", @"\'") + "'");
                // Only the first matching connection is used. Its RemoteName gets the rest of the
                // path after the drive appended.
                foreach (ManagementObject manager in win32NetworkConnctionSearcher.Get())
                {
                    string remotePath = manager["RemoteName"] as string;
                    remotePath += sFilePath.Substring(2);
                    return remotePath;
                }
                return sFilePath;
            }
            catch (Exception ex)
            {
                return sFilePath;
            }
        }

        /// <summary>
        /// Deletes the named Win32_Share through WMI and returns the method's ReturnValue. An
        /// exception, for example when no such share exists, also returns 0, which is the same
        /// value WMI returns for success.
        /// </summary>
        private static int DeleteShare(string shareName)
        {
            try
            {
                using (ManagementObject share = new ManagementObject("root\\cimv2", "Win32_Share.Name='" + shareName + "'", null))
                {
                    ManagementBaseObject outParams = share.InvokeMethod("delete", null, null);
                    return (int)(uint)outParams.Properties["ReturnValue"].Value;
                }
            }
            catch (Exception e)
            {
                return 0;
            }
        }

        /// <summary>
        /// Creates a disk share (Type 0) for the folder with no user limit. It then grants EVERYONE
        /// full share access and adds the NTFS rules of gp_ApplyFolderPermission. Returns 1 on
        /// success, and 0 when Create reports a non-zero code or anything throws; after a non-zero
        /// code no permissions are set.
        /// </summary>
        private static int ff_ShareFolder(string pFolderPath, string pShareName, string pDescription)
        {

            try
            {
                ManagementClass win32Share = new ManagementClass("Win32_Share");
                ManagementBaseObject inputArgs = win32Share.GetMethodParameters("Create");
                inputArgs["Description"] = pDescription;
                inputArgs["Name"] = pShareName;
                inputArgs["Path"] = pFolderPath;
                inputArgs["Type"] = 0;
                inputArgs["MaximumAllowed"] = null;
                inputArgs["Password"] = null;
                inputArgs["Access"] = null;

                ManagementBaseObject outParams = win32Share.InvokeMethod("Create", inputArgs, null);
                if ((uint)outParams.Properties["ReturnValue"].Value != 0)
                    return 0;
                fp_SetSharedFolderPermissions(pShareName, pDescription, "EVERYONE");

                DirectoryInfo di = new DirectoryInfo(pFolderPath);
                gp_ApplyFolderPermission(di);
                return 1;
            }
            catch (Exception e)
            {
                return 0;
            }
        }

        /// <summary>
        /// Replaces the share's security with one ACE that gives the account full control,
        /// inherited by files and folders, through Win32_Share.SetShareInfo. The account name is
        /// translated to a SID and passed as bytes inside a Win32_Trustee. Returns '1' once the
        /// call has been made, and '0' if anything throws.
        /// </summary>
        public static string fp_SetSharedFolderPermissions(string pShareName, string pDescription, string pSharePermissionName)
        {
            try
            {
                ManagementClass m_win32Share = new ManagementClass("Win32_Share");

                NTAccount f = new NTAccount(pSharePermissionName);
                SecurityIdentifier s = (SecurityIdentifier)f.Translate(typeof(SecurityIdentifier));
                byte[] sidArray = new byte[s.BinaryLength];
                s.GetBinaryForm(sidArray, 0);

                //Trustee object
                ManagementObject Trustee = new ManagementClass(new ManagementPath("Win32_Trustee"), null);
                Trustee["Name"] = pSharePermissionName;
                Trustee["SID"] = sidArray;

                //ACE object
                ManagementObject ACE = new ManagementClass(new ManagementPath("Win32_Ace"), null);

                ACE["AccessMask"] = 2032127;//2032127 gives Full CONTROL;1245631 gives Change Permission
                ACE["AceFlags"] = AceFlags.ObjectInherit | AceFlags.ContainerInherit;
                ACE["AceType"] = AceType.AccessAllowed;
                ACE["Trustee"] = Trustee;


                //SecurityDescriptor object
                ManagementObject SecurityDescriptor = new ManagementClass(new ManagementPath("Win32_SecurityDescriptor"), null);
                SecurityDescriptor["ControlFlags"] = 4; //SE_DACL_PRESENT 
                SecurityDescriptor["DACL"] = new object[] { ACE }; //Add to DACL 

                ManagementObject objFolderShare = new ManagementObject(m_win32Share.Path + ".Name='" + pShareName + "'");
                // Int32.MaxValue is passed as the MaximumAllowed argument, together with the
                // description and the new security descriptor.
                objFolderShare.InvokeMethod("SetShareInfo", new object[] { Int32.MaxValue, pDescription, SecurityDescriptor });
                return "1";
            }
            catch (Exception e)
            {
                return "0";
            }
        }

        /// <summary>
        /// Shares the local folder under the fixed name AO2012_Docs and returns
        /// \\&lt;IPv4&gt;\AO2012_Docs. Any existing share with that name is deleted first, so
        /// Create does not fail on a name already in use. The share is then found again by its
        /// path. Any exception returns the input path.
        /// </summary>
        public static string ConvertLocalFilePathsToUNCPath(string sharedFolderpath)
        {
            try
            {
                DeleteShare("AO2012_Docs");
                ff_ShareFolder(sharedFolderpath, "AO2012_Docs", "");

                string ServerPath = ConvertLocalFolderPathToIPBasedUNCPath(sharedFolderpath);
                string UNCPath = ServerPath;

                return UNCPath;
            }
            catch (Exception ex)
            {
                return sharedFolderpath;
            }
        }
        /// <summary>
        /// Finds a share whose path equals the folder and builds \\&lt;first IPv4 of this
        /// host&gt;\&lt;share name&gt;. If no share matches, it returns an empty string. An
        /// exception, including ReturnMachineIP finding no IPv4 address, returns the input
        /// unchanged.
        /// </summary>
        public static string ConvertLocalFolderPathToIPBasedUNCPath(string localFolderName)
        {
            try
            {
                string networkpath = string.Empty;
                ManagementObjectSearcher search =
                        new ManagementObjectSearcher(
                        "SELECT Name FROM Win32_share WHERE path ='" +
                        localFolderName.Replace(@"\", @"\\").Replace("'", @"\'") + "'");
                ManagementObjectCollection shares = search.Get();

                if (shares.Count != 0)
                {
                    foreach (ManagementObject share in shares)
                    {
                        string computerIP = ReturnMachineIP().ToString();
                        networkpath = share["Name"] as string;
                        networkpath = @"\\" + computerIP + @"\" + networkpath;
                        return networkpath;
                    }
                }
                return networkpath;

            }
            catch (Exception ex)
            {
                return localFolderName;
            }
        }
        /// <summary>
        /// Resolves this machine's host name through DNS and returns the first IPv4 address in the
        /// list, in the order the resolver gives. Throws ApplicationException when the list has no
        /// IPv4 address.
        /// </summary>
        static System.Net.IPAddress ReturnMachineIP()
        {
            string streHostName = System.Net.Dns.GetHostName();
            System.Net.IPHostEntry ipEntry = System.Net.Dns.GetHostEntry(streHostName);
            System.Net.IPAddress[] addr = ipEntry.AddressList;

            System.Net.IPAddress ipv4Address = null;

            foreach (System.Net.IPAddress adrress in addr)
            {
                if (adrress.AddressFamily == AddressFamily.InterNetwork)
                {
                    ipv4Address = adrress;
                    break;
                }
            }

            if (ipv4Address == null)
            {
                throw new ApplicationException("You have no IP of Version 4.Server can not run witout it");
            }

            return ipv4Address;
        }

        /// <summary>
        /// Adds Allow rules on the folder for the machine's ASPNET account, NETWORK SERVICE, IUSR
        /// (read and execute only) and IIS_IUSRS. Each account gets a rule for the folder and a
        /// second rule; the second is inherit-only for files and subfolders except for IIS_IUSRS.
        /// Each account has its own try, so an account unknown on this machine skips only that
        /// account. GetAccessControl sits outside the tries, so an unreadable folder throws to the
        /// caller.
        /// </summary>
        public static void gp_ApplyFolderPermission(DirectoryInfo pdInfo)
        {
            DirectorySecurity dSecurity = pdInfo.GetAccessControl();
            try
            {
                dSecurity.AddAccessRule(new FileSystemAccessRule(Environment.MachineName.ToString() + "\\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow));
                dSecurity.AddAccessRule(new FileSystemAccessRule(Environment.MachineName.ToString() + "\\ASPNET", FileSystemRights.FullControl, InheritanceFlags.ObjectInherit | InheritanceFlags.ContainerInherit, PropagationFlags.InheritOnly, AccessControlType.Allow));
                // dSecurity is shared by all four blocks, so each SetAccessControl writes the
                // rules of every account added so far.
                pdInfo.SetAccessControl(dSecurity);
            }
            catch (Exception ex)
            {
            }
            try
            {
                dSecurity.AddAccessRule(new FileSystemAccessRule(@"NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow));
                dSecurity.AddAccessRule(new FileSystemAccessRule(@"NETWORK SERVICE", FileSystemRights.FullControl, InheritanceFlags.ObjectInherit | InheritanceFlags.ContainerInherit, PropagationFlags.InheritOnly, AccessControlType.Allow));
                pdInfo.SetAccessControl(dSecurity);
            }
            catch (Exception ex)
            {
            }
            try
            {
                dSecurity.AddAccessRule(new FileSystemAccessRule("IUSR", FileSystemRights.ReadAndExecute, AccessControlType.Allow));
                dSecurity.AddAccessRule(new FileSystemAccessRule("IUSR", FileSystemRights.ReadAndExecute, InheritanceFlags.ObjectInherit | InheritanceFlags.ContainerInherit, PropagationFlags.InheritOnly, AccessControlType.Allow));
                pdInfo.SetAccessControl(dSecurity);
            }
            catch (Exception ex)
            {
            }
            try
            {
                dSecurity.AddAccessRule(new FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow));
                dSecurity.AddAccessRule(new FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, InheritanceFlags.None, PropagationFlags.InheritOnly, AccessControlType.Allow));
                pdInfo.SetAccessControl(dSecurity);
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Adds one rule per account to the file: full control for NETWORK SERVICE and the
        /// machine's ASPNET and IIS_IUSRS, and read and execute for IUSR. Each rule rereads and
        /// rewrites the file's ACL in its own try, so a missing account or an error skips only that
        /// rule.
        /// </summary>
        public static void gp_ApplyFolderFilePermission(string pstrFilePathAndName)
        {
            try
            {
                FileSecurity fSecurity = null;
                fSecurity = File.GetAccessControl(pstrFilePathAndName);
                FileSystemAccessRule fsrfUser = new FileSystemAccessRule(@"NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsrfUser);
                File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception ex)
            {

            }
            try
            {
                FileSecurity fSecurity = null;
                fSecurity = File.GetAccessControl(pstrFilePathAndName);
                FileSystemAccessRule fsrfUser = new FileSystemAccessRule(Environment.MachineName.ToString() + "\\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsrfUser);
                File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception ex)
            {
            }

            try
            {
                FileSecurity fSecurity = null;
                fSecurity = File.GetAccessControl(pstrFilePathAndName);
                FileSystemAccessRule fsrfUser = new FileSystemAccessRule(Environment.MachineName.ToString() + "\\IUSR", FileSystemRights.ReadAndExecute, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsrfUser);
                File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception ex)
            {
            }
            try
            {
                FileSecurity fSecurity = null;
                fSecurity = File.GetAccessControl(pstrFilePathAndName);
                FileSystemAccessRule fsrfUser = new FileSystemAccessRule(Environment.MachineName.ToString() + "\\IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsrfUser);
                File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Picks the chain of yearly updates from ol_client.major_version. Below 2014 it runs 2013,
        /// 2014, 2015 and 2016; below 2015 it runs 2014 onward; anything else runs only 2016.
        /// &amp;= does not short-circuit, so every step in the chain runs even after one fails, and
        /// the result is true only if all succeed. A missing or non-numeric version throws and
        /// returns false.
        /// </summary>
        private bool ff_ApplyUpdates()
        {
            try
            {
                string _MajorVer = new OleDbCommand { Connection = cnDestination, CommandText = "SELECT major_version FROM ol_client" }.ExecuteScalar().ToString();
                bool _updatesOk = true;
                if (int.Parse(_MajorVer) < 2014)
                {
                    _updatesOk &= ff_ApplyUpdates2013();
                    _updatesOk &= ff_ApplyUpdates2014();
                    _updatesOk &= ff_ApplyUpdates2015();
                    _updatesOk &= ff_ApplyUpdates2016();

                }
                else if (int.Parse(_MajorVer) < 2015)
                {
                    _updatesOk &= ff_ApplyUpdates2014();
                    _updatesOk &= ff_ApplyUpdates2015();
                    _updatesOk &= ff_ApplyUpdates2016();

                }
                else
                {
                    _updatesOk &= ff_ApplyUpdates2016();
                }
                return _updatesOk;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary> 
        /// Applying the Updates for Archioffice 2013
        /// </summary>
        private bool ff_ApplyUpdates2013()
        {
            // Each minor-version block below runs only when ol_client.minor_version is under its
            // build number, and most then record that build with fp_UpdateAppVersion, so a rerun
            // skips the blocks already done. The steps after the last block run on every call. Any
            // exception writes its cause to Errfile and returns false, and a missing script file
            // returns false at once.
            int _MinorVer;
            int _secReportCount;
            DataRowCollection _dr_rows;
            string _repID;
            OleDbCommand _dcmd = new OleDbCommand();

            // The progress form shows one fixed step while the updates run.
            objProgress.progRecords.Maximum = 1;
            objProgress.progTables.Value = TABLE;
            objProgress.lblTableName.Text = "Applying 2013 Updates..";
            objProgress.txtProg.Text = "Applying 2013 Updates..";
            objProgress.progRecords.Value = 1;
            Application.DoEvents();

            try
            {
                _dcmd.Connection = cnDestination;
                // Table Structure changed (Identity Column added). Archioffice 2012 Import was not working while trying to import records from EVENT table
                //to overcome this error, droping and recreating the table again and then importing all the datafiles.
                _dcmd.CommandText = "SET IDENTITY_INSERT event_temp ON";
                // The event swap has no inner try here: the copy into event_temp must finish
                // before event is dropped and event_temp is renamed, and if event_temp is missing
                // the whole routine fails and returns false.
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "INSERT INTO event_temp(";
                _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                _dcmd.CommandText += ") SELECT ";
                _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                // HOLDLOCK TABLOCKX holds an exclusive lock on event for the whole copy, so no
                // rows change between the copy and the drop.
                _dcmd.CommandText += " FROM event WITH (HOLDLOCK TABLOCKX)";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "SET IDENTITY_INSERT event_temp OFF";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "DROP TABLE event";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "EXECUTE sp_rename N'dbo.event_temp', N'event', 'OBJECT';";
                _dcmd.ExecuteNonQuery();


                // major_version is written before the minor blocks run. The later yearly routines
                // overwrite it.
                _dcmd.CommandText = "UPDATE ol_client SET  major_version = 2013;";
                _dcmd.ExecuteNonQuery();

                _dcmd.CommandText = "SELECT minor_version FROM ol_client";
                _MinorVer = int.Parse(_dcmd.ExecuteScalar().ToString());

                // Archioffice 2012 Lock issues. Making OL_client row 1st user licensed so not locked.
                string UserName = "";
                // Finds one user whose privileges are all allowed and who is never deleted, active
                // and licensed. All users are then unlicensed, and that one user alone is made
                // active and licensed. If no user matches, ExecuteScalar returns null, ToString
                // throws and the routine returns false.
                _dcmd.CommandText = "SELECT TOP 1 U.USER_ID FROM user_table U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                _dcmd.CommandText += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1 ";
                UserName = _dcmd.ExecuteScalar().ToString();
                _dcmd.CommandText = "UPDATE user_table set is_licensed=0;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE user_table set is_active=1,is_deleted=null,is_licensed=1 where user_id='" + UserName + "';";
                _dcmd.ExecuteNonQuery();

                //Data not showing up in private folder for converted files
                if (_MinorVer < 217)
                {
                    _dcmd.CommandText = "UPDATE pref_document_template SET pref_document_type_id = '00000000-0000-0000-0000-000000000000' WHERE pref_document_type_id IS NULL;";
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(217);
                }
                // Top-level phases without a display name are read first and then given their own
                // phase name. fp_UpdateChildren then walks down from each of them, so children get
                // 'parent:child' names.
                if (_MinorVer < 218)
                {
                    // Populate clc_display_phasename - One Time Update
                    DataTable _dt = new DataTable();
                    OleDbDataAdapter _da = new OleDbDataAdapter();
                    _dcmd.CommandText = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id IS NULL";
                    _da.SelectCommand = _dcmd;
                    _da.Fill(_dt);
                    _dcmd.CommandText = "UPDATE project_phase SET clc_display_phasename = phase_name WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id IS NULL";
                    _dcmd.ExecuteNonQuery();
                    // Populate Children
                    if (_dt != null && _dt.Rows.Count > 0)
                    {
                        foreach (DataRow _dr in _dt.Rows)
                        {
                            fp_UpdateChildren(_dr["project_phase_id"].ToString());
                        }
                    }
                    fp_UpdateAppVersion(218);
                }
                if (_MinorVer < 223)
                {
                    _dcmd.CommandText = "UPDATE time_expense SET flag_employee_reimbursable  = 0 WHERE flag_employee_reimbursable IS NULL;";
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(223);
                }
                if (_MinorVer < 224)
                {
                    _dcmd.CommandText = "UPDATE invoice_lineitems SET flag_show_on_invoice  = 1;";
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(224);
                }
                if (_MinorVer < 226)
                {
                    // Time part of Slip Date needs to be removed upon Importing into AO2012
                    _dcmd.CommandText = "UPDATE time_expense SET slip_date=DATEADD(D, 0, DATEDifF(D, 0, slip_date));";
                    // DATEADD(D, 0, DATEDIFF(D, 0, x)) drops the time part: a slip stamped at
                    // 15:30 becomes midnight of the same day.
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(226);
                }
                if (_MinorVer < 246)
                {
                    // Fills default invoice settings on project_bill wherever a column is NULL.
                    // Values that are already set are kept.
                    _dcmd.CommandText = "UPDATE project_bill SET invoice_summarize_by = 0 WHERE invoice_summarize_by IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET flag_invoice_time = 1 WHERE flag_invoice_time IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET invoice_time_method = 0 WHERE invoice_time_method IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET flag_invoice_time_showhrs = 1 WHERE flag_invoice_time_showhrs IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET flag_invoice_time_showrate = 1 WHERE flag_invoice_time_showrate IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET flag_invoice_exp = 1 WHERE flag_invoice_exp IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET invoice_exp_method = 0 WHERE invoice_exp_method IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET flag_invoice_exp_qtyrate = 0 WHERE flag_invoice_exp_qtyrate IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET invoice_balance_due = 1 WHERE invoice_balance_due IS NULL";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE project_bill SET invoice_method = 'Hourly Rate' WHERE invoice_method IS NULL";
                    _dcmd.ExecuteNonQuery();

                    fp_UpdateAppVersion(246);
                }
                if (_MinorVer < 248)
                {
                    // A missing script file ends the whole routine with false, so the blocks and
                    // steps after it do not run.
                    if (!File.Exists(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER.sql"))
                    {
                        Errfile.WriteLine(@"Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER.sql");

                        return false;
                    }

                    _dcmd.Connection = cnDestination;
                    // The script text runs first to create the stored procedure, and the procedure
                    // is then called with a 600-second timeout. An error in either step is logged,
                    // and the build is still recorded.
                    _dcmd.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER.sql");
                    try
                    {
                        _dcmd.ExecuteNonQuery();
                        _dcmd.CommandType = CommandType.StoredProcedure;
                        _dcmd.CommandTimeout = 600;
                        _dcmd.CommandText = "SETINVSORT";
                        _dcmd.ExecuteNonQuery();
                    }
                    catch (Exception ex)
                    {
                        Errfile.WriteLine("Error in ff_ApplyUpdates2013 - Update 248: Cause: " + (ex.InnerException ?? ex).ToString());
                    }
                    fp_UpdateAppVersion(248);
                }
                if (_MinorVer < 256)
                {
                    _dcmd.Connection = cnDestination;
                    // CommandType is set back to Text because an earlier block may have left it as
                    // StoredProcedure.
                    _dcmd.CommandType = CommandType.Text;
                    // Removes every single quote from project names; for example "Owner's Suite"
                    // becomes "Owners Suite".
                    _dcmd.CommandText = "UPDATE project SET project_name = REPLACE(project_name, '''', '');";
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(256);
                }
                if (_MinorVer < 274)
                {
                    if (!File.Exists(Application.StartupPath + @"\Script\SP_SETTASKSORT.sql"))
                    {
                        Errfile.WriteLine(@"Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_SETTASKSORT.sql");

                        return false;
                    }
                    _dcmd.Connection = cnDestination;
                    _dcmd.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_SETTASKSORT.sql");
                    try
                    {
                        _dcmd.ExecuteNonQuery();
                        _dcmd.CommandType = CommandType.StoredProcedure;
                        _dcmd.CommandTimeout = 600;
                        _dcmd.CommandText = "SETTASKSORT";
                        _dcmd.ExecuteNonQuery();
                    }
                    catch (Exception ex)
                    {
                        Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 274, Cause: " + (ex.InnerException ?? ex).ToString());
                    }
                    fp_UpdateAppVersion(274);
                }

                if (_MinorVer < 276)
                {
                    if (!File.Exists(Application.StartupPath + @"\Script\SP_CORRECTTASKSORT.sql"))
                    {
                        Errfile.WriteLine(@"Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_CORRECTTASKSORT.sql");

                        return false;
                    }
                    _dcmd.Connection = cnDestination;
                    _dcmd.CommandType = CommandType.Text;
                    _dcmd.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_CORRECTTASKSORT.sql");
                    try
                    {
                        _dcmd.ExecuteNonQuery();
                        _dcmd.CommandType = CommandType.StoredProcedure;
                        _dcmd.CommandTimeout = 600;
                        _dcmd.CommandText = "SP_CORRECTTASKSORT";
                        _dcmd.ExecuteNonQuery();
                    }
                    catch (Exception ex)
                    {
                        Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 276, Cause: " + (ex.InnerException ?? ex).ToString());
                    }

                    fp_UpdateAppVersion(276);
                }
                if (_MinorVer < 277)
                {
                    _dcmd.Connection = cnDestination;
                    _dcmd.CommandType = CommandType.Text;
                    // Deletes user report grants that point to a missing report or to an id at or
                    // above the given value, then grants with no client id. The same cleanup
                    // follows for security_group_report.
                    _dcmd.CommandText = "DELETE FROM user_security_report WHERE report_id NOT IN (SELECT report_id from report) OR report_id >= '00000099-0000-0000-0000-000000000000'; ";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; ";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "DELETE FROM Security_Group_Report WHERE report_id NOT IN (SELECT report_id FROM report)  OR report_id >= '00000099-0000-0000-0000-000000000000'; ";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "SELECT COUNT(*) FROM security_group_report WHERE report_id IN('00000099-0000-0000-0000-000000000000',   '00000100-0000-0000-0000-000000000000', '00000101-0000-0000-0000-000000000000');";
                    // Group grants are created only when no group has any of the three reports
                    // yet. Every group then gets one row for each of those reports that exists in
                    // report. With no security_group rows, gf_GetDataRows returns null and the
                    // loop throws.
                    _secReportCount = int.Parse(_dcmd.ExecuteScalar().ToString());
                    _dr_rows = gf_GetDataRows("SELECT report_id FROM report where report_id IN ('00000099-0000-0000-0000-000000000000',   '00000100-0000-0000-0000-000000000000', '00000101-0000-0000-0000-000000000000') ORDER BY report_id ;");
                    _repID = "";
                    if (_secReportCount == 0)
                    {
                        DataRowCollection _src_rows = gf_GetDataRows("SELECT * FROM security_group;");
                        for (int i = 0; i < _src_rows.Count; i++)
                        {
                            for (int j = 0; _dr_rows != null && j < _dr_rows.Count; j++)
                            {
                                if (_dr_rows != null && _dr_rows.Count > 0)
                                {
                                    if (_dr_rows[j]["report_id"] != null && _dr_rows[j]["report_id"].ToString() != "")
                                    {
                                        _repID = _dr_rows[j]["report_id"].ToString();
                                    }
                                    else
                                        _repID = Guid.Empty.ToString();
                                }
                                _dcmd.CommandText = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) ";
                                _dcmd.CommandText += " VALUES ('" + Guid.NewGuid().ToString() + "',";
                                _dcmd.CommandText += "'" + _repID + "',";
                                _dcmd.CommandText += "'" + _src_rows[i]["security_group_id"].ToString() + "',";
                                _dcmd.CommandText += "1,";
                                _dcmd.CommandText += "1);";
                                _dcmd.ExecuteNonQuery();
                            }
                        }
                    }
                    _dcmd.CommandText = "SELECT COUNT(*) FROM user_security_report WHERE report_id IN('00000099-0000-0000-0000-000000000000',   '00000100-0000-0000-0000-000000000000', '00000101-0000-0000-0000-000000000000');";
                    _secReportCount = int.Parse(_dcmd.ExecuteScalar().ToString());

                    // Same rule for users: when no user has these reports, every user gets a grant
                    // for each existing one, and a blank user_id falls back to g_AdminUser. For
                    // example, 4 users and 3 reports give 12 rows.
                    if (_secReportCount == 0)
                    {
                        string _securityGroupId = string.Empty;
                        DataRowCollection _usr_rows = gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;");
                        for (int j = 0; j < _usr_rows.Count; j++)
                        {
                            if (_usr_rows[j]["user_id"] != null && _usr_rows[j]["user_id"].ToString() != "")
                            {
                                _securityGroupId = _usr_rows[j]["user_id"].ToString();
                            }
                            else
                                _securityGroupId = g_AdminUser;

                            for (int i = 0; _dr_rows != null && i < _dr_rows.Count; i++)
                            {
                                if (_dr_rows != null && _dr_rows.Count > 0)
                                {
                                    if (_dr_rows[i]["report_id"] != null && _dr_rows[i]["report_id"].ToString() != "")
                                    {
                                        _repID = _dr_rows[i]["report_id"].ToString();
                                    }
                                    else
                                        _repID = Guid.Empty.ToString();
                                }
                                _dcmd.CommandText = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) ";
                                _dcmd.CommandText += " VALUES ('" + Guid.NewGuid().ToString() + "',";
                                _dcmd.CommandText += "'" + _repID + "',";
                                _dcmd.CommandText += "'" + _securityGroupId + "',";
                                _dcmd.CommandText += "1,";
                                _dcmd.CommandText += "1,";
                                _dcmd.CommandText += "NULL);";
                                _dcmd.ExecuteNonQuery();
                            }
                        }
                    }

                    // Populate INVOICE_TITLE in Invoice from project_bill 
                    _dcmd.CommandText = "UPDATE invoice SET INVOICE_TITLE = PB.INVOICE_TITLE FROM project_bill PB INNER JOIN invoice I ON PB.project_id = I.project_id";
                    // Copies each project's invoice title onto its invoices. The 288 block runs
                    // the same statement again.
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(277);
                }

                if (_MinorVer < 288)
                {
                    _dcmd.Connection = cnDestination;
                    _dcmd.CommandText = "UPDATE invoice SET INVOICE_TITLE = PB.INVOICE_TITLE FROM project_bill PB INNER JOIN invoice I ON PB.project_id = I.project_id";
                    _dcmd.ExecuteNonQuery();


                    _dcmd.Connection = cnDestination;
                    // Replaces NULL in the seven req_hours columns with 0.
                    _dcmd.CommandText = "UPDATE user_hr SET req_hours1 = ISNULL( req_hours1,0), req_hours2 = ISNULL(req_hours2,0), ";
                    _dcmd.CommandText += "req_hours3 = ISNULL(req_hours3,0), req_hours4 = ISNULL(req_hours4,0), req_hours5 = ISNULL(req_hours5,0), req_hours6 = ISNULL(req_hours6,0), req_hours7 = ISNULL(req_hours7,0);";
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(288);
                }
                // Invoice Sort Order - Generate invoice_options table.
                DataTable _InvoiceDT = new DataTable();
                DataTable _invoiceOptionsDT = new DataTable();
                OleDbDataAdapter _Inv_da = new OleDbDataAdapter();
                int _TotRowCount = 0;
                _dcmd.Connection = cnDestination;
                // Runs on every call. Each invoice gets one invoice_options row copied from the
                // project_bill of its project, with no check for rows that already exist. An
                // invoice whose project has no project_bill row gets none.
                _dcmd.CommandText = "SELECT I.invoice_id, PB.* FROM project_bill PB INNER JOIN invoice I on PB.project_id = I.project_id";
                _Inv_da.SelectCommand = _dcmd;
                _Inv_da.Fill(_InvoiceDT);
                _dcmd.CommandText = "SELECT * FROM invoice_options WHERE 1=2";
                _Inv_da.SelectCommand = _dcmd;
                // The builder derives its INSERT from the empty invoice_options SELECT set just
                // before it, so the adapter inserts into invoice_options.
                OleDbCommandBuilder _Invoicebuilder = new OleDbCommandBuilder(_Inv_da);
                _Inv_da.Fill(_invoiceOptionsDT);

                objProgress.lblTableName.Text = "Upgrading Table invoice_options..";
                // The form is shown here even for archive runs.
                objProgress.Show();
                objProgress.progRecords.Maximum = _InvoiceDT.Rows.Count + 1;
                foreach (DataRow _dr in _InvoiceDT.Rows)
                {
                    DataRow _newdr = _invoiceOptionsDT.NewRow();
                    _newdr["invoice_options_id"] = Guid.NewGuid();
                    _newdr["invoice_id"] = _dr["invoice_id"];
                    _newdr["project_id"] = _dr["project_id"];
                    _newdr["ol_client_id"] = _dr["ol_client_id"];
                    _newdr["charge_status"] = _dr["charge_status"];
                    _newdr["flag_compound_interest"] = _dr["flag_compound_interest"];
                    _newdr["interest_rate"] = _dr["interest_rate"];
                    _newdr["interest_terms"] = _dr["interest_terms"];
                    _newdr["last_invoice_amount"] = _dr["last_invoice_amount"];
                    _newdr["last_invoice_date"] = _dr["last_invoice_date"];
                    _newdr["last_invoice_no"] = _dr["last_invoice_no"];
                    _newdr["payment_terms"] = _dr["payment_terms"];
                    _newdr["previous_balance"] = _dr["previous_balance"];
                    _newdr["project_balance_adjustment"] = _dr["project_balance_adjustment"];
                    _newdr["invoice_method"] = _dr["invoice_method"];
                    _newdr["flag_cap"] = _dr["flag_cap"];
                    _newdr["hourly_cap_amount"] = _dr["hourly_cap_amount"];
                    _newdr["adjustment_type"] = _dr["adjustment_type"];
                    _newdr["adjustment_by"] = _dr["adjustment_by"];
                    _newdr["adjustment_amount"] = _dr["adjustment_amount"];
                    _newdr["adjustment_apply_to"] = _dr["adjustment_apply_to"];
                    _newdr["adjustment_description"] = _dr["adjustment_description"];
                    _newdr["expense_markup_by"] = _dr["expense_markup_by"];
                    _newdr["expense_markup_amount"] = _dr["expense_markup_amount"];
                    _newdr["show_optional_report"] = _dr["show_optional_report"];
                    _newdr["flag_include_statement"] = _dr["flag_include_statement"];
                    _newdr["flag_show_retainer"] = _dr["flag_show_retainer"];
                    _newdr["invoice_report"] = _dr["invoice_report"];
                    _newdr["invoice_message"] = _dr["invoice_message"];
                    _newdr["invoice_title"] = _dr["invoice_title"];
                    _newdr["flag_invoice_msg_top"] = _dr["flag_invoice_msg_top"];
                    _newdr["tax_rate1"] = _dr["tax_rate1"];
                    _newdr["tax_rate2"] = _dr["tax_rate2"];
                    _newdr["unit_cost_size"] = _dr["unit_cost_size"];
                    _newdr["unit_cost_rate"] = _dr["unit_cost_rate"];
                    _newdr["unit_cost_units"] = _dr["unit_cost_units"];
                    _newdr["tax_method"] = _dr["tax_method"];
                    _newdr["tax_rate_time"] = _dr["tax_rate_time"];
                    _newdr["tax_rate_exp"] = _dr["tax_rate_exp"];
                    _newdr["flag_invoice_time"] = _dr["flag_invoice_time"];
                    _newdr["flag_invoice_time_showrate"] = _dr["flag_invoice_time_showrate"];
                    _newdr["flag_invoice_exp"] = _dr["flag_invoice_exp"];
                    _newdr["flag_invoice_time_showhrs"] = _dr["flag_invoice_time_showhrs"];
                    _newdr["invoice_time_method"] = _dr["invoice_time_method"];
                    _newdr["invoice_exp_method"] = _dr["invoice_exp_method"];
                    _newdr["invoice_summarize_by"] = _dr["invoice_summarize_by"];
                    _newdr["flag_invoice_exp_qtyrate"] = _dr["flag_invoice_exp_qtyrate"];
                    _newdr["flag_show_fee_calc"] = _dr["flag_show_fee_calc"];
                    _newdr["invoice_balance_due"] = _dr["invoice_balance_due"];
                    _newdr["dsedpe_rate"] = _dr["dsedpe_rate"];
                    _newdr["dsedpe_type"] = _dr["dsedpe_type"];
                    _newdr["poc_value"] = _dr["poc_value"];
                    _newdr["poc_percent"] = _dr["poc_percent"];
                    _newdr["poc_fees_clc"] = _dr["poc_fees_clc"];
                    _newdr["invoice_output"] = _dr["invoice_output"];
                    _invoiceOptionsDT.Rows.Add(_newdr);
                    // Each row is inserted on its own. A failure throws out of the routine to its
                    // catch.
                    _Inv_da.Update(_invoiceOptionsDT);
                    _invoiceOptionsDT.AcceptChanges();
                    _TotRowCount = _TotRowCount + 1;
                    objProgress.txtProg.Text = _TotRowCount.ToString() + "/" + _InvoiceDT.Rows.Count;
                    objProgress.progTables.Value = 100;
                    objProgress.progRecords.Value = _TotRowCount;
                    Application.DoEvents();
                }

                // Load System Reports from Master DB if new added..
                _dcmd.Connection = cnDestination;
                _dcmd.CommandType = CommandType.Text;
                // Deletes system reports unless IsCustom is 3, then loads the report rows again
                // from the master file.
                _dcmd.CommandText = "DELETE FROM [report] WHERE [flag_system]=1 AND ISNULL([IsCustom], 0) <> 3;";
                _dcmd.ExecuteNonQuery();
                LoadMasterDBSettings("report", "");

                _dcmd.CommandText = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; ";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "SELECT COUNT(*) FROM security_group_report WHERE report_id IN('00000102-0000-0000-0000-000000000000', ";
                _dcmd.CommandText += "'00000103-0000-0000-0000-000000000000', '00000104-0000-0000-0000-000000000000', '00000105-0000-0000-0000-000000000000', ";
                _dcmd.CommandText += "'00000112-0000-0000-0000-000000000000', '00000113-0000-0000-0000-000000000000', '00000114-0000-0000-0000-000000000000', ";
                _dcmd.CommandText += "'00000115-0000-0000-0000-000000000000', '00000116-0000-0000-0000-000000000000'";
                _dcmd.CommandText += ");";
                // Uses the same grant logic as the 277 block, for a second set of reports. This
                // part runs on every call.
                _secReportCount = int.Parse(_dcmd.ExecuteScalar().ToString());
                _dr_rows = gf_GetDataRows("SELECT report_id FROM report where report_id IN ('00000102-0000-0000-0000-000000000000', '00000103-0000-0000-0000-000000000000', '00000104-0000-0000-0000-000000000000', '00000105-0000-0000-0000-000000000000', '00000112-0000-0000-0000-000000000000', '00000113-0000-0000-0000-000000000000', '00000114-0000-0000-0000-000000000000', '00000115-0000-0000-0000-000000000000', '00000116-0000-0000-0000-000000000000') ORDER BY report_id ;");
                _repID = "";
                if (_secReportCount == 0)
                {
                    DataRowCollection _src_rows = gf_GetDataRows("SELECT * FROM security_group;");
                    for (int i = 0; i < _src_rows.Count; i++)
                    {
                        for (int j = 0; _dr_rows != null && j < _dr_rows.Count; j++)
                        {
                            if (_dr_rows != null && _dr_rows.Count > 0)
                            {
                                if (_dr_rows[j]["report_id"] != null && _dr_rows[j]["report_id"].ToString() != "")
                                {
                                    _repID = _dr_rows[j]["report_id"].ToString();
                                }
                                else
                                    _repID = Guid.Empty.ToString();
                            }
                            _dcmd.CommandText = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) ";
                            _dcmd.CommandText += " VALUES ('" + Guid.NewGuid().ToString() + "',";
                            _dcmd.CommandText += "'" + _repID + "',";
                            _dcmd.CommandText += "'" + _src_rows[i]["security_group_id"].ToString() + "',";
                            _dcmd.CommandText += "1,";
                            _dcmd.CommandText += "1);";
                            _dcmd.ExecuteNonQuery();
                        }
                    }
                }
                _dcmd.CommandText = "SELECT COUNT(*) FROM user_security_report WHERE report_id IN('00000102-0000-0000-0000-000000000000', '00000103-0000-0000-0000-000000000000', '00000104-0000-0000-0000-000000000000', '00000105-0000-0000-0000-000000000000', '00000112-0000-0000-0000-000000000000', '00000113-0000-0000-0000-000000000000', '00000114-0000-0000-0000-000000000000', '00000115-0000-0000-0000-000000000000', '00000116-0000-0000-0000-000000000000');";
                _secReportCount = int.Parse(_dcmd.ExecuteScalar().ToString());

                if (_secReportCount == 0)
                {
                    string _securityGroupId = string.Empty;
                    DataRowCollection _usr_rows = gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;");
                    for (int j = 0; j < _usr_rows.Count; j++)
                    {
                        if (_usr_rows[j]["user_id"] != null && _usr_rows[j]["user_id"].ToString() != "")
                        {
                            _securityGroupId = _usr_rows[j]["user_id"].ToString();
                        }
                        else
                            _securityGroupId = g_AdminUser;

                        for (int i = 0; _dr_rows != null && i < _dr_rows.Count; i++)
                        {
                            if (_dr_rows != null && _dr_rows.Count > 0)
                            {
                                if (_dr_rows[i]["report_id"] != null && _dr_rows[i]["report_id"].ToString() != "")
                                {
                                    _repID = _dr_rows[i]["report_id"].ToString();
                                }
                                else
                                    _repID = Guid.Empty.ToString();
                            }
                            _dcmd.CommandText = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) ";
                            _dcmd.CommandText += " VALUES ('" + Guid.NewGuid().ToString() + "',";
                            _dcmd.CommandText += "'" + _repID + "',";
                            _dcmd.CommandText += "'" + _securityGroupId + "',";
                            _dcmd.CommandText += "1,";
                            _dcmd.CommandText += "1,";
                            _dcmd.CommandText += "NULL);";
                            _dcmd.ExecuteNonQuery();
                        }
                    }
                }
                // Renames two privileges and their codes. fp_AddNewSecurities below looks these
                // privileges up by their new names.
                _dcmd.CommandText = "UPDATE security_privilege SET name ='Edit Time Slip(s) Bill Rate', code='edit_time_rate' where code='edit_rate'";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE security_privilege SET name ='Edit Time Slip(s) Cost Rate', code='edit_time_cost' where code='edit_cost'";
                _dcmd.ExecuteNonQuery();
                // Appends '\Templates2012' to the storage root unless the root already ends that
                // way, so a second run does not append it twice.
                _dcmd.CommandText = "UPDATE preferences SET doc_storage_path_win=doc_storage_path_win + '\\Templates2012' WHERE doc_storage_path_win NOT LIKE '%Templates2012'";
                _dcmd.ExecuteNonQuery();

                fp_AddNewSecurities();
                fp_AddHomeSettings();
                // Resets the minor version to 1, so the next yearly routine's blocks start from
                // the bottom.
                fp_UpdateAppVersion(1);

                return true;
            }
            catch (Exception ex)
            {
                Errfile.WriteLine("Error in ff_ApplyUpdates2013: Cause: " + (ex.InnerException ?? ex).ToString());
                return false;
            }
        }

        /// <summary>
        /// Reads the id of the first ol_client row and sets that row's minor_version to the build
        /// given. The update routines use this value as their progress marker.
        /// </summary>
        private void fp_UpdateAppVersion(int pUpdateBuild)
        {
            string _sql;
            string _OlClientID;
            OleDbCommand _dcmd = new OleDbCommand();
            _dcmd.Connection = cnDestination;
            _dcmd.CommandText = "SELECT id FROM ol_client;";
            _OlClientID = _dcmd.ExecuteScalar().ToString();
            _sql = "UPDATE ol_client ";
            _sql = _sql + "SET minor_version = " + pUpdateBuild.ToString();
            _sql = _sql + " WHERE id = '" + _OlClientID.ToString() + "';";
            _dcmd.CommandText = _sql;
            _dcmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Returns the whole file as one string. The file is opened outside the try, so a missing
        /// file throws to the caller; a read error returns an empty string.
        /// </summary>
        private string gf_ReadTextStreams(string pFilePath)
        {
            FileStream fs = new FileStream(pFilePath, FileMode.Open, FileAccess.Read);
            StreamReader sr = new StreamReader(fs);
            string st = "";
            try
            {
                sr.BaseStream.Seek(0, SeekOrigin.Begin);
                st = sr.ReadToEnd();
            }
            catch (Exception ex) { }
            finally
            {
                sr.Close();
                fs.Close();
            }
            return st;
        }

        /// <summary>
        /// Runs a query on cnDestination and returns its rows, or null when there are none. A
        /// caller that counts the result must handle null.
        /// </summary>
        public DataRowCollection gf_GetDataRows(string SQL)
        {
            OleDbDataAdapter objAdapter = new OleDbDataAdapter();
            OleDbCommand cmd = new OleDbCommand();
            cmd.Connection = cnDestination;
            cmd.CommandText = SQL;
            objAdapter.SelectCommand = cmd;
            DataTable dt = new DataTable();
            objAdapter.Fill(dt);
            if (dt != null && dt.Rows.Count > 0)
                return dt.Rows;
            else
                return null;
        }

        /// <summary>
        /// Builds display names down a phase tree, recursively. It first reads the children of
        /// pParentId that still lack a display name, then sets every child's name to parent name +
        /// ':' + own phase name, and only then recurses, so grandchildren read the name just
        /// written. Example: Design &gt; Schematic &gt; Review gives 'Design:Schematic' and
        /// 'Design:Schematic:Review'. Errors at any level are swallowed and stop that branch.
        /// </summary>
        private void fp_UpdateChildren(string pParentId)
        {
            OleDbDataAdapter _da = new OleDbDataAdapter();
            OleDbCommand _dcmd = new OleDbCommand();
            DataTable _dt = new DataTable();
            try
            {
                string _sSQL = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id =?";
                _dcmd.Connection = cnDestination;
                _dcmd.CommandText = _sSQL;
                _dcmd.Parameters.AddWithValue("?", pParentId ?? "");
                _da.SelectCommand = _dcmd;
                _da.Fill(_dt);

                _sSQL = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name FROM project_phase PP1 INNER JOIN project_phase PP2 ";
                // The single '?' parameter added above is reused by this UPDATE, which also has
                // one placeholder.
                _sSQL += "ON pp1.parent_id=pp2.project_phase_id WHERE pp1.parent_id =?";
                _dcmd.CommandText = _sSQL;
                _dcmd.ExecuteNonQuery();
                if (_dt != null && _dt.Rows.Count > 0)
                {
                    foreach (DataRow _dr in _dt.Rows)
                    {
                        fp_UpdateChildren(_dr["project_phase_id"].ToString());
                    }
                }
            }
            catch (Exception _Ex) { }
        }

        /// <summary>
        /// Copies every row of a table from MasterDB.cdb in the Script folder, opened with the ACE
        /// OLE DB provider, into the same table on cnDestination. whereClause is appended to the
        /// source SELECT exactly as given. Rows are added by ItemArray, so both tables must have
        /// the same column order. An Update failure is swallowed, and rows sent before the failing
        /// one stay inserted.
        /// </summary>
        private void LoadMasterDBSettings(string sTableName, string whereClause = "")
        {
            try
            {
                OleDbDataAdapter _da = new OleDbDataAdapter();
                OleDbCommand _cmd = new OleDbCommand();
                _cmd.Connection = cnDestination;
                string _MasterDBPath = Application.StartupPath + @"\Script\MasterDB.cdb";

                string strConnSource = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + _MasterDBPath;

                OleDbConnection _cnMaster = new OleDbConnection(strConnSource);
                _cnMaster.Open();
                string _SQL;
                _SQL = "SELECT * FROM " + sTableName + " " + whereClause + ";";

                DataTable dtSource = new DataTable();
                _cmd.Connection = _cnMaster;
                _cmd.CommandText = _SQL;
                _da.SelectCommand = _cmd;
                _da.Fill(dtSource);

                _SQL = "SELECT * FROM " + sTableName + " WHERE 1=2;";
                // Create DataSet Structure of the Archioffice2012 Returns No DataRows
                DataSet ds_DestDB = new DataSet();
                OleDbDataAdapter cmd_DestDB = new OleDbDataAdapter(_SQL, cnDestination);
                OleDbCommandBuilder _cb = new OleDbCommandBuilder(cmd_DestDB);
                _cmd.Connection = cnDestination;
                cmd_DestDB.Fill(ds_DestDB, sTableName);

                DataRow _drnew;
                for (int i = 0; i < dtSource.Rows.Count; i++)
                {
                    _drnew = ds_DestDB.Tables[sTableName].NewRow();
                    _drnew.BeginEdit();
                    // The row from NewRow is replaced here by the source row. Only its ItemArray
                    // is added below, which creates a fresh row in the destination table.
                    _drnew = dtSource.Rows[i];
                    _drnew.EndEdit();
                    ds_DestDB.Tables[sTableName].Rows.Add(_drnew.ItemArray);
                }

                try
                {
                    cmd_DestDB.Update(ds_DestDB, sTableName);
                    ds_DestDB.Tables[sTableName].AcceptChanges();
                }
                catch (Exception ex)
                {

                }
                ds_DestDB.Dispose();
                _cmd.Dispose();
                _cnMaster.Close();
                cmd_DestDB.Dispose();
            }
            catch (Exception _Ex) { }
        }

        /// <summary>
        /// Adds three privileges, then copies each user's setting of the time bill-rate and
        /// cost-rate privileges onto the new expense bill-rate and cost-rate privileges, then adds
        /// two more. It relies on the renames made just before it in ff_ApplyUpdates2013. Returns
        /// false on the first exception.
        /// </summary>
        private bool fp_AddNewSecurities()
        {
            try
            {
                fp_AddSecurityIntegrity("Edit Slip(s) Charge Status", "edit_charge_status");
                fp_AddSecurityIntegrity("Edit Expense Slip(s) Bill Rate", "edit_expense_rate");
                fp_AddSecurityIntegrity("Edit Expense Slip(s) Cost Rate", "edit_expense_cost");

                //Update User Security with Old Values
                OleDbCommand cmd = new OleDbCommand();
                cmd.Connection = cnDestination;
                // The subquery selects (is_allowed, user_id) for the time privilege. The join then
                // updates that user's row for the expense privilege and marks it custom.
                cmd.CommandText = "UPDATE user_security_privilege SET is_allowed = TBL.is_allowed, is_custom = 1 FROM " +
                    "(SELECT is_allowed, user_id FROM user_security_privilege USP INNER JOIN security_privilege SP ON USP.security_privilege_id = SP.security_privilege_id " +
                    " WHERE name ='Edit Time Slip(s) Bill Rate') TBL INNER JOIN user_security_privilege ON user_security_privilege.user_id = TBL.user_id WHERE " +
                    "user_security_privilege.security_privilege_id = (SELECT security_privilege_id FROM security_privilege WHERE name ='Edit Expense Slip(s) Bill Rate')";
                cmd.ExecuteNonQuery();

                cmd.CommandText = "UPDATE user_security_privilege SET is_allowed = TBL.is_allowed, is_custom = 1 FROM " +
                    "(SELECT is_allowed, user_id FROM user_security_privilege USP INNER JOIN security_privilege SP ON USP.security_privilege_id = SP.security_privilege_id " +
                    " WHERE name ='Edit Time Slip(s) Cost Rate') TBL INNER JOIN user_security_privilege ON user_security_privilege.user_id = TBL.user_id WHERE " +
                    "user_security_privilege.security_privilege_id = (SELECT security_privilege_id FROM security_privilege WHERE name ='Edit Expense Slip(s) Cost Rate')";
                cmd.ExecuteNonQuery();


                fp_AddSecurityIntegrity("Mark Slip(s) as Emp Reimb After Approval/Billed", "mark_reimbursable_after_AB");
                fp_AddSecurityIntegrity("Mark Slip(s) as Emp Paid Out After Approval/Billed", "mark_paid_out_after_AB");
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Inserts one privilege under the given category id, then one allowed grant for each
        /// security group and one for each user. The VALUES lists are positional, so they depend on
        /// the column order of those three tables. Nothing checks for an existing code, so each
        /// call adds another privilege row.
        /// </summary>
        private bool fp_AddSecurityIntegrity(string pName, string pCode, string pCategoryID = "0000000A-0000-0000-0000-000000000000")
        {
            string sSQL;
            string strSecurityID;
            OleDbCommand cmd = new OleDbCommand();
            OleDbDataAdapter dadap = new OleDbDataAdapter("SELECT security_group_id FROM [security_group]", cnDestination);
            DataTable tbl = new DataTable();
            dadap.Fill(tbl);
            cmd.Connection = cnDestination;
            strSecurityID = System.Guid.NewGuid().ToString();
            sSQL = "INSERT INTO security_privilege VALUES ('" + strSecurityID + "', '" + pCategoryID + "' , '" + pName + "', '" + pCode + "');";
            cmd.CommandText = sSQL;
            cmd.ExecuteNonQuery();
            foreach (DataRow row in tbl.Rows)
            {
                sSQL = "INSERT INTO security_group_privilege VALUES ('" + System.Guid.NewGuid().ToString() + "', '" + row["security_group_id"].ToString() + "', '" + strSecurityID + "', '1', 1);";
                cmd.CommandText = sSQL;
                cmd.ExecuteNonQuery();
            }
            tbl = new DataTable();
            dadap.SelectCommand.CommandText = "SELECT user_id FROM user_table";
            dadap.Fill(tbl);
            foreach (DataRow row in tbl.Rows)
            {
                sSQL = "INSERT INTO user_security_privilege VALUES ('" + System.Guid.NewGuid().ToString() + "', '" + strSecurityID + "', 1, '" + row["user_id"].ToString() + "', 1, null);";
                cmd.CommandText = sSQL;
                cmd.ExecuteNonQuery();
            }
            return true;
        }

        /// <summary>
        /// Makes sure every user has a home row for every home_master form, inserting only the
        /// missing pairs. Forms whose upper-cased name is in the list get flag_system 1, all others
        /// 0. Returns false on the first exception, which leaves the remaining pairs unchecked.
        /// </summary>
        private bool fp_AddHomeSettings()
        {
            try
            {
                string sSQL;
                DataTable tblUser = new DataTable();
                DataTable tblHomeMaster = new DataTable();
                OleDbDataAdapter dadap = new OleDbDataAdapter("", cnDestination);
                OleDbCommand cmd;
                int count = 0;
                List<string> systemTypeformsList;

                sSQL = "SELECT User_id FROM User_table";
                dadap.SelectCommand.CommandText = sSQL;
                dadap.Fill(tblUser);

                sSQL = "SELECT * FROM home_master";
                dadap.SelectCommand.CommandText = sSQL;
                dadap.Fill(tblHomeMaster);

                cmd = cnDestination.CreateCommand();

                count = 0;

                systemTypeformsList = new List<string>() {
                    "NEWS",
                    "TIMEEXPENSE",
                    "APPOINTMENTS",
                    "TODO",
                    "INVOICING",
                    "PROFITABILITY",
                    "PAYMENTS",
                    "CONNECTED USERS"
                };

                foreach (DataRow rowUser in tblUser.Rows)
                {
                    foreach (DataRow rowHomeMaster in tblHomeMaster.Rows)
                    {
                        cmd.CommandText = "SELECT isnull(count(*),0) from home where user_id='" + rowUser["User_id"].ToString() + "' AND home_master_id='" + rowHomeMaster["home_master_id"].ToString() + "'";
                        count = int.Parse(cmd.ExecuteScalar().ToString());
                        if (count == 0)
                        {
                            //Insert the values in home table
                            cmd.CommandText = "INSERT INTO home(home_id, home_name, home_master_id, user_id, flag_system, ol_client_id)" +
                                "VALUES(newid(), '" + rowHomeMaster["form_name"].ToString() + "', '" + rowHomeMaster["home_master_id"].ToString() + "', '" + rowUser["User_id"].ToString() + "', ";

                            if (systemTypeformsList.Contains(rowHomeMaster["form_name"].ToString().ToUpper()))
                                cmd.CommandText += "1";
                            else
                                cmd.CommandText += "0";

                            cmd.CommandText += ", 1);";
                            count = cmd.ExecuteNonQuery();
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary> 
        /// Applying the Updates for Archioffice 2014
        /// </summary>
        private bool ff_ApplyUpdates2014()
        {
            // Follows the same layout as the 2013 routine: event swap, licence reset, minor-gated
            // fixes, then steps that run on every call. Here the event swap has its own try, so a
            // missing event_temp is only logged. The minor blocks do not record their own builds;
            // fp_UpdateAppVersion(1) runs after them.
            int _MinorVer;
            OleDbCommand _dcmd = new OleDbCommand();

            objProgress.progRecords.Maximum = 1;
            objProgress.progTables.Value = TABLE;
            objProgress.lblTableName.Text = "Applying 2014 Updates..";
            objProgress.txtProg.Text = "Applying 2014 Updates..";
            objProgress.progRecords.Value = 1;
            Application.DoEvents();

            try
            {
                _dcmd.Connection = cnDestination;
                // Table Structure changed (Identity Column added). Archioffice 2012 Import was not working while trying to import records from EVENT table
                //to overcome this error, droping and recreating the table again and then importing all the datafiles.
                try
                {
                    _dcmd.CommandText = "SET IDENTITY_INSERT event_temp ON";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "INSERT INTO event_temp(";
                    _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                    _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                    _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                    _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                    _dcmd.CommandText += ") SELECT ";
                    _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                    _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                    _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                    _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                    _dcmd.CommandText += " FROM event WITH (HOLDLOCK TABLOCKX)";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "SET IDENTITY_INSERT event_temp OFF";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "DROP TABLE event";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "EXECUTE sp_rename N'dbo.event_temp', N'event', 'OBJECT';";
                    _dcmd.ExecuteNonQuery();
                }
                catch (Exception e1)
                {
                    Errfile.WriteLine("Error occured in ff_ApplyUpdates2014 EventTable " + gs_ProductName + " datafile to " + gs_ProductName + Resources.Year + ".\n\rCause:\n\r" + e1.Message.ToString());
                }
                _dcmd.Connection = cnDestination;
                // Writes 2015 directly into major_version.
                _dcmd.CommandText = "UPDATE ol_client SET  major_version = 2015;";
                _dcmd.ExecuteNonQuery();
                string UserName = "";
                _dcmd.CommandText = "SELECT TOP 1 U.USER_ID FROM user_table U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                _dcmd.CommandText += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1 ";
                UserName = _dcmd.ExecuteScalar().ToString();
                _dcmd.CommandText = "UPDATE user_table set is_licensed=0;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE user_table set is_active=1,is_deleted=null,is_licensed=1 where user_id='" + UserName + "';";
                _dcmd.ExecuteNonQuery();

                _dcmd.CommandText = "SELECT minor_version FROM ol_client";
                _MinorVer = int.Parse(_dcmd.ExecuteScalar().ToString());

                if (_MinorVer < 21)
                {
                    _dcmd.CommandText = "UPDATE contact_checkbox SET is_selected = 0 WHERE is_selected IS NULL";
                    _dcmd.ExecuteNonQuery();

                }
                if (_MinorVer < 38)
                {
                    _dcmd.CommandText = "UPDATE time_expense SET task_id = NULL WHERE task_id = '00000000-0000-0000-0000-000000000000'";
                    _dcmd.ExecuteNonQuery();
                }
                if (_MinorVer < 57)
                {
                    // Turns negative retainer amounts into positive ones.
                    _dcmd.CommandText = "UPDATE invoice SET retainer_payment_from = ISNULL(retainer_payment_from,0) * -1 WHERE ISNULL(retainer_payment_from,0) < 0";
                    _dcmd.ExecuteNonQuery();

                    // Puts invoices with a transaction item pointing at themselves into a new
                    // table TEMP. It then takes them one at a time, sets retainer_payment_from to
                    // the sum of items for or on that invoice, and removes the invoice from TEMP;
                    // finally TEMP is dropped. SELECT INTO fails if a table named TEMP already
                    // exists.
                    _dcmd.CommandText = "DECLARE @INVID uniqueidentifier SELECT invoice_id INTO TEMP FROM transaction_items WHERE invoice_id = invoice_id_on WHILE ((SELECT COUNT(invoice_id) FROM TEMP) <> 0) BEGIN SELECT TOP 1 @INVID = invoice_id FROM temp " +
                    " UPDATE invoice SET retainer_payment_from =  (SELECT SUM(ISNULL(amount, 0)) FROM transaction_items WHERE invoice_id = @INVID OR invoice_id_on = @invid) " +
                    " WHERE invoice_id = @INVID " +
                    " DELETE FROM temp WHERE invoice_id = @INVID End DROP table TEMP";
                    _dcmd.ExecuteNonQuery();

                }
                if (_MinorVer < 75)
                {
                    // Recalculates each phase's actual hours from time slips (type 1), and its
                    // expenses as bill rate × hours from expense slips (type 2). A phase with no
                    // slips gets NULL.
                    _dcmd.CommandText = "UPDATE project_phase SET clc_actual_hours = (SELECT SUM(hours) FROM time_expense WHERE slip_type_id = 1 AND project_phase.project_phase_id = time_expense.phase_id);";
                    _dcmd.ExecuteNonQuery();

                    _dcmd.CommandText = "UPDATE project_phase SET clc_expenses= (SELECT SUM(bill_rate * hours) FROM time_expense WHERE slip_type_id = 2 AND project_phase.project_phase_id = time_expense.phase_id) ;";
                    _dcmd.ExecuteNonQuery();

                }
                if (_MinorVer < 85)
                {
                    // Load System Reports from Master DB if new added..
                    _dcmd.CommandText = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);";
                    _dcmd.ExecuteNonQuery();
                    LoadMasterDBSettings("report", "");
                }

                // flag_auto_sync_emails column added
                if (_MinorVer < 90)
                {
                    try
                    {
                        // Adds the column, with default 1 filled into existing rows. A failure,
                        // such as the column already existing, is ignored.
                        _dcmd.CommandText = "ALTER TABLE user_sync_options ADD flag_auto_sync_emails INT NOT NULL DEFAULT(1);";
                        _dcmd.ExecuteNonQuery();
                    }
                    catch (Exception ex)
                    {
                    }
                }

                // The marker is reset before the steps below, which are not gated by a minor
                // version and run on every call.
                fp_UpdateAppVersion(1);

                _dcmd.CommandText = "UPDATE time_expense SET completion_image = '../AO_Images/slip_nocharge.png' WHERE charge_status_id = 0 AND completion_image like '%slip_complete.png%'";
                _dcmd.ExecuteNonQuery();

                // Add Flag_Show_Task in Invoice_options and Project_Bill Table
                fp_ByPassError(cnDestination, "ALTER TABLE invoice_options ADD Flag_Show_Task INT NULL;");
                // Both columns are added through fp_ByPassError, so an existing column does not
                // stop the routine. The next two updates copy the project's task flag into them.
                fp_ByPassError(cnDestination, "ALTER TABLE Project_Bill ADD Flag_Show_Task INT NULL;");
                _dcmd.CommandText = "UPDATE invoice_options SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=invoice_options.project_id);";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE Project_Bill SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=Project_Bill.project_id);";
                _dcmd.ExecuteNonQuery();

                // Transactions with no invoice that are retainer items and not payment-to get
                // flag_payment_from_retainer 2, and their amounts change sign in both tables.
                // These statements are not gated by a minor version.
                _dcmd.CommandText = "UPDATE transaction_table SET flag_payment_from_retainer = 2, transaction_table.amount = transaction_table.amount * -1 FROM transaction_table INNER JOIN transaction_items TI ON transaction_table.trans_id = TI.trans_id WHERE TI.invoice_id IS NULL AND ISNULL(TI.flag_retainer, 0) = 1 AND ISNULL(TI.flag_retainer_payment_to, 0) = 0 ;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE transaction_items SET  transaction_items.amount = TI.amount * -1 FROM transaction_items TI INNER JOIN transaction_table TT ON TT.trans_id = TI.trans_id WHERE TI.invoice_id IS NULL AND ISNULL(TI.flag_retainer, 0) = 1 AND " +
                    " ISNULL(TI.flag_retainer_payment_to, 0) = 0 ;";
                _dcmd.ExecuteNonQuery();


                _dcmd.CommandText = "UPDATE security_privilege_category SET name = 'Project Tasks' WHERE security_privilege_category_id = '00000007-0000-0000-0000-000000000000';";
                _dcmd.ExecuteNonQuery();

                fp_ByPassError(cnDestination, "ALTER  TABLE transaction_table ADD transfer_trans_id UNIQUEIDENTIFIER NULL;");

                return true;
            }
            catch (Exception ex)
            {
                Errfile.WriteLine("Error in ff_ApplyUpdates2014: Cause: " + ex.Message.ToString());
                return false;
            }
        }
        /// <summary> 
        /// Applying the Updates for Archioffice 2015
        /// </summary>
        private bool ff_ApplyUpdates2015()
        {
            // Same pattern again: event swap in its own try, major_version 2015, licence reset,
            // minor-gated fixes, home settings, and a reset of the minor marker to 1. The minor
            // blocks here do not record their own builds either.
            int _MinorVer;
            OleDbCommand _dcmd = new OleDbCommand();

            objProgress.progRecords.Maximum = 1;
            objProgress.progTables.Value = TABLE;
            objProgress.lblTableName.Text = "Applying 2015 Updates..";
            objProgress.txtProg.Text = "Applying 2015 Updates..";
            objProgress.progRecords.Value = 1;
            Application.DoEvents();

            try
            {
                _dcmd.Connection = cnDestination;
                // Table Structure changed (Identity Column added). Archioffice 2012 Import was not working while trying to import records from EVENT table
                //to overcome this error, droping and recreating the table again and then importing all the datafiles.
                try
                {
                    _dcmd.CommandText = "SET IDENTITY_INSERT event_temp ON";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "INSERT INTO event_temp(";
                    _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                    _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                    _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                    _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                    _dcmd.CommandText += ") SELECT ";
                    _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                    _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                    _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                    _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                    _dcmd.CommandText += " FROM event WITH (HOLDLOCK TABLOCKX)";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "SET IDENTITY_INSERT event_temp OFF";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "DROP TABLE event";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "EXECUTE sp_rename N'dbo.event_temp', N'event', 'OBJECT';";
                    _dcmd.ExecuteNonQuery();
                }
                catch (Exception e1)
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2015: Cause: " + e1.Message.ToString());
                }
                _dcmd.Connection = cnDestination;
                _dcmd.CommandText = "UPDATE ol_client SET  major_version = 2015;";
                _dcmd.ExecuteNonQuery();
                string UserName = "";
                _dcmd.CommandText = "SELECT TOP 1 U.USER_ID FROM user_table U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                _dcmd.CommandText += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1 ";
                UserName = _dcmd.ExecuteScalar().ToString();
                _dcmd.CommandText = "UPDATE user_table set is_licensed=0;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE user_table set is_active=1,is_deleted=null,is_licensed=1 where user_id='" + UserName + "';";
                _dcmd.ExecuteNonQuery();

                _dcmd.CommandText = "SELECT minor_version FROM ol_client";
                _MinorVer = int.Parse(_dcmd.ExecuteScalar().ToString());

                if (_MinorVer < 10)
                {
                    _dcmd.CommandText = "UPDATE invoice_options SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=invoice_options.project_id);";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "UPDATE Project_Bill SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=Project_Bill.project_id);";
                    _dcmd.ExecuteNonQuery();
                }
                if (_MinorVer < 34)
                {
                    // Replaces one chart series' stored query. The doubled quotes inside are SQL
                    // escapes for single quotes in the stored text.
                    _dcmd.CommandText = "UPDATE chart_series SET series_sql_query  = 'SELECT    Substring (DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + Substring ";
                    _dcmd.CommandText += "(DATENAME (YYYY   ,MAX(TE.slip_date)), 3, 4) AS MyMonthName,MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear FROM  ";
                    _dcmd.CommandText += "time_expense TE  LEFT JOIN Project P ON P.Project_ID=TE.Project_ID    WHERE  TE.ol_client_id = 1 AND   TE.slip_type_id = 1 AND ";
                    _dcmd.CommandText += "TE.charge_status_id=1 AND MONTH(TE.slip_date) IS NOT NULL GROUP BY  YEAR(TE.slip_date),  MONTH(TE.slip_date) UNION SELECT   Substring (DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + ";
                    _dcmd.CommandText += "Substring (DATENAME (YYYY   ,MAX(TE.slip_date)), 3, 4) AS MyMonthName,  MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear FROM  time_expense TE    LEFT JOIN Project P ON P.Project_ID=TE.Project_ID   ";
                    _dcmd.CommandText += "WHERE  TE.ol_client_id = 1  AND TE.slip_type_id = 1 AND TE.charge_status_id=0 AND MONTH(TE.slip_date) IS NOT NULL GROUP BY  MONTH(TE.slip_date),  YEAR(TE.slip_date) UNION SELECT    Substring ";
                    _dcmd.CommandText += "(DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + Substring (DATENAME (YYYY ,MAX(TE.slip_date )), 3, 4)  AS MyMonthName,  MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear  ";
                    _dcmd.CommandText += "FROM  time_expense TE    LEFT JOIN Project P ON P.Project_ID=TE.Project_ID    WHERE  TE.ol_client_id = 1 AND  TE.slip_type_id = 2 AND  TE.flag_reimbursable = 1  AND MONTH(TE.slip_date) ";
                    _dcmd.CommandText += "IS NOT NULL GROUP BY  YEAR(TE.slip_date),  MONTH(TE.slip_date) UNION SELECT   Substring (DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + Substring (DATENAME (YYYY   ,MAX(TE.slip_date)), 3, 4) AS MyMonthName,  ";
                    _dcmd.CommandText += "MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear FROM  time_expense TE    LEFT JOIN Project P ON P.Project_ID=TE.Project_ID    WHERE  TE.ol_client_id = 1 AND  TE.slip_type_id = 2 AND  TE.flag_reimbursable = 0  " +
                    "AND MONTH(TE.slip_date) IS NOT NULL GROUP BY  YEAR(TE.slip_date),  MONTH(TE.slip_date)  ORDER BY  MyYear ASC,  MyMonth ASC' WHERE  series_id = '2F4D6D5B-11BF-4367-B150-7568BF7451F5' ;";
                    _dcmd.ExecuteNonQuery();
                }

                if (_MinorVer < 37)
                {
                    _dcmd.CommandText = "UPDATE security_privilege_category SET name = 'Project Tasks' WHERE security_privilege_category_id = '00000007-0000-0000-0000-000000000000';";
                    _dcmd.ExecuteNonQuery();
                }
                if (_MinorVer < 73)
                {
                    _dcmd.CommandText = "UPDATE pref_bill_label SET ParamValue=REPLACE(ParamValue, 'Studio Orange, Inc.', (SELECT Company_name FROM ol_client)) WHERE ParamName='pInvLabSumInvMsg';";
                    _dcmd.ExecuteNonQuery();
                }

                if (_MinorVer < 111)//create index for new reports
                {
                    try
                    {
                        // Failures while creating the indexes, such as the indexes already
                        // existing, are logged and the routine continues.
                        _dcmd.CommandText = "CREATE INDEX pk_timeExpense_hours ON time_expense(hours);";
                        _dcmd.ExecuteNonQuery();
                        _dcmd.CommandText = "CREATE INDEX pk_timeExpense_costrateHours ON time_expense(cost_rate,hours);";
                        _dcmd.ExecuteNonQuery();
                    }
                    catch (Exception e1)
                    {
                        Errfile.WriteLine("Error in ff_ApplyUpdates2015 - CREATE INDEX pk_timeExpense_hours: Cause: " + e1.Message.ToString());
                    }
                }
                if (_MinorVer < 112)//Chart Fix need to be updated for .net converted files
                {
                    // Wraps the efficiency division in a CASE that uses the plain hours sum when
                    // the total is zero, so the stored query no longer divides by zero.
                    _dcmd.CommandText = "UPDATE chart_series SET series_sql_query = REPLACE(series_sql_query, 'ROUND (SUM(TE.hours)/MAX(TotSum), 3) *100  AS EFFICIENCY',";
                    _dcmd.CommandText += "'CASE WHEN MAX(TotSum) = 0 THEN ROUND (SUM(TE.hours), 3) *100 ELSE  ROUND (SUM(TE.hours)/MAX(TotSum), 3) *100 END  AS EFFICIENCY');";
                    _dcmd.ExecuteNonQuery();
                }
                if (_MinorVer < 125)
                {
                    // Load System Reports from Master DB if new added..
                    _dcmd.CommandText = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);";
                    _dcmd.ExecuteNonQuery();
                    LoadMasterDBSettings("report", "");
                }
                if (_MinorVer < 127)
                {
                    fp_ByPassError(cnDestination, "ALTER  TABLE project_phase ADD start_date DATETIME NULL;");
                    fp_ByPassError(cnDestination, "ALTER  TABLE project_phase ADD end_date DATETIME NULL;");
                }
                fp_AddHomeSettings();

                fp_UpdateAppVersion(1);
                return true;
            }
            catch (Exception ex)
            {
                Errfile.WriteLine("Error in ff_ApplyUpdates2015: Cause: " + ex.Message.ToString());
                return false;
            }
        }


        /// <summary>
        /// Copies one table from a version 3+ source a page at a time. For each page it adds
        /// columns the destination expects, deletes destination rows whose key matches a page row,
        /// then inserts the whole page with one adapter.Update; OnRowUpdated handles progress and
        /// cancel. A page that fails is rolled back in memory and logged, and the next page
        /// follows. An exception outside that returns false.
        /// </summary>
        private bool fnTransferTableNETNew(string ls_TableName, int nIndex, int totalTables)
        {
            try
            {
                string pri_key = "";
                string sSQL;
                sSQL = "SELECT * FROM [" + ls_TableName + "]";
                // The tables bar advances once per table here, because OnRowUpdated only moves the
                // records bar.
                objProgress.progTables.Value = objProgress.progTables.Value + 1;
                objProgress.progRecords.Value = 0;
                if (ls_TableName == "report")
                {
                    sSQL += " WHERE isCustom = 1 OR isCustom = 3;";
                }

                DataTable dtSource = null;
                DataTable dtDestination = new DataTable();
                DataTable dtPrimaryKeyColumn = new DataTable();
                OleDbDataAdapter adapter = null;
                OleDbCommandBuilder builder = null;
                OleDbDataAdapter adapterPrimaryKeyColumn = null;

                string TableName = ls_TableName;
                // Loads the whole destination table with key information. PrimaryKey then gives
                // the key column, and the same table is used to delete matching rows before each
                // insert.
                adapterPrimaryKeyColumn = new OleDbDataAdapter("SELECT * FROM [" + TableName + "];", cnDestination);
                adapterPrimaryKeyColumn.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                adapterPrimaryKeyColumn.Fill(dtPrimaryKeyColumn);

                if (dtPrimaryKeyColumn.PrimaryKey.Length > 0)
                {
                    // Only the first key column is used. For a table without a key, pri_key stays
                    // empty.
                    pri_key = dtPrimaryKeyColumn.PrimaryKey[0].ColumnName;
                }

                Errfile.WriteLine("Start Converting Table : " + ls_TableName);
                adapter = new OleDbDataAdapter("SELECT * FROM [" + TableName + "] WHERE 1=2;", cnDestination);
                adapter.Fill(dtDestination);
                builder = new OleDbCommandBuilder(adapter);
                OleDbCommandBuilder builderPrimaryKeyColumn = new OleDbCommandBuilder(adapterPrimaryKeyColumn);

                Boolean primaryKey = false;
                builder.ConflictOption = ConflictOption.OverwriteChanges;
                // OnRowUpdated fires once for every row adapter.Update sends, moving the records
                // bar and checking for cancel.
                adapter.RowUpdated += new OleDbRowUpdatedEventHandler(OnRowUpdated);
                //Get Total Row count from the table
                double nTotalRowCount = 0;
                string sSQLRowCount;
                sSQLRowCount = "SELECT COUNT(*) FROM [" + ls_TableName + "] ;";
                OleDbCommand cmdSelect = new OleDbCommand(sSQLRowCount, cnSource);
                if (cmdSelect.Connection.State == ConnectionState.Closed)
                    cmdSelect.Connection.Open();

                try
                {
                    nTotalRowCount = Convert.ToDouble(cmdSelect.ExecuteScalar());
                }
                catch (Exception exc)
                {
                    if (exc.Message.ToUpper() == "QUERY TIMEOUT EXPIRED")
                    {
                        cmdSelect.CommandTimeout = 500;
                        nTotalRowCount = Convert.ToDouble(cmdSelect.ExecuteScalar());
                        Errfile.WriteLine("QUERY TIMEOUT EXPIRED : " + ls_TableName + " UPDATED IT TO 500");
                    }
                }

                int nBatchSize = 0;
                if (nTotalRowCount > 50000)
                {
                    nBatchSize = 50000;
                }
                else
                {
                    nBatchSize = (int)nTotalRowCount;
                }
                short nPage = 0;

                int nRecords = 0;
                while (nRecords < nTotalRowCount)
                {
                    dtSource = gf_GetDataTable(cnSource, sSQL, nPage, nBatchSize, 500000, false);
                    // The following blocks add destination columns that older sources may lack.
                    // The INSERT built from the destination SELECT reads every destination column
                    // by name from the row, so each one must be present; added columns carry NULL.
                    if (ls_TableName.ToUpper() == "USER_SYNC_OPTIONS" && !dtSource.Columns.Contains("flag_auto_sync_emails"))
                    {
                        dtSource.Columns.Add("flag_auto_sync_emails", Type.GetType("System.Int32"));
                    }
                    // For report, the mreports_param, embedded_eval and foundset columns are
                    // removed from the page. ff_FillReportFilter later reads these from the source
                    // report table into report_filters.
                    if (ls_TableName.ToUpper() == "REPORT")
                    {
                        if (!dtSource.Columns.Contains("SPExeCommand"))
                            dtSource.Columns.Add("SPExeCommand", Type.GetType("System.String"));
                        if (dtSource.Columns.Contains("mreports_param01"))
                            dtSource.Columns.Remove("mreports_param01");
                        if (dtSource.Columns.Contains("mreports_param02"))
                            dtSource.Columns.Remove("mreports_param02");
                        if (dtSource.Columns.Contains("mreports_param03"))
                            dtSource.Columns.Remove("mreports_param03");
                        if (dtSource.Columns.Contains("mreports_param04"))
                            dtSource.Columns.Remove("mreports_param04");
                        if (dtSource.Columns.Contains("mreports_param05"))
                            dtSource.Columns.Remove("mreports_param05");
                        if (dtSource.Columns.Contains("mreports_param06"))
                            dtSource.Columns.Remove("mreports_param06");
                        if (dtSource.Columns.Contains("mreports_param07"))
                            dtSource.Columns.Remove("mreports_param07");
                        if (dtSource.Columns.Contains("mreports_param08"))
                            dtSource.Columns.Remove("mreports_param08");
                        if (dtSource.Columns.Contains("mreports_param09"))
                            dtSource.Columns.Remove("mreports_param09");
                        if (dtSource.Columns.Contains("mreports_param10"))
                            dtSource.Columns.Remove("mreports_param10");
                        if (dtSource.Columns.Contains("mreports_param11"))
                            dtSource.Columns.Remove("mreports_param11");
                        if (dtSource.Columns.Contains("mreports_param12"))
                            dtSource.Columns.Remove("mreports_param12");

                        if (dtSource.Columns.Contains("embedded_eval"))
                            dtSource.Columns.Remove("embedded_eval");
                        if (dtSource.Columns.Contains("foundset_size"))
                            dtSource.Columns.Remove("foundset_size");
                        if (dtSource.Columns.Contains("foundset_pks"))
                            dtSource.Columns.Remove("foundset_pks");
                        if (dtSource.Columns.Contains("foundset_use"))
                            dtSource.Columns.Remove("foundset_use");
                    }
                    if (ls_TableName.ToUpper() == "INVOICE_OPTIONS" && !dtSource.Columns.Contains("Flag_Show_Task"))
                    {
                        dtSource.Columns.Add("Flag_Show_Task", Type.GetType("System.Int32"));
                    }
                    if (ls_TableName.ToUpper() == "PROJECT_BILL")
                    {
                        if (!dtSource.Columns.Contains("Flag_Show_Task"))
                        {
                            dtSource.Columns.Add("Flag_Show_Task", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("Flag_Show_Detailed_Draft"))
                        {
                            dtSource.Columns.Add("Flag_Show_Detailed_Draft", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("invoice_number"))
                        {
                            dtSource.Columns.Add("invoice_number", Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("billing_note"))
                        {
                            dtSource.Columns.Add("billing_note", Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("flag_use_project_specific_inv_num"))
                        {
                            dtSource.Columns.Add("flag_use_project_specific_inv_num", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("flag_show_additional"))
                        {
                            dtSource.Columns.Add("flag_show_additional", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("flag_show_basic"))
                        {
                            dtSource.Columns.Add("flag_show_basic", Type.GetType("System.Int32"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "TRANSACTION_TABLE")
                    {
                        if (!dtSource.Columns.Contains("transfer_trans_id"))
                        {
                            dtSource.Columns.Add("transfer_trans_id", Type.GetType("System.Guid"));
                        }
                        if (!dtSource.Columns.Contains("reference_no"))
                        {
                            dtSource.Columns.Add("reference_no", Type.GetType("System.String"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "PROJECT_PHASE")
                    {
                        if (!dtSource.Columns.Contains("start_date"))
                        {
                            dtSource.Columns.Add("start_date", Type.GetType("System.DateTime"));
                        }
                        if (!dtSource.Columns.Contains("end_date"))
                        {
                            dtSource.Columns.Add("end_date", Type.GetType("System.DateTime"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "OL_CLIENT")
                    {
                        if (!dtSource.Columns.Contains("report_header_Path"))
                        {
                            dtSource.Columns.Add("report_header_Path", Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("report_footer_Path"))
                        {
                            dtSource.Columns.Add("report_footer_Path", Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("invoice_header_Path"))
                        {
                            dtSource.Columns.Add("invoice_header_Path", Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("invoice_footer_Path"))
                        {
                            dtSource.Columns.Add("invoice_footer_Path", Type.GetType("System.String"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "CHARTFILTERS" && !dtSource.Columns.Contains("leaderFilter"))
                    {
                        dtSource.Columns.Add("leaderFilter", Type.GetType("System.String"));
                    }
                    if (ls_TableName.ToUpper() == "SUBMITTAL" && !dtSource.Columns.Contains("received_date"))
                    {
                        dtSource.Columns.Add("received_date", Type.GetType("System.DateTime"));
                    }
                    if (ls_TableName.ToUpper() == "INVOICE")
                    {
                        if (!dtSource.Columns.Contains("flag_DetailedDraft"))
                        {
                            dtSource.Columns.Add("flag_DetailedDraft", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("flag_show_additional"))
                        {
                            dtSource.Columns.Add("flag_show_additional", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("flag_show_basic"))
                        {
                            dtSource.Columns.Add("flag_show_basic", Type.GetType("System.Int32"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "PROJECT_JOB_CODE")
                    {
                        if (!dtSource.Columns.Contains("invoice_sort_order"))
                        {
                            dtSource.Columns.Add("invoice_sort_order", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("node_level"))
                        {
                            dtSource.Columns.Add("node_level", Type.GetType("System.Int32"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "PROJECT_TASK")
                    {
                        if (!dtSource.Columns.Contains("invoice_sort_order"))
                        {
                            dtSource.Columns.Add("invoice_sort_order", Type.GetType("System.Int32"));
                        }
                        if (!dtSource.Columns.Contains("node_level"))
                        {
                            dtSource.Columns.Add("node_level", Type.GetType("System.Int32"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "RFI")
                    {
                        if (!dtSource.Columns.Contains("notes"))
                        {
                            dtSource.Columns.Add("notes", Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("rfi_number"))
                        {
                            dtSource.Columns.Add("rfi_number", Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("status_id"))
                        {
                            dtSource.Columns.Add("status_id", Type.GetType("System.String"));
                        }
                    }
                    if (ls_TableName.ToUpper() == "PREFERENCES_LOCALE" && !dtSource.Columns.Contains("flag_show_currency_to_right"))
                    {
                        dtSource.Columns.Add("flag_show_currency_to_right", Type.GetType("System.Int32"));
                    }
                    if (ls_TableName.ToUpper() == "INVOICE_DEFAULTS" && !dtSource.Columns.Contains("flag_show_detailed_draft"))
                    {
                        dtSource.Columns.Add("flag_show_detailed_draft", Type.GetType("System.Int32"));
                    }

                    if (ls_TableName.ToUpper() == "EVENT" && !dtSource.Columns.Contains("IsUTC"))
                    {
                        dtSource.Columns.Add("IsUTC", Type.GetType("System.Int32"));
                    }


                    // Deletes destination rows whose key equals a key in this page, so the insert
                    // below replaces them instead of failing. Keys are read as Guid, so a non-Guid
                    // key throws into the outer catch. Every destination row is paired with every
                    // page row, so the work grows with the product of the two row counts.
                    if (dtPrimaryKeyColumn.Rows.Count > 0)
                    {
                        var query =
                        from source in dtPrimaryKeyColumn.AsEnumerable()
                        from dest in dtSource.AsEnumerable()
                        select new { dr1 = source, dr2 = dest };
                        query.Where(a => a.dr1.Field<Guid>(pri_key) == a.dr2.Field<Guid>(pri_key)).Select(a => a.dr1).ToList().
                        ForEach(a => a.Delete());
                        // The builder on adapterPrimaryKeyColumn generates a DELETE for each row
                        // marked deleted.
                        adapterPrimaryKeyColumn.Update(dtPrimaryKeyColumn);
                        dtPrimaryKeyColumn.AcceptChanges();
                    }

                    // Copy keeps the page's rows in the Unchanged state that Fill gave them, which
                    // SetAdded needs. SetAdded then marks each row for INSERT.
                    dtDestination = dtSource.Copy();
                    objProgress.lblTableName.Text = "Upgrading Table " + ls_TableName + " (" + nIndex.ToString() + " of " + totalTables.ToString() + ")";
                    objProgress.progRecords.Maximum = (int)nTotalRowCount;
                    dtDestination.AsEnumerable().Select(_dr => _dr).ToList().ForEach(r => { r.SetAdded(); });

                    try
                    {
                        // Sends the whole page. Update stops at the first failing row, so rows
                        // inserted before it stay in the database, while RejectChanges only drops
                        // the page from memory.
                        adapter.Update(dtDestination);

                        dtDestination.AcceptChanges();
                        dtDestination.Clear();
                        Application.DoEvents();
                    }
                    catch (Exception ex)
                    {
                        // OnRowUpdated throws with this exact message when the user confirms the
                        // cancel.
                        if (ex.Message == "Cancel Pressed")
                        {
                            dtDestination.RejectChanges();
                            Errfile.WriteLine("Cancel was pressed by the user.");
                            return false;
                        }
                        if (ls_TableName != "invoice_lineitems" && ls_TableName != "pref_document_type")// duplicate records were found in these tables while converting
                        {
                            if (primaryKey == false)
                                MessageBox.Show(ex.Message);
                            Errfile.WriteLine("Error occured : " + ex.Message);
                        }
                        dtDestination.RejectChanges();
                        primaryKey = false;
                    }
                    nPage++;
                    nRecords = nRecords + nBatchSize;
                }
                objProgress.progRecords.Value = 0;
                Errfile.WriteLine("Sucessfully Converted Table : " + ls_TableName);
                return true;
            }
            catch (Exception e)
            {
                Errfile.WriteLine("Error occured : " + e.Message);
                MessageBox.Show(e.Message + "\n\r" + e.StackTrace);
                return false;
            }
        }
        /// <summary>
        /// Runs after each row adapter.Update sends: it bumps the records bar and the counter text.
        /// When gb_cancelpressed is set it asks for confirmation. Yes throws, which aborts the
        /// Update in progress; No clears the flag and the copy goes on.
        /// </summary>
        protected void OnRowUpdated(object sender, OleDbRowUpdatedEventArgs args)
        {
            objProgress.progRecords.Value += 1;
            objProgress.txtProg.Text = objProgress.progRecords.Value.ToString() + "/" + objProgress.progRecords.Maximum.ToString();
            if (gb_cancelpressed == true)
            {
                if (MessageBox.Show("Are you sure, you want to cancel?", gs_ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    throw new CancelException("Cancel Pressed");
                }
                else
                    gb_cancelpressed = false;
            }
            Application.DoEvents();
        }

        /// <summary> 
        /// Applying the Updates for Archioffice 2016
        /// </summary>
        private bool ff_ApplyUpdates2016()
        {
            // Final yearly routine, run for every destination: event swap in its own try,
            // major_version 2016, licence reset, minor-gated schema additions, then steps that run
            // on every call. Those cover invoice flags, the RFI status list, report reload and
            // grants, report filters, phase budget percentages, two sort scripts and one new
            // privilege. A missing script file returns false; other errors are logged and return
            // false.
            int _MinorVer;
            OleDbCommand _dcmd = new OleDbCommand();

            objProgress.progRecords.Maximum = 1;
            objProgress.progTables.Value = TABLE;
            objProgress.lblTableName.Text = "Applying 2016 Updates..";
            objProgress.txtProg.Text = "Applying 2016 Updates..";
            objProgress.progRecords.Value = 1;
            Application.DoEvents();

            try
            {
                _dcmd.Connection = cnDestination;
                // Table Structure changed (Identity Column added). Archioffice 2012 Import was not working while trying to import records from EVENT table
                //to overcome this error, droping and recreating the table again and then importing all the datafiles.
                try
                {
                    _dcmd.CommandText = "SET IDENTITY_INSERT event_temp ON";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "INSERT INTO event_temp(";
                    _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                    _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                    _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                    _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                    _dcmd.CommandText += ") SELECT ";
                    _dcmd.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                    _dcmd.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                    _dcmd.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                    _dcmd.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                    _dcmd.CommandText += " FROM event WITH (HOLDLOCK TABLOCKX)";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "SET IDENTITY_INSERT event_temp OFF";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "DROP TABLE event";
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandText = "EXECUTE sp_rename N'dbo.event_temp', N'event', 'OBJECT';";
                    _dcmd.ExecuteNonQuery();
                }
                catch (Exception e1)
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2016 - EventTable: Cause: " + e1.Message.ToString());
                }
                _dcmd.Connection = cnDestination;
                _dcmd.CommandText = "UPDATE ol_client SET  major_version = 2016;";
                _dcmd.ExecuteNonQuery();

                string UserName = "";
                _dcmd.CommandText = "SELECT TOP 1 U.USER_ID FROM user_table U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                _dcmd.CommandText += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1 ";
                UserName = _dcmd.ExecuteScalar().ToString();
                _dcmd.CommandText = "UPDATE user_table set is_licensed=0;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE user_table set is_active=1,is_deleted=null,is_licensed=1 where user_id='" + UserName + "';";
                _dcmd.ExecuteNonQuery();

                _dcmd.CommandText = "SELECT minor_version FROM ol_client";
                _MinorVer = int.Parse(_dcmd.ExecuteScalar().ToString());
                if (_MinorVer < 10)
                {
                    // Columns are added through fp_ByPassError, so a column that already exists is
                    // not an error.
                    fp_ByPassError(cnDestination, "ALTER TABLE project_phase ADD start_date DATETIME NULL");
                    fp_ByPassError(cnDestination, "ALTER TABLE project_phase ADD end_date DATETIME NULL");
                }
                if (_MinorVer < 34)
                {
                    fp_ByPassError(cnDestination, "ALTER TABLE transaction_table ADD reference_no nvarchar(20) null");
                    fp_UpdateAppVersion(34);
                }
                if (_MinorVer < 45)
                {
                    fp_ByPassError(cnDestination, "ALTER TABLE ol_client ADD report_header_Path VARCHAR(500) NULL;");
                    fp_ByPassError(cnDestination, "ALTER TABLE ol_client ADD report_footer_Path VARCHAR(500) NULL;");
                    fp_ByPassError(cnDestination, "ALTER TABLE ol_client ADD invoice_header_Path VARCHAR(500) NULL;");
                    fp_ByPassError(cnDestination, "ALTER TABLE ol_client ADD invoice_footer_Path VARCHAR(500) NULL;");
                    fp_UpdateAppVersion(45);
                }
                if (_MinorVer < 86)
                {
                    // Drops the index if it exists and creates it again on Event(project_id).
                    fp_ByPassError(cnDestination, "IF EXISTS (SELECT name from sys.indexes WHERE name = N'EV_ProjID') DROP INDEX EV_ProjID ON Event.project_id; CREATE NONCLUSTERED INDEX EV_ProjID ON Event(project_id);");
                    fp_UpdateAppVersion(86);
                }
                if (_MinorVer < 89)
                {
                    _dcmd.CommandText = "UPDATE security_privilege SET name = 'Access Billing Tab / Quick View' WHERE name = 'Access General Tab / Quick View';";
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(88);
                }
                
                if (_MinorVer < 98) 
                {
                    fp_ByPassError(cnDestination, "ALTER TABLE chartFilters ADD leaderFilter nvarchar(MAX) NULL;");                    
                    fp_UpdateAppVersion(98);
                }
                if (_MinorVer < 99) 
                {
                    fp_ByPassError(cnDestination, "ALTER TABLE submittal ADD received_date DATETIME NULL;");                    
                    // Sets received_date from the event linked to each submittal. Submittals
                    // without a submittal_project row are left untouched, and those without an
                    // event get NULL.
                    _dcmd.CommandText = "UPDATE submittal SET received_date = event_date FROM submittal S " +
                        " INNER JOIN submittal_project SP ON S.submittal_id = SP.submittal_id LEFT JOIN event E ON S.submittal_id = E.submittal_id ;";
                    _dcmd.ExecuteNonQuery();
                    fp_UpdateAppVersion(99);
                }
                if (_MinorVer < 112)
                {
                    _dcmd.CommandText = "UPDATE report SET base_table_name ='time_expense' WHERE report_id = '00000028-0000-0000-0000-000000000000';";
                    _dcmd.ExecuteNonQuery();
                   fp_ByPassError(cnDestination, "ALTER TABLE invoice ADD flag_DetailedDraft int NULL");
                }
                if (_MinorVer < 119) 
                {
                    fp_ByPassError(cnDestination, "ALTER TABLE project_bill ADD Flag_Show_Detailed_Draft int null;");
                    fp_UpdateAppVersion(119);
                }
                if (_MinorVer < 127)
                {
                    fp_ByPassError(cnDestination, "ALTER TABLE report ADD SPExeCommand text NULL;");
                    fp_UpdateAppVersion(127);
                }
                
                
                fp_AddHomeSettings();
                fp_UpdateAppVersion(1);
                // Sets the show-additional and show-basic flags on every invoice and every project
                // bill.
                _dcmd.CommandText = "UPDATE invoice SET flag_show_additional = 1;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE invoice SET flag_show_basic = 1;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE project_bill SET flag_show_additional = 1;";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "UPDATE project_bill SET flag_show_basic = 1;";
                _dcmd.ExecuteNonQuery();
               
                // Creates value list 27 with the entries Open and Closed. Each RFI is then set to
                // Closed when date_returned is set and to Open otherwise.
                _dcmd.CommandText = "INSERT INTO value_lists VALUES(27,1,'RFI Status');";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "INSERT INTO value_lists_values (vl_values_id, sort_order, description, ol_client_id, vl_id) VALUES ('" + Guid.NewGuid() + "', 1,'Open', 1, 27);";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "INSERT INTO value_lists_values (vl_values_id, sort_order, description, ol_client_id, vl_id) VALUES ('" + Guid.NewGuid() + "', 2,'Closed', 1, 27);";
                _dcmd.ExecuteNonQuery();

                _dcmd.CommandText = "UPDATE rfi SET status_id = CASE WHEN date_returned IS NULL THEN (SELECT vl_values_id FROM value_lists_values WHERE vl_id = 27 AND description = 'Open') " +
                    "ELSE (SELECT vl_values_id FROM value_lists_values WHERE vl_id = 27 AND description = 'Closed') END ";
                _dcmd.ExecuteNonQuery();
                
                // Load System Reports from Master DB if new added..
                _dcmd.CommandText = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);";
                _dcmd.ExecuteNonQuery();
                LoadMasterDBSettings("report", "");

                // Reports Must be correctly configured  to be listed for each user
                _dcmd.Connection = cnDestination;
                _dcmd.CommandType = CommandType.Text;
                // Grants to the two reports are deleted first, so the counts below are 0. Both
                // grants are therefore recreated on every run, for each of the two reports present
                // in report.
                _dcmd.CommandText = "DELETE FROM user_security_report WHERE report_id NOT IN (SELECT report_id from report) OR report_id IN ('00000123-0000-0000-0000-000000000000','00000124-0000-0000-0000-000000000000'); ";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "DELETE FROM Security_Group_Report WHERE report_id NOT IN (SELECT report_id FROM report)  OR report_id IN ('00000123-0000-0000-0000-000000000000','00000124-0000-0000-0000-000000000000'); ";
                _dcmd.ExecuteNonQuery();
                _dcmd.CommandText = "SELECT COUNT(*) FROM security_group_report WHERE report_id IN ('00000123-0000-0000-0000-000000000000','00000124-0000-0000-0000-000000000000');";
                int _secReportCount = int.Parse(_dcmd.ExecuteScalar().ToString());
                DataRowCollection _dr_rows = gf_GetDataRows("SELECT report_id FROM report where report_id IN ('00000123-0000-0000-0000-000000000000','00000124-0000-0000-0000-000000000000') ORDER BY report_id ;");
                string _repID = "";
                if (_secReportCount == 0)
                {
                    DataRowCollection _src_rows = gf_GetDataRows("SELECT * FROM security_group;");
                    for (int i = 0; i < _src_rows.Count; i++)
                    {
                        for (int j = 0; _dr_rows != null && j < _dr_rows.Count; j++)
                        {
                            if (_dr_rows != null && _dr_rows.Count > 0)
                            {
                                if (_dr_rows[j]["report_id"] != null && _dr_rows[j]["report_id"].ToString() != "")
                                {
                                    _repID = _dr_rows[j]["report_id"].ToString();
                                }
                                else
                                    _repID = Guid.Empty.ToString();
                            }
                            _dcmd.CommandText = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) ";
                            _dcmd.CommandText += " VALUES ('" + Guid.NewGuid().ToString() + "',";
                            _dcmd.CommandText += "'" + _repID + "',";
                            _dcmd.CommandText += "'" + _src_rows[i]["security_group_id"].ToString() + "',";
                            _dcmd.CommandText += "1,";
                            _dcmd.CommandText += "1);";
                            _dcmd.ExecuteNonQuery();
                        }
                    }
                }
                _dcmd.CommandText = "SELECT COUNT(*) FROM user_security_report WHERE report_id IN ('00000123-0000-0000-0000-000000000000','00000124-0000-0000-0000-000000000000');";
                _secReportCount = int.Parse(_dcmd.ExecuteScalar().ToString());

                if (_secReportCount == 0)
                {
                    string _securityGroupId = string.Empty;
                    DataRowCollection _usr_rows = gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;");
                    for (int j = 0; j < _usr_rows.Count; j++)
                    {
                        if (_usr_rows[j]["user_id"] != null && _usr_rows[j]["user_id"].ToString() != "")
                        {
                            _securityGroupId = _usr_rows[j]["user_id"].ToString();
                        }
                        else
                            _securityGroupId = g_AdminUser;

                        for (int i = 0; _dr_rows != null && i < _dr_rows.Count; i++)
                        {
                            if (_dr_rows != null && _dr_rows.Count > 0)
                            {
                                if (_dr_rows[i]["report_id"] != null && _dr_rows[i]["report_id"].ToString() != "")
                                {
                                    _repID = _dr_rows[i]["report_id"].ToString();
                                }
                                else
                                    _repID = Guid.Empty.ToString();
                            }
                            _dcmd.CommandText = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) ";
                            _dcmd.CommandText += " VALUES ('" + Guid.NewGuid().ToString() + "',";
                            _dcmd.CommandText += "'" + _repID + "',";
                            _dcmd.CommandText += "'" + _securityGroupId + "',";
                            _dcmd.CommandText += "1,";
                            _dcmd.CommandText += "1,";
                            _dcmd.CommandText += "NULL);";
                            _dcmd.ExecuteNonQuery();
                        }
                    }
                }

                // Exceptions from ff_FillReportFilter outside its per-insert handlers reach this
                // routine's catch, which returns false.
                ff_FillReportFilter();

                //Issue with ARchioffice 12 for publishing projects - If the Phase Budget % was not propagating over Sub Phases
                string _sSQL = "UPDATE project_phase SET budget_percent = 0, clc_budget_percent = 0 WHERE flag_hourly_fee = 1;";
                // Hourly-fee phases have both budget percentages set to zero first.
                fp_ByPassError(cnDestination, _sSQL);
                // Each phase's budget_percent = its fixed fee / the total of its project's
                // top-level phases; for example, top-level fees 300 and 700 give 0.3 and 0.7.
                // NULLIF turns a zero total into NULL instead of a divide error, and the next
                // statement sets those NULLs to 0.
                _sSQL = "UPDATE project_phase SET budget_percent = (budget_fees_fixed / NULLIF((SELECT SUM(budget_fees_fixed)FROM project_phase WHERE project_id = PH.project_id AND parent_id IS NULL ),0)) FROM project_phase PH WHERE ph.project_id = project_id;";
                fp_ByPassError(cnDestination, _sSQL);
                _sSQL = "UPDATE project_phase SET budget_percent = 0, clc_budget_percent = budget_percent WHERE budget_percent IS NULL;";
                fp_ByPassError(cnDestination, _sSQL);
                _sSQL = "DELETE FROM AOSTable WHERE ParamName = 'REPORTCENTER_URL';";
                fp_ByPassError(cnDestination, _sSQL);
                // Same script pattern as in the 2013 routine: a missing file returns false.
                // Otherwise the script creates the procedure, which is then run with a 600-second
                // timeout, and any error is logged.
                if (!File.Exists(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER_TASK.sql"))
                {
                    Errfile.WriteLine(@"Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER_TASK.sql");

                    return false;
                }

                _dcmd.Connection = cnDestination;
                _dcmd.CommandType = CommandType.Text;
                _dcmd.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER_TASK.sql");
                try
                {
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandType = CommandType.StoredProcedure;
                    _dcmd.CommandTimeout = 600;
                    _dcmd.CommandText = "SETINVSORT_TASK";
                    _dcmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 276, Cause: " + (ex.InnerException ?? ex).ToString());
                }

                if (!File.Exists(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER_JOB_CODE.sql"))
                {
                    Errfile.WriteLine(@"Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER_JOB_CODE.sql");

                    return false;
                }

                _dcmd.Connection = cnDestination;
                _dcmd.CommandType = CommandType.Text;
                _dcmd.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER_JOB_CODE.sql");
                try
                {
                    _dcmd.ExecuteNonQuery();
                    _dcmd.CommandType = CommandType.StoredProcedure;
                    _dcmd.CommandTimeout = 600;
                    _dcmd.CommandText = "SETINVSORTJOBCODE";
                    _dcmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 276, Cause: " + (ex.InnerException ?? ex).ToString());
                }
                // Adds one more privilege, granted to all groups and users. A new row is added
                // each time this routine runs.
                fp_AddSecurityIntegrity("Modify Records in Draft Mode", "zmodify_records_in_draft_mode");
                // Sets tax2 to zero on slips whose tax method is not two rates; a NULL method
                // counts as no tax.
                _sSQL = "UPDATE time_expense SET tax2 = 0 WHERE ISNULL(tax_method, 'no_tax') <> 'two_rates';";
                fp_ByPassError(cnDestination, _sSQL);
                return true;
            }
            catch (Exception ex)
            {
                Errfile.WriteLine("Error in ff_ApplyUpdates2016: Cause: " + ex.Message.ToString());
                return false;
            }
        }
        /// <summary>
        /// Builds report_filters from the source report table: each report's stored parameters
        /// become one row for each non-deleted destination user, with report_output 'PDF'. For
        /// g_ConvertFrom 5 all parameters are copied; below 5 the parameter columns are written
        /// empty; above 5 neither branch runs and the source adds no rows. Reports found only in
        /// the destination then get a bare filter row for each user.
        /// </summary>
        private void ff_FillReportFilter()
        {
            DataTable ReportId = new DataTable();
            OleDbCommand cmd = new OleDbCommand();
            cmd.Connection = cnDestination;
            string strNames = "";
            string sSQL = "SELECT report_id, mreports_param01, mreports_param02, mreports_param03, mreports_param04, mreports_param05, "+
            " mreports_param06, mreports_param07, mreports_param08, mreports_param09, ";
            if (g_ConvertFrom == 5)//2014
            {
                sSQL += "mreports_param10, mreports_param11, mreports_param12, embedded_eval, foundset_size, foundset_pks, foundset_use FROM report";
                strNames = "report_filters_id, user_id, report_id, mreports_param01, mreports_param02, mreports_param03, mreports_param04, mreports_param05, "+
                " mreports_param06, mreports_param07, mreports_param08, mreports_param09, mreports_param10, mreports_param11, mreports_param12, embedded_eval,"+
                " foundset_size, foundset_pks, foundset_use, report_output";
                // Reads only the first 2000 source reports, page 0 with a page size of 2000.
                ReportId = gf_GetDataTable(cnSource, sSQL, 0, 2000, 500000, false);

            }
            else if (g_ConvertFrom < 5)
            {    
                sSQL += "embedded_eval, foundset_size, foundset_pks, foundset_use FROM report;";
                strNames = "report_filters_id, user_id, report_id, mreports_param01, mreports_param02, mreports_param03, mreports_param04, mreports_param05, "+
                " mreports_param06, mreports_param07, mreports_param08, mreports_param09, embedded_eval, foundset_size, foundset_pks, foundset_use, report_output";
                ReportId = gf_GetDataTable(cnSource, sSQL, 0, 2000, 500000, false);
            }
            sSQL = "SELECT user_id FROM user_table WHERE ISNULL(is_deleted,0) <> 1;";
            // Reads up to 2000 non-deleted users from the destination. 10 reports and 5 users give
            // 50 inserts.
            DataTable UserId = gf_GetDataTable(cnDestination, sSQL, 0, 2000, 500000, false);
            foreach (DataRow rowReportID in ReportId.Rows)
            {
                foreach (DataRow rowUserId in UserId.Rows)
                {
                    // Single quotes in parameter values are replaced by double quotes so the
                    // quoted SQL literal stays intact.
                    if (g_ConvertFrom == 5)//2014
                        sSQL = "INSERT INTO report_filters (" + strNames + ") VALUES (NEWID(), '" + rowUserId["user_id"].ToString() + "', '" + rowReportID["report_id"].ToString() + "', '" +
                        rowReportID["mreports_param01"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param02"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param03"].ToString().Replace("'", "\"") + "', '" +
                        rowReportID["mreports_param04"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param05"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param06"].ToString().Replace("'", "\"") + "', '" +
                        rowReportID["mreports_param07"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param08"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param09"].ToString().Replace("'", "\"") + "', '" +
                        rowReportID["mreports_param10"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param11"].ToString().Replace("'", "\"") + "', '" + rowReportID["mreports_param12"].ToString().Replace("'", "\"") + "', '" + 
                        rowReportID["embedded_eval"].ToString().Replace("'", "\"") + "', '" + rowReportID["foundset_size"].ToString().Replace("'", "\"") + "', '" + rowReportID["foundset_pks"].ToString().Replace("'", "\"") + "', '" +
                        rowReportID["foundset_use"].ToString().Replace("'", "\"") + "' , 'PDF')";
                    else if (g_ConvertFrom < 5)
                        sSQL = "INSERT INTO report_filters (" + strNames + ") VALUES (NEWID(), '" + rowUserId["user_id"].ToString() + "', '" + rowReportID["report_id"].ToString() + 
                            "', '', '', '', '', '', '', '', '', '',  '', '', '', '' , 'PDF')";
                    // Each insert has its own try, so a failing row is logged with its SQL and the
                    // rest continue.
                    try
                    {
                        cmd.CommandText = sSQL;
                        cmd.ExecuteNonQuery();
                    }
                    catch (Exception ex)
                    {
                        Errfile.WriteLine("Error in ff_FillReportFilter :" + ex.Message.ToString() + "\r\n " + cmd.CommandText);
                    }
                }
            }
            //To insert New reports
            sSQL = "SELECT report_id from report";
            DataTable SourceReportId = gf_GetDataTable(cnSource, sSQL, 0, 2000, 500000, false);
            DataTable DestinationReportId = gf_GetDataTable(cnDestination, sSQL, 0, 2000, 500000, false);
            EnumerableRowCollection<Guid> newReports = 
                from c in SourceReportId.AsEnumerable() 
                select c.Field<Guid>("report_id"); 
            EnumerableRowCollection<Guid> existingReports =
                from c in DestinationReportId.AsEnumerable()
                select c.Field<Guid>("report_id");
            // Destination report ids minus source report ids leaves the reports that exist only in
            // the destination. Each of them gets a filter row for every user.
            IEnumerable<Guid> differences = existingReports.Except(newReports);
            foreach (Guid id in differences)
            {
                foreach (DataRow rowUserId in UserId.Rows)
                {
                    cmd.CommandText = "INSERT INTO report_filters (report_filters_id, user_id, report_id,report_output ) VALUES (NEWID(), '" 
                        + rowUserId["user_id"].ToString() + "', '" + id.ToString() + "', 'PDF')";
                    try
                    {
                        cmd.ExecuteNonQuery();
                    }
                    catch (Exception ex)
                    {
                        Errfile.WriteLine("Error in ff_FillReportFilter New report :" + ex.Message.ToString() + "\r\n " + cmd.CommandText);
                    }

                }
            }

        }
   
        /// <summary>
        /// Reads the definitions of triggers, functions, procedures and views from the source's
        /// sys.sql_modules and runs each one unchanged on cnDestination, in descending name order.
        /// The listed names and one name prefix are left out. A definition that fails, for example
        /// because the object already exists, is logged and skipped. If the source query itself
        /// fails, gf_GetDataTable returns null and the empty catch ends the method.
        /// </summary>
        public void fp_CopyTriggerAndProcedure()
        {
            OleDbCommand _cmd = new OleDbCommand();
            _cmd.Connection = cnDestination;
            try
            {
                string _triggerorprocedure = null;
                string sSQL = null;
                sSQL = "SELECT  definition FROM sys.sql_modules M INNER JOIN sys.objects O ON M.object_id=O.object_id WHERE (type_desc LIKE '%Trigger%' OR type_desc LIKE '%function%' OR  type_desc ";
                sSQL += "LIKE '%procedure%' OR type_desc LIKE '%view%') AND (name NOT IN ('sp_ContactCommunicationDetailsRevised_UPDATE_byPK','sp_ContactCommunicationDetailsRevised_INS_byPK', ";
                sSQL += "'sp_ContactCheckBox_UPDATE_byPK','sp_ContactCheckBox_INS_byPK','SETINVSORTJOBCODE','SETINVSORT_TASK','Recal_Inv_Previous_Balance','EventList')) AND name NOT LIKE 'BRINOMEX%' ORDER BY name DESC";
                // At most 2000 definitions are read.
                DataTable dt = gf_GetDataTable(cnSource, sSQL, 0, 2000, 500000, false);
                foreach (DataRow dr in dt.Rows)
                {
                    _triggerorprocedure = dr[0].ToString();
                    // Each definition holds the object's full CREATE statement, so running it
                    // creates the object on the destination.
                    _cmd.CommandText = _triggerorprocedure;
                    try
                    {
                        _cmd.ExecuteNonQuery();
                    }
                    catch (Exception exItem)
                    {
                        Errfile.WriteLine("Error in fp_CopyTriggerAndProcedure: Cause: " + exItem.Message);
                    }
                }
                dt = null;
            }
            catch (Exception ex)
            { 
            }
            finally
            { 
                _cmd.Dispose();
            }
        }
    }
}
