/*
 * Converts an older product database into a SQL Server destination database and then upgrades the
 * result in place. StartConversion opens cnSource and cnDestination and builds the table list for
 * the source format held in g_ConvertFrom. It copies each table through one of three transfer
 * routines chosen by that format; all of them page source rows through gf_GetDataTable and report
 * to the shared frmProgress. Only the oldest format then runs updateDatFile, which rewrites
 * invoice, event and document path data and builds the template folder tree, sharing and securing
 * folders through WMI and file ACLs. Every successful copy ends in ff_ApplyUpdates, which chains
 * the yearly update routines gated by the major and minor versions stored in ol_client.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading;
using System.Windows.Forms;
using System.Management;
using System.Data.OleDb;

namespace AOConvert
{
    /// <summary>
    /// Holds all conversion state in public fields that the caller fills before StartConversion.
    /// The private steps read these fields instead of taking arguments, so every connection field,
    /// g_ConvertFrom and an open Errfile must be set before the run starts.
    /// </summary>
    public class AOConvertMain
    {
        #region Variables

        /// <summary>
        /// Destination SQL Server name; gs_LoginName and gs_Password are placed in the destination
        /// connection string only when gs_isWinAuth is false.
        /// </summary>
        public string gs_ServerName = "";
        public string gs_LoginName = "";
        public string gs_Password = "";
        /// <summary>
        /// Source SQL Server settings for conversions where g_ConvertFrom is not 1; the login name
        /// and password are used only when gs_NetisWinAuth is false.
        /// </summary>
        public string gs_NetServerName = "";
        public string gs_NetLoginName = "";
        public string gs_NetPassword = "";
        /// <summary>
        /// Filled by the constructor from resources; gs_ProductName is built into every log line,
        /// message box text and progress form title.
        /// </summary>
        public string gs_ProductName = "";
        public string gs_ShortProductName = "";

        /// <summary>
        /// Host, engine name and port for the format 1 source connection. gs_ArchiOfficeServer is
        /// also placed after \\ in front of Mac-style paths when gb_UseMacPath is set, so it must
        /// be filled whenever those paths are converted.
        /// </summary>
        public string gs_ArchiOfficeServer;
        public string gs_ArchiOfficwENG;
        public string gs_ArchiOfficePort;

        /// <summary>
        /// Destination database name, plus the switch that selects integrated security instead of
        /// gs_LoginName and gs_Password.
        /// </summary>
        public string gs_SQLDB; 
        public bool gs_isWinAuth; 
        /// <summary>
        /// Source database name and authentication switch, read only when g_ConvertFrom is not 1.
        /// </summary>
        public string gs_NetSQLDB;
        public bool gs_NetisWinAuth;


        /// <summary>
        /// Both connections are opened by fp_ConnectToDBs and stay open for the whole run. The
        /// transfer routines read from cnSource, while every write and every scalar helper in this
        /// class runs on cnDestination.
        /// </summary>
        public System.Data.OleDb.OleDbConnection cnSource;
        public System.Data.OleDb.OleDbConnection cnDestination;

        /// <summary>
        /// Created by StartConversion. progTables tracks the table position or update stage, and
        /// progRecords tracks rows within the current table or step. Methods that update it must
        /// only run after StartConversion has created it.
        /// </summary>
        public frmProgress objProgress;
        /// <summary>
        /// When true, document and template paths come from the Mac path columns and become UNC
        /// paths by prefixing \\ plus gs_ArchiOfficeServer. When false the Windows columns are used
        /// and a local root is shared if it cannot be resolved as UNC.
        /// </summary>
        public bool gb_UseMacPath = false;
        /// <summary>
        /// Static, so it can be set from outside this instance. fnTransferTable and
        /// fnTransferTableNET poll it after every row; OnRowUpdated asks the user for confirmation
        /// when it is set.
        /// </summary>
        public  static bool gb_cancelpressed;
        
        /// <summary>
        /// Log writer that must be open before StartConversion. Connection failures, per-table
        /// start and end markers, row insert errors and update stage errors are all written here.
        /// </summary>
        public StreamWriter Errfile;
        /// <summary>
        /// Destination connection string; kept as a field after fp_ConnectToDBs builds it.
        /// </summary>
        public string strConnDest = "";
        /// <summary>
        /// Source format selector. 1 uses the first provider string and fnTransferTable, 2 uses
        /// fnTransferTableNET, and 3 or more uses fnTransferTableNETNew. It also decides which
        /// conditional tables enter the list and which year the failure messages name.
        /// </summary>
        public short g_ConvertFrom;
        /// <summary>
        /// User id inserted in the report permission grants when a user_table row has an empty
        /// user_id.
        /// </summary>
        public string g_AdminUser;

        #endregion

        #region Constructors & Destructors
        /// <summary>
        /// isEO only chooses which pair of product name resources fills gs_ProductName and
        /// gs_ShortProductName; no connection or other state is set here.
        /// </summary>
        public AOConvertMain(bool isEO)
        {
            if (isEO)
            {
                gs_ProductName = Properties.Resources.ProductNameFullEO;
                gs_ShortProductName = Properties.Resources.ProductCodeEO; 
 
            }
            else
            {
                gs_ProductName = Properties.Resources.ProductNameFullAO;
                gs_ShortProductName = Properties.Resources.ProductCodeAO; 
            }
 
        }

        #endregion

        #region Public and Private functioning

        /// <summary>
        /// Builds the source and destination connection strings from the fields and opens both
        /// connections. On any exception it writes a log line naming the source year and returns
        /// false; the exception text itself goes only to the console.
        /// </summary>
        private bool fp_ConnectToDBs()
        {
            string sConnOldDb;
            try
            {
                // Format 1 uses a different OLE DB provider with fixed credentials, the engine
                // name from gs_ArchiOfficwENG and a TCP/IP link to gs_ArchiOfficeServer at
                // gs_ArchiOfficePort. The two SQL Server branches below serve formats 2 and up.
                if (g_ConvertFrom == 1)
                {
                    sConnOldDb =  "Provider=SAOLEDB.11;" +
                                "UID=dba;" +
                                "PWD=sql;" +
                                "ENG=" + gs_ArchiOfficwENG + ";" +
                                "DBN=archioffice;" +
                                "LINKS=tcpip(host=" + gs_ArchiOfficeServer + ";Port=" + gs_ArchiOfficePort+ ";DoBroadcast=Direct;Verify=Yes)";
                }
                else if (!gs_NetisWinAuth)
                {
                    // SQL Server login form. Connect Timeout is in seconds, so an unreachable
                    // server can stall the run for up to 500 seconds before the catch below is
                    // reached.
                    sConnOldDb = "Provider=SQLOLEDB;" +
                                 "Persist Security Info=True;" +
                                 "Connect Timeout=500;" +
                                 "Data Source=" + gs_NetServerName + ";" +
                                 "Initial Catalog=" + gs_NetSQLDB + ";" +
                                 "User ID=" + gs_NetLoginName + ";" +
                                 "Password=" + gs_NetPassword + ";";
                }
                else
                {
                    // Integrated security authenticates as the Windows account that runs the
                    // converter, so that account needs access to the source database.
                    sConnOldDb = "Provider=SQLOLEDB;" +
                                 ";Integrated Security=SSPI;" +
                                "Connect Timeout=500;" +  
                                "Persist Security Info=False;" +
                                "Data Source=" + gs_NetServerName  + ";" +
                                "Initial Catalog=" + gs_NetSQLDB + ";" ;
                }
                // The destination string uses the same two forms, switched by gs_isWinAuth instead
                // of gs_NetisWinAuth.
                if (!gs_isWinAuth)
                {
                    strConnDest = "Provider=SQLOLEDB;" +
                                  "Persist Security Info=True;" +
                                  "Connect Timeout=500;" +
                                  "Data Source=" + gs_ServerName + ";" +
                                  "Initial Catalog=" + gs_SQLDB + ";" +
                                  "User ID=" + gs_LoginName + ";" +
                                  "Password=" + gs_Password + ";";
                }
                else
                {
                    strConnDest =  "Provider=SQLOLEDB;" +
                                   ";Integrated Security=SSPI;" +
                                   "Connect Timeout=500;" + 
                                   "Persist Security Info=False;" +
                                   "Data Source=" + gs_ServerName + ";" +
                                   "Initial Catalog=" + gs_SQLDB + ";";
                }

                // Source files data base connection.

                cnSource = new System.Data.OleDb.OleDbConnection(sConnOldDb);

                // Destination files data base connection.

                cnDestination = new System.Data.OleDb.OleDbConnection(strConnDest);


                // The source is opened first; if it throws, the destination is never opened and
                // the catch runs.
                cnSource.Open();
                cnDestination.Open();

                return true;
            }
            catch (Exception e)
            {

                // Maps g_ConvertFrom to the source year named in the log: 1 gives 2010/2011, 2
                // gives 2012, 3 gives 2013, and any other value gives 2014.
                if (g_ConvertFrom == 1)
                {
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName +" 2010/2011 datfile.");
                }
                else if (g_ConvertFrom == 2)
                {
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName + " 2012 datfile.");
                }
                else if (g_ConvertFrom == 3)
                {
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName + " 2013 datfile.");
                }
                else
                {
                    Errfile.WriteLine("Unable to establish connection with " + gs_ProductName + " 2014 datfile.");
                }
                Console.Write(e.Message);
                return false;
            }
        }

        /// <summary>
        /// This function opens the data bases connections then fetches the table
        /// by table records from the selected Source and writes them to destination
        /// by adding new columns and modifying the required columns.
        /// </summary>
        /// <returns></returns>
        public bool StartConversion()
        {
            // Any exception that escapes the steps below ends the run with false and writes no log
            // line from this method.
            try
            {

                bool bRes=true;
                bRes = fp_ConnectToDBs();
                if (!bRes)
                {

                    // The message box repeats the year mapping used in the log line written by
                    // fp_ConnectToDBs.
                    if (g_ConvertFrom == 1)
                    {
                        MessageBox.Show(gs_ProductName + " " + Properties.Resources.Year +" was not able to connect to "+ gs_ProductName +" 2010/2011 datafile.");
                    }
                    else if (g_ConvertFrom == 2)
                    {
                        MessageBox.Show(gs_ProductName + " " + Properties.Resources.Year + " was not able to connect to " + gs_ProductName + " 2012 datafile.");
                    }
                    else if (g_ConvertFrom == 3)
                    {
                        MessageBox.Show(gs_ProductName + " " + Properties.Resources.Year + " was not able to connect to " + gs_ProductName + " 2013 datafile.");
                    }
                    else 
                    {
                        MessageBox.Show(gs_ProductName + " " + Properties.Resources.Year + " was not able to connect to " + gs_ProductName + " 2014 datafile.");
                    }
                    return false;
                }

                // The list order is the copy order. The one-based position of each name becomes
                // the nIndex passed to the transfer routine and shown on the progress form.
                ArrayList lstTables = new ArrayList();

                lstTables.Add("account_code");
                lstTables.Add("accounting");
                lstTables.Add("address");
                lstTables.Add("AOSTable");
                lstTables.Add("calendar_category");
                // Tables added only when g_ConvertFrom exceeds 1 are never read for format 1; the
                // two added only above 2 are read from format 3 on. Each name is placed inside [ ]
                // in SELECT and COUNT statements, so it must match the source table name exactly.
                if (g_ConvertFrom > 1)
                    lstTables.Add("ChartFilters");
                if (g_ConvertFrom > 1)
                    lstTables.Add("chart_series_param");
                lstTables.Add("communications");
                lstTables.Add("contact");
                lstTables.Add("contact_checkbox");
                lstTables.Add("contact_misc");
                lstTables.Add("dev");
                lstTables.Add("document");
                lstTables.Add("document_access");
                lstTables.Add("document_contact");
                lstTables.Add("document_project");
                lstTables.Add("document_security");
                lstTables.Add("document_security_group");
                lstTables.Add("drawing");
                lstTables.Add("drawing_contact");
                lstTables.Add("drawing_document");
                lstTables.Add("drawing_project");
                lstTables.Add("email");
                lstTables.Add("email_attachment");
                lstTables.Add("event");
                lstTables.Add("event_attendee");
                lstTables.Add("event_document");
                lstTables.Add("event_recurrence");
                lstTables.Add("event_type");
                lstTables.Add("file_assets");
                if (g_ConvertFrom > 1)
                    lstTables.Add("home");
                lstTables.Add("home_elements");
                lstTables.Add("home_master_items");
                lstTables.Add("home_master_tabs");
                lstTables.Add("import_destination");
                lstTables.Add("import_source");
                lstTables.Add("import_template");
                lstTables.Add("invoice");
                lstTables.Add("invoice_defaults");
                lstTables.Add("invoice_lineitems");
                if (g_ConvertFrom > 2)
                    lstTables.Add("invoice_options");
                lstTables.Add("note");
                lstTables.Add("note_contact");
                lstTables.Add("note_document");
                lstTables.Add("note_project");
                lstTables.Add("ol_client");
                lstTables.Add("pref_address_tab");
                lstTables.Add("pref_bill_label");
                lstTables.Add("pref_communication_types");
                lstTables.Add("pref_contact_custom_checkbox");
                lstTables.Add("pref_document_template");
                lstTables.Add("pref_document_template_filter");
                lstTables.Add("pref_document_type");
                lstTables.Add("pref_job_codes");
                lstTables.Add("pref_milestones");
                lstTables.Add("pref_note_type");
                lstTables.Add("pref_phases");
                lstTables.Add("pref_phases_job_codes");
                lstTables.Add("pref_project_custom_field");
                lstTables.Add("pref_project_team");
                lstTables.Add("pref_project_team_member");
                lstTables.Add("pref_project_types");
                lstTables.Add("pref_task");
                lstTables.Add("pref_task_type");
                lstTables.Add("pref_task_user");
                lstTables.Add("preferences");
                lstTables.Add("preferences_locale");
                lstTables.Add("preferences_printer");
                lstTables.Add("preferences_tree");
                lstTables.Add("preferences_user");
                lstTables.Add("preferences_user_defaults");
                lstTables.Add("preferences_web");
                lstTables.Add("project");
                lstTables.Add("project_address");
                lstTables.Add("project_award");
                lstTables.Add("project_bill");
                lstTables.Add("project_contact");
                lstTables.Add("project_custom_field");
                lstTables.Add("project_function_codes");
                lstTables.Add("project_job_code");
                lstTables.Add("project_member");
                lstTables.Add("project_misc");
                lstTables.Add("project_phase");
                lstTables.Add("project_phase_job_code");
                lstTables.Add("project_profile_code");
                lstTables.Add("project_publication");
                lstTables.Add("project_task");
                lstTables.Add("project_task_contact");
                lstTables.Add("project_task_type");
                lstTables.Add("project_task_user");
                lstTables.Add("QBProjectAccounts");
                if (g_ConvertFrom > 1)
                    lstTables.Add("report");
                lstTables.Add("report_category");
                lstTables.Add("report_file");
                lstTables.Add("report_file_join");
                lstTables.Add("report_param_values");
                lstTables.Add("report_params");
                lstTables.Add("report_pref");
                lstTables.Add("report_tab_param");
                lstTables.Add("report_tabs");
                lstTables.Add("rfi");
                lstTables.Add("rfi_contact");
                lstTables.Add("rfi_project");
                lstTables.Add("search_criteria");
                lstTables.Add("search_parameters");
                lstTables.Add("security_group");
                lstTables.Add("security_group_privilege");
                lstTables.Add("security_group_report");
                lstTables.Add("security_privilege");
                lstTables.Add("security_privilege_category");
                lstTables.Add("slider_user");
                lstTables.Add("submittal");
                lstTables.Add("submittal_contact");
                lstTables.Add("submittal_project");
                lstTables.Add("submittal_status_history");
                lstTables.Add("sync_deleted_items");
                lstTables.Add("tax");
                lstTables.Add("temp_user_document_project_folder");
                lstTables.Add("temp_user_document_project_folder_filtered");
                lstTables.Add("temp_user_document_project_folder_tree");
                lstTables.Add("time_expense");
                lstTables.Add("tmp_time_expense_summary");
                lstTables.Add("tmp_user_document_project_folder");
                lstTables.Add("tmp_user_document_project_folder_filtered");
                lstTables.Add("tmp_user_document_project_folder_tree");
                // Format 1 lists these tables under their plain names and fnTransferTable appends
                // _table when writing them; later formats read and write the suffixed names
                // directly.
                if (g_ConvertFrom > 1)
                    lstTables.Add("transaction_table");
                else
                    lstTables.Add("transaction");
                lstTables.Add("transaction_items");
                if (g_ConvertFrom > 1)
                    lstTables.Add("user_table");
                else
                    lstTables.Add("user");
                lstTables.Add("user_chart_categories");
                lstTables.Add("user_contact");
                lstTables.Add("user_document_filter");
                lstTables.Add("user_document_filter_params");
                lstTables.Add("user_home_master_items");
                lstTables.Add("user_hr");
                lstTables.Add("user_list_filter");
                lstTables.Add("user_pref_document_template_filter");
                lstTables.Add("user_security_privilege");
                lstTables.Add("user_security_report");
                lstTables.Add("user_stats");
                lstTables.Add("user_sync_contact");
                lstTables.Add("user_sync_email");
                lstTables.Add("user_sync_event");
                lstTables.Add("user_sync_options");
                if (g_ConvertFrom > 2)
                    lstTables.Add("user_registry");
                lstTables.Add("value_lists");
                lstTables.Add("value_lists_values");
                // progTables.Maximum equals the number of names placed in the list above.
                objProgress = new frmProgress();
                objProgress.progTables.Maximum = lstTables.Count;
                objProgress.Text = gs_ProductName + " " + Properties.Resources.Year + " Conversion Tool";
                objProgress.Show();
 
                // Only format 1 runs updateDatFile after its copy; formats 2 and up go straight to
                // ff_ApplyUpdates.
                if (g_ConvertFrom == 1)
                {
                    for (int i = 0;i <= lstTables.Count - 1 ; i++)
                    {

                        // i+1 makes the reported position one-based, so the first table shows as 1
                        // of N. The first failing table ends the whole run and later tables are
                        // never attempted.
                        if (!fnTransferTable(lstTables[i].ToString(), i+1, lstTables.Count))
                        {

                            Errfile.WriteLine("Error occured while converting existing " + gs_ProductName + " datafile to " + gs_ProductName + Properties.Resources.Year + ".");
                            return false;
                        }

                    }
                    // File modification post table transfer
                    updateDatFile();

                }
                else if (g_ConvertFrom == 2)
                {
                    // The if statement is the whole loop body, so the same stop-on-first-failure
                    // rule applies as for format 1.
                    for (int i = 0; i <= lstTables.Count - 1; i++)

                    if (!fnTransferTableNET(lstTables[i].ToString(), i+1, lstTables.Count))
                    {

                        Errfile.WriteLine("Error occured while converting existing " + gs_ProductName + " datafile to " + gs_ProductName + Properties.Resources.Year + ".");
                        return false;
                    }
                }
                else if (g_ConvertFrom >= 3)
                {
                    // Every format number from 3 up uses the replace-then-bulk-insert routine.
                    for (int i = 0; i <= lstTables.Count - 1; i++)

                    if (!fnTransferTableNETNew(lstTables[i].ToString(), i + 1, lstTables.Count))
                    {

                        Errfile.WriteLine("Error occured while converting existing " + gs_ProductName + " datafile to " + gs_ProductName + Properties.Resources.Year + ".");
                        return false;
                    }
                }

                // Updates run after every format and their result becomes the return value; the
                // progress form is closed only on this path.
                bRes = ff_ApplyUpdates();

                objProgress.Close();
                return bRes;
            }
            catch (Exception)
            {
 
                return false;
            }
        }
        /// <summary>
        /// Function to bypass any query error.
        /// </summary>
        /// <param name="objConnection">Object of Connection Class</param>
        /// <param name="sSQL">string Having the Query</param>
        /// <param name="pValues">Values for the ? parameters of the query</param>
        private void fp_ByPassError(OleDbConnection objConnection, string sSQL, params object[] pValues)
        {
            // Runs a non-query on cnDestination with positional ? values and discards any
            // exception. A failing statement leaves no log entry and the caller cannot tell that
            // it failed.
            OleDbCommand objCommand = new OleDbCommand();
            try
            {
                objCommand = new OleDbCommand(sSQL);
                objCommand.Connection = cnDestination;
                fp_AddParameters(objCommand, pValues);
                objCommand.ExecuteNonQuery();

            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Returns the first column of the first row as text, run on cnDestination. A failure, no
        /// rows (null from ExecuteScalar, whose ToString throws into the catch) and a NULL value
        /// (DBNull, which prints as empty) all come back as "". Example: SUM over no matching rows
        /// gives NULL and therefore "".
        /// </summary>
        private string fp_GetQueryScalar(OleDbConnection objConnection, string sSQL, params object[] pValues)
        {
            OleDbCommand objCommand = new OleDbCommand();
            try
            {
                objCommand = new OleDbCommand(sSQL);
                objCommand.Connection = cnDestination;
                fp_AddParameters(objCommand, pValues);
                return objCommand.ExecuteScalar().ToString();
            }
            catch (Exception)
            {
                return "";
            }
        }

        /// <summary>
        /// Replaces the parameters of the command by the given values, in the order of the ? markers.
        /// </summary>
        private static void fp_AddParameters(OleDbCommand pCommand, object[] pValues)
        {
            // Clearing first lets one OleDbCommand be reused with different text. OLE DB binds by
            // position, so the "?" name is ignored and the values must follow the order of the ?
            // markers; a C# null is sent as DBNull.
            pCommand.Parameters.Clear();
            if (pValues == null)
            {
                return;
            }
            foreach (object oValue in pValues)
            {
                pCommand.Parameters.AddWithValue("?", oValue ?? DBNull.Value);
            }
        }

        /// <summary>
        /// Binds, executes and returns the affected row count. The finally clears the parameters
        /// even when execution throws, so a shared command never carries stale values into its next
        /// statement.
        /// </summary>
        private int fp_ExecuteWithValues(OleDbCommand pCommand, params object[] pValues)
        {
            fp_AddParameters(pCommand, pValues);
            try
            {
                return pCommand.ExecuteNonQuery();
            }
            finally
            {
                pCommand.Parameters.Clear();
            }
        }

        /// <summary>
        /// Same binding rule as fp_ExecuteWithValues for single-value queries. The raw object is
        /// returned, so a missing row gives null and a NULL column gives DBNull.
        /// </summary>
        private object fp_ScalarWithValues(OleDbCommand pCommand, params object[] pValues)
        {
            fp_AddParameters(pCommand, pValues);
            try
            {
                return pCommand.ExecuteScalar();
            }
            finally
            {
                pCommand.Parameters.Clear();
            }
        }

        /// <summary>
        /// Post-copy clean-up for format 1 data. It derives invoice line totals, flips negative
        /// payment amounts, fills event data, inserts home rows, settles the document root and
        /// rebuilds template and document paths, in that order, because later path statements read
        /// the doc_storage_path_win written earlier. SQL steps go through fp_ByPassError, so a
        /// failing statement is skipped silently, while an exception in the C# code ends the method
        /// through the outer catch.
        /// </summary>
        private void updateDatFile()
        {
            try
            {
                string strSQL = "UPDATE invoice_lineitems ";
                System.Data.DataTable data = null;
                // Copies each phase's fixed budget onto its invoice lines first; the percentage
                // columns computed below divide by this copied value.
                strSQL += "SET invoice_lineitems.clc_budget_fees_fixed = project_phase.clc_budget_fees_fixed";
                strSQL += " FROM invoice_lineitems INNER JOIN project_phase  ";
                strSQL += " ON invoice_lineitems.project_phase_id=project_phase.project_phase_id ";
                fp_ByPassError(cnDestination,strSQL );

                // With GetAllRows true, gf_GetDataTable fills from row 0 up to maxRecords, so this
                // reads at most 3000 invoice lines with their invoice dates.
                strSQL = "SELECT IL.invoice_lineitem_id, IL.project_phase_id, IL.invoice_id, I.invoice_date " ;
                strSQL += "FROM invoice_lineitems IL INNER JOIN invoice I ON IL.invoice_id=I.invoice_id;";
                data = gf_GetDataTable(cnDestination, strSQL, 0, 30000, 3000, true);
                string strClcInvoicedAmt;
                int i = 0;
                objProgress.progRecords.Maximum = data.Rows.Count + 1;
                foreach (DataRow eachRow in data.Rows)
                {
                    i = i + 1;
                    // Sums the line amounts of invoices on the same phase dated before this line's
                    // invoice: DATEDIFF in minutes from this date to the other invoice date is
                    // negative only for earlier invoices. Example: invoices on the 1st and the
                    // 15th; a line on the 15th sums the 1st's lines, a line on the 1st sums
                    // nothing.
                    strSQL ="SELECT SUM(amount) FROM invoice_lineitems WHERE invoice_id IN ";
                    strSQL += "(SELECT invoice_id FROM invoice WHERE DATEDifF(MINUTE, ?, invoice_date) < 0) ";
                    strSQL += "AND project_phase_id= ?;";
                    strClcInvoicedAmt = fp_GetQueryScalar(cnDestination, strSQL, eachRow["invoice_date"], eachRow["project_phase_id"].ToString());
                    // No earlier invoices makes SUM NULL, which arrives as ""; it becomes 0 so the
                    // update writes 0. Text that still fails TryParse also leaves dClcInvoicedAmt
                    // at 0.
                    if (strClcInvoicedAmt == "")
                    {
                        strClcInvoicedAmt = "0";
                    }
                    decimal dClcInvoicedAmt;
                    decimal.TryParse(strClcInvoicedAmt, out dClcInvoicedAmt);

                    // Example: earlier invoiced 2,500 with phase budget 10,000 gives
                    // clc_invoiced_fees_fixed 2,500, clc_invoiced_percent 0.25 and
                    // clc_invoiced_fees_remaining 7,500; a line amount of 1,000 gives
                    // invoice_bill_percent 0.1. Without a budget both percentages are NULL and
                    // remaining is 0 minus the invoiced sum.
                    strSQL = "UPDATE invoice_lineitems SET clc_invoiced_fees_fixed = ?, ";
                    strSQL = strSQL + "clc_invoiced_percent = CASE WHEN ISNULL(clc_budget_fees_fixed, 0) > 0 THEN ? / clc_budget_fees_fixed ELSE NULL END, ";
                    strSQL += "invoice_bill_fees = amount, ";
                    strSQL += "invoice_bill_percent = CASE WHEN ISNULL(clc_budget_fees_fixed, 0) > 0 THEN amount / clc_budget_fees_fixed ELSE NULL END, ";
                    strSQL = strSQL + "clc_invoiced_fees_remaining = ISNULL(clc_budget_fees_fixed, 0) - ?";
                    strSQL = strSQL + " WHERE invoice_lineitem_id = ?;";
                    // The same decimal is bound three times because each ? needs its own
                    // positional value, and the line id comes last to match the WHERE marker.
                    fp_ByPassError(cnDestination, strSQL, dClcInvoicedAmt, dClcInvoicedAmt, dClcInvoicedAmt, eachRow["invoice_lineitem_id"].ToString());
                

                    // Progress shows i of the loaded lines; DoEvents lets the form repaint and
                    // respond during this long loop.
                    this.objProgress.lblTableName.Text = "Upgrading Table " + "invoice_lineitems";
                    this.objProgress.txtProg.Text = i.ToString() + "/" + data.Rows.Count.ToString();
                    this.objProgress.progTables.Value = 140;
                    this.objProgress.progRecords.Value = i;
                    Application.DoEvents();
                }
                //UPDATE OF PROJECT PHASE DONE. USER SYNCH FLAG FOR SEARCH 
                strSQL = "UPDATE user_sync_contact SET flag_for_search=1;";
                fp_ByPassError(cnDestination,strSQL );

                strSQL = "UPDATE user_sync_event SET flag_for_search=1;";
                fp_ByPassError(cnDestination,strSQL );

                // Payment, retainer, credit and refund amounts stored negative are flipped: -150
                // becomes 150, and the WHERE leaves positive values untouched.
                strSQL = "UPDATE invoice SET payment_received=payment_received*-1 WHERE payment_received<0;";

                fp_ByPassError(cnDestination,strSQL );

                strSQL = "UPDATE invoice SET retainer_payment_from=retainer_payment_from*-1 WHERE retainer_payment_from<0;";

                fp_ByPassError(cnDestination,strSQL );

                strSQL = "UPDATE invoice SET credit_payment=credit_payment*-1 WHERE credit_payment<0;";

                fp_ByPassError(cnDestination,strSQL );

                strSQL = "UPDATE invoice SET refund_amount=refund_amount*-1 WHERE refund_amount<0;";

                fp_ByPassError(cnDestination,strSQL );

                strSQL = "DELETE FROM sync_deleted_items;";
                fp_ByPassError(cnDestination,strSQL );

                // Fills the event_type text from the linked event type name only where it is NULL
                // or empty, so existing text is kept.
                strSQL = "UPDATE E Set E.event_type = ET.name " ;
                strSQL += "FROM event E INNER JOIN event_type ET ON E.event_type_id=ET.event_type_id ";
                strSQL += "WHERE E.event_type IS NULL OR E.event_type = '';";
                fp_ByPassError(cnDestination,strSQL );

                // duration is overwritten with clc_duration wherever clc_duration is not NULL.
                strSQL = "UPDATE Event set duration=clc_duration WHERE clc_duration is not Null;";
                fp_ByPassError(cnDestination,strSQL );
                
                // Home rows are inserted before the document work; a failure inside
                // fp_InsertHomeRecords is swallowed there, so the path section still runs.
                fp_InsertHomeRecords();

                    #region "Document Path Updation"
                    // MAX picks a single root when preferences holds several rows; a NULL or
                    // failed read comes back as "".
                    string strRootLoc="";
                    if (gb_UseMacPath)
                    {
                        strRootLoc = "SELECT MAX(doc_storage_path_mac) FROM preferences;";
                    }
                    else
                    {
                        strRootLoc = "SELECT MAX(doc_storage_path_win) FROM preferences;";
                    }
                    strRootLoc = fp_GetQueryScalar(cnDestination, strRootLoc);
                    // A Windows root that is not already UNC is first resolved as a mapped drive;
                    // if it is still local, the folder is shared and replaced by an IPv4-based
                    // share path. Example: a mapped Z:\Docs becomes the drive's remote name
                    // followed by \Docs.
                    if (!gb_UseMacPath && !strRootLoc.StartsWith(@"\\")) //External storage logic 
                    {
                        strRootLoc = GetUniversalName(strRootLoc);
                        if (!strRootLoc.StartsWith(@"\\"))
                        {
                            strRootLoc = ConvertLocalFilePathsToUNCPath(strRootLoc);
                        }
                    }

                    // Mac roots become UNC in SQL by prefixing \\ and the server name to
                    // doc_storage_path_mac; the forward slashes left in the value are turned into
                    // backslashes a few statements later. For Windows the resolved strRootLoc is
                    // stored as it is.
                    if (gb_UseMacPath)
                    {
                        strSQL = "UPDATE preferences SET doc_storage_path_win=?+doc_storage_path_mac;";
                        fp_ByPassError(cnDestination, strSQL, @"\\" + gs_ArchiOfficeServer);
                    }
                    else
                    {
                        strSQL = "UPDATE preferences SET doc_storage_path_win=?;";
                        fp_ByPassError(cnDestination, strSQL, strRootLoc);
                    }

                    // The link path gets the server prefix only for Mac data; for Windows it is
                    // copied from the storage path after the folder tree is built.
                    if (gb_UseMacPath)
                    {
                        strSQL = "UPDATE preferences SET doc_link_path_win=?+doc_link_path_mac;";
                        fp_ByPassError(cnDestination, strSQL, @"\\" + gs_ArchiOfficeServer);
                    }

                    // Must run after doc_storage_path_win is written, because
                    // fp_CreateFolderStructure reads the root from preferences and stores
                    // file_unc_path values that the template statements below fill only where they
                    // are still NULL.
                    fp_CreateFolderStructure(); 
                    // '\\' in this C# string reaches SQL as a single backslash, so every '/' in
                    // the stored root becomes '\'.
                    strSQL = "UPDATE preferences SET doc_storage_path_win=replace(doc_storage_path_win,'/','\\')";
                    fp_ByPassError(cnDestination, strSQL);

                    if (!gb_UseMacPath)
                    {
                        strSQL = "UPDATE preferences SET doc_link_path_win=doc_storage_path_win";
                        fp_ByPassError(cnDestination, strSQL);
                    }

                    // These template titles map to file names without the inner space, matching
                    // the renames that fp_CreateFolderStructure applies to the copied files.
                    strSQL = "UPDATE pref_document_template set file_name ='4F LienWavier.rtf' where file_title='4F. Lien Waiver';";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "UPDATE pref_document_template set file_name ='4F SwornStatement.rtf' where file_title='4F. Sworn Statement';";
                    fp_ByPassError(cnDestination, strSQL);

                    if (gb_UseMacPath)
                    {
                        // Builds root + /Templates2012/ + the folder part of file_path_pc (the
                        // title removed) + the file name, or the title when no name is set.
                        // Example: file_path_pc Forms/Lien with title Lien and file_name Lien.rtf
                        // gives root/Templates2012/Forms/Lien.rtf before the slash clean-up below.
                        strSQL = "UPDATE pref_document_template SET file_unc_path= (select preferences.doc_storage_path_win from preferences)+ '/Templates2012/'+replace(file_path_pc,file_title,'') + '' + CASE WHEN ISNULL(FILE_NAME,'')='' THEN file_title ELSE   FILE_NAME END WHERE file_unc_path is NULL;";
                    }
                    else
                    {
                        strSQL = "UPDATE pref_document_template SET file_unc_path=(select preferences.doc_storage_path_win from preferences)+ '/Templates2012/'+replace(file_path_pc,file_title,'') + '' + CASE WHEN ISNULL(FILE_NAME,'')='' THEN file_title ELSE   FILE_NAME END WHERE file_unc_path is NULL;";
                    }
                    fp_ByPassError(cnDestination, strSQL);
                    // The C# text '\\/' is the SQL pattern \/, so a backslash followed by a slash
                    // collapses to one backslash before the remaining slashes are converted.
                    strSQL = "UPDATE pref_document_template SET file_unc_path=replace(file_unc_path,'\\/','\\')";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "UPDATE pref_document_template SET file_unc_path=replace(file_unc_path,'/','\\')";
                    fp_ByPassError(cnDestination, strSQL);

                    // Drops one leading '/' from file_path_pc; substring from position 2 keeps the
                    // rest, so '/Forms' becomes 'Forms'.
                    strSQL = "UPDATE pref_document_template set file_path_pc=case when Left(file_path_pc,1)='/' THEN substring(file_path_pc,2,len(file_path_pc)) else file_path_pc end;";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "UPDATE pref_document_template set file_path_pc=case when Left(file_path_pc,1)='' THEN substring(file_path_pc,2,len(file_path_pc)) else file_path_pc end;";
                    fp_ByPassError(cnDestination, strSQL);

                    // Same single leading-slash removal for file_unc_path.
                    strSQL = "UPDATE pref_document_template set file_unc_path=case when Left(file_unc_path,1)='/' THEN substring(file_unc_path,2,len(file_unc_path)) else file_unc_path end;";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "UPDATE pref_document_template set file_unc_path=case when Left(file_unc_path,1)='' THEN substring(file_unc_path,2,len(file_unc_path)) else file_unc_path end;";
                    fp_ByPassError(cnDestination, strSQL);
                    
                    // Documents Table Folder Path modifications
                    if (!gb_UseMacPath)
                    {
                        // For Windows data a trailing '.' on a file name is cut and a storage
                        // folder ending in './' ends in '/' instead. Example: 'Report.' becomes
                        // 'Report' and 'Plans./' becomes 'Plans/', matching how
                        // fp_CreateFolderStructure names the folders it creates.
                        strSQL = "update document set file_name= substring(file_name, 1, (len(file_name) - 1)) from document where right(file_name,1)='.';";
                        fp_ByPassError(cnDestination, strSQL);
                        strSQL = "update document set file_storage_structure= substring(file_storage_structure, 1, (len(file_storage_structure) - 2))+'/' from document where right(file_storage_structure,2)='./';";
                        fp_ByPassError(cnDestination, strSQL);
                    }
                    // Removes the file name from its own storage path, first followed by a
                    // backslash, then by a slash, then bare, so file_storage_structure keeps only
                    // the folder part. Example: 'Proj/Plan.pdf/' with file_name Plan.pdf becomes
                    // 'Proj/'.
                    strSQL = "update document set file_storage_structure=replace(file_storage_structure,file_name+'\\','') WHERE file_name is not NULL;";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "update document set file_storage_structure=replace(file_storage_structure,file_name+'/','') WHERE file_name is not NULL;";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "update document set file_storage_structure=replace(file_storage_structure,file_name,'') WHERE file_name is not NULL;";
                    fp_ByPassError(cnDestination, strSQL);
                    // Stored documents that are not links get root + \ + folder + name; links are
                    // handled next.
                    strSQL = "UPDATE document SET file_unc_path=(select preferences.doc_storage_path_win from preferences)+'\\' + file_storage_structure + file_name WHERE file_name is not NULL AND is_link is null;";
                    fp_ByPassError(cnDestination, strSQL);

                    // Windows links keep their own stored folder as the path, and a linked folder
                    // ending in '/' loses that slash; Mac links get the \\server prefix instead.
                    if (!gb_UseMacPath)
                    {
                        strSQL = "UPDATE document SET file_unc_path= file_storage_structure + file_name WHERE file_name is not NULL AND is_link =1;";
                        fp_ByPassError(cnDestination, strSQL);
                        strSQL = "UPDATE document SET file_unc_path= substring(file_storage_structure,1,(len(file_storage_structure) - 1)) WHERE (right(file_storage_structure,1)='/') AND (is_link =1 AND is_Folder=1);";
                        fp_ByPassError(cnDestination, strSQL);
                    }
                    else
                    {
                        strSQL = "UPDATE document SET file_unc_path= ? + file_storage_structure + file_name WHERE file_name is not NULL AND is_link =1;";
                        fp_ByPassError(cnDestination, strSQL, @"\\" + gs_ArchiOfficeServer);
                        strSQL = "UPDATE document SET file_unc_path=  ? + file_storage_structure WHERE is_link =1 AND is_Folder=1;";
                        fp_ByPassError(cnDestination, strSQL, @"\\" + gs_ArchiOfficeServer);
                    }
                    // Rows still without a path take their parent's path plus a backslash and
                    // their own name. It is a single set-based update, so a row whose parent was
                    // still NULL when it ran stays NULL and falls to the fallbacks below.
                    strSQL = "UPDATE e SET e.file_unc_path =d.file_unc_path  + '\\'+ e.file_name  from document d, document e WHERE d.document_id=e.parent_id and e.file_unc_path is null;";
                    fp_ByPassError(cnDestination, strSQL);
                    // Folders without a file name get root + folder + title; any rows still NULL
                    // with no file name get root + folder; the last statement turns every '/' into
                    // '\'.
                    strSQL = "update document set file_unc_path=(select preferences.doc_storage_path_win from preferences)+'\\' + file_storage_structure + title WHERE (file_unc_path is NULL and file_name is NULL) and (is_folder=1 and title is not null);";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "update document set file_unc_path=(select preferences.doc_storage_path_win from preferences)+'\\' + file_storage_structure  WHERE file_unc_path is NULL and file_name is NULL;";
                    fp_ByPassError(cnDestination, strSQL);
                    strSQL = "UPDATE document set file_unc_path=replace(file_unc_path,'/','\\');";
                    fp_ByPassError(cnDestination, strSQL);

                    #endregion



                    // Task percent is the budget hours of completed tasks over total task budget
                    // hours; when any phase has a zero denominator the statement errors and
                    // fp_ByPassError swallows it, so no row changes.
                    strSQL = "UPDATE project_phase SET clc_tasks_percent = ( clc_t_bdgt_hrs_compl_tsks / clc_tasks_budget_hours);";
                    fp_ByPassError(cnDestination, strSQL);

                    #region "Finance Updations"
                    // The two template type columns fill each other wherever one is NULL, so
                    // afterwards they agree on every row where either had a value.
                    strSQL = "UPDATE pref_document_template SET PREF_DOCUMENT_TYPE_ID=clc_file_type_id where PREF_DOCUMENT_TYPE_ID IS null;";
                    fp_ByPassError(cnDestination, strSQL);

                    strSQL = "UPDATE pref_document_template SET clc_file_type_id=PREF_DOCUMENT_TYPE_ID where clc_file_type_id IS null;";
                    fp_ByPassError(cnDestination, strSQL);

                    // Communications take system_type_id from their communication type only where
                    // it is missing.
                    strSQL = "UPDATE C Set C.system_type_id=PC.system_type_id FROM communications C INNER JOIN Pref_Communication_Types PC on PC.Communication_type_id=C.communication_type_id ";
                    strSQL += " WHERE C.system_type_id is null;";

                    fp_ByPassError(cnDestination, strSQL);

                    // Name display formats switch placeholder brackets from <...> to {...}:
                    // '<First> <Last>' becomes '{First} {Last}'.
                    strSQL = "UPDATE preferences_locale set contact_name_display_format=replace(replace(contact_name_display_format,'<','{'),'>','}'),user_name_display_format=replace(replace(user_name_display_format,'<','{'),'>','}') ;";

                    fp_ByPassError(cnDestination, strSQL);
                    // Every invoice present after the copy is marked as legacy.
                    strSQL = "UPDATE invoice set is_legacy_invoice=1;";
                    fp_ByPassError(cnDestination, strSQL);
                    #endregion

                    //Task percent estimated  Updation
                    strSQL = "UPDATE pp SET pp.clc_tasks_percent_estimated = PT.clc_percent_estimate FROM project_phase pp INNER JOIN  ";
                    // Estimated percent per phase = (budget hours of completed tasks + budget
                    // hours × estimated percent of the other tasks) / all budget hours, rounded to
                    // two places. Example: completed 10 h and open 20 h at 0.5 give (10 + 10) / 30
                    // = 0.67. HAVING leaves out phases whose budget hours sum to zero or NULL.
                    strSQL += " (SELECT phase_id, ROUND((SUM(CASE WHEN status = 'Completed' THEN ISNULL(budget_hours, 0) ELSE 0 END) + SUM(CASE WHEN status <> 'Completed' THEN ISNULL(budget_hours,0) * ";
                    strSQL += " ISNULL(percent_complete_estimated,0) ELSE 0 END)) / SUM(ISNULL(budget_hours,0)),2) AS clc_percent_estimate FROM project_task GROUP BY phase_id HAVING SUM(budget_hours) > 0) PT ON pp.project_phase_id = PT.phase_id";
                    fp_ByPassError(cnDestination, strSQL);
                    #region "Document Templates delete"
                    // Removes invoice templates that are not system files, keeping only the one
                    // titled Invoices.
                    strSQL = "DELETE FROM  pref_document_template WHERE is_invoice = 1 AND (is_system_file = 0 OR is_system_file IS NULL) AND file_title <> 'Invoices';";
                    fp_ByPassError(cnDestination, strSQL);
                    #endregion
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Builds the Templates2012 folder tree under the document root from pref_document_template
        /// rows, copies template files from root\Templates into it and stores each new path in
        /// file_unc_path. Rows without a file name become folders; rows with one are files whose
        /// folder comes from the parent row when parent_id is set. File-system and SQL steps have
        /// their own empty catches, so a failing row is skipped without any log entry.
        /// </summary>
        private void fp_CreateFolderStructure()
        {
            try
            {
                string strQuery = "";
                if (gb_UseMacPath)
                {
                    strQuery = "SELECT doc_storage_path_mac FROM preferences;";
                }
                else
                {
                    strQuery = "SELECT doc_storage_path_win FROM preferences;";
                }
                // fp_GetQueryScalar returns the first preferences row's value; "" means no root is
                // set or the read failed, and nothing is created.
                string strRootLoc = fp_GetQueryScalar(cnDestination, strQuery);
                if (strRootLoc == "")
                {
                    return; // Continu .. as there is no root folder location set Yet
                }

                // Mac roots are relative to the server, so they get the \\server prefix; their
                // slashes are converted when the file paths are built.
                if (gb_UseMacPath)
                {
                    strRootLoc = @"\\" + gs_ArchiOfficeServer + strRootLoc;
                }

                System.Data.DataTable data = null;
                int i = 0;
                strQuery = "SELECT pref_document_template_id,pref_document_type_id,file_path_pc,file_path_mac,file_name,file_title,parent_id FROM pref_document_template;";
                // All template rows up to 3000 are loaded in one call because GetAllRows is true.
                data = gf_GetDataTable(cnDestination, strQuery, 0, 30000, 3000, true);
                string strFilePath = "";
                string strFileName = "";
                string strOldFile = "";
                string strNewFile = "";
                string strNewFilePath = "";
                for (i = 0; i < data.Rows.Count; i++)
                {
                    if (gb_UseMacPath)
                    {
                        strFilePath = data.Rows[i]["file_path_mac"].ToString();
                        // Mac paths drop one leading '/', and an empty Mac path falls back to the
                        // PC path.
                        if (strFilePath.Length > 0 && strFilePath.Substring(0, 1) == "/")
                        {
                            strFilePath = strFilePath.Substring(1);
                        }
                        if (strFilePath == "")
                        {
                            strFilePath = data.Rows[i]["file_path_pc"].ToString();
                        }
                    }
                    else
                    {
                        strFilePath = data.Rows[i]["file_path_pc"].ToString();
                    }
                        strFileName = data.Rows[i]["file_name"].ToString();
                        // Rows named Invoice Type A or B get neither a folder nor a copy.
                        if (strFileName == "Invoice Type A" || strFileName == "Invoice Type B")
                        {
                            //Invoice Types;
                        }
                        else
                        {
                            if (strFileName == "")
                            {
                                //Directory Creation
                                try
                                {
                                    // Windows folder names lose a trailing '.', matching the
                                    // document clean-up in updateDatFile; a folder named Invoices
                                    // is never created.
                                    if (!gb_UseMacPath && strFilePath.EndsWith("."))
                                    {
                                        strFilePath = strFilePath.Substring(0, strFilePath.Length - 1);
                                    }
                                    if (strFilePath != "Invoices")
                                    {
                                        // Example: root \\srv\Docs and path Forms give
                                        // \\srv\Docs\Templates2012\Forms. CreateDirectory also
                                        // creates missing parents and does nothing for a folder
                                        // that already exists.
                                        strNewFilePath = strRootLoc + @"\Templates2012\" + strFilePath;
                                        System.IO.Directory.CreateDirectory(strNewFilePath);
                                        System.IO.DirectoryInfo diSubDir = new System.IO.DirectoryInfo(strNewFilePath);
                                        gp_ApplyFolderPermission(diSubDir);
                                        strQuery = "UPDATE pref_document_template set file_unc_path=? WHERE pref_document_template_id=?";
                                        fp_ByPassError(cnDestination, strQuery, strNewFilePath, data.Rows[i]["pref_document_template_id"].ToString());
                                    }

                                }
                                catch (Exception)
                                {
                                }
                            }
                            else // file is  actual document thats need to be moved.
                            {
                                try
                                {
                                    // Removing the title leaves the folder part of the path, and a
                                    // folder spelled Gerneral is written as General.
                                    strFilePath = strFilePath.Replace(data.Rows[i]["file_title"].ToString(), "");//Folder Name Check
                                    strFilePath = strFilePath.Replace("Gerneral", "General");
                                    // A row with a parent takes its folder from the parent's
                                    // file_path_pc instead; an unknown parent gives "", which puts
                                    // the file directly under Templates2012.
                                    string strNewPath = data.Rows[i]["parent_id"].ToString();
                                    if (strNewPath != "")
                                    {
                                        if (gb_UseMacPath)
                                        {
                                            strQuery = "SELECT file_path_pc FROM pref_document_template WHERE pref_document_template_id=?;";
                                        }
                                        else
                                        {
                                            strQuery = "SELECT file_path_pc FROM pref_document_template WHERE pref_document_template_id=?;";
                                        }
                                        strNewPath = fp_GetQueryScalar(cnDestination, strQuery, strNewPath);
                                        strFilePath = strNewPath;
                                    }
                                    
                                    if (strFilePath.Length > 0 && strFilePath.Substring(0, 1) == "/")
                                    {
                                        strFilePath = strFilePath.Substring(1);
                                    }
                                    if (!gb_UseMacPath && strFilePath.EndsWith("."))
                                    {
                                        strFilePath = strFilePath.Substring(0, strFilePath.Length - 1);
                                    }
                                    if (strFileName == "4F Sworn Statement.rtf")
                                        strFileName = "4F SwornStatement.rtf";
                                    if (strFileName == "4F Lien Wavier.rtf")
                                        strFileName = "4F LienWavier.rtf";
                                    
                                    // Sources are read flat from root\Templates by file name,
                                    // while targets go into the folder tree. Example: root
                                    // \\srv\Docs, folder Forms and file Lien.rtf copy
                                    // \\srv\Docs\Templates\Lien.rtf to
                                    // \\srv\Docs\Templates2012\Forms\Lien.rtf.
                                    strOldFile = strRootLoc + @"\Templates\" + strFileName;
                                    strNewFile = strRootLoc + @"\Templates2012\" + strFilePath + "\\" + strFileName;
                                    strNewFilePath = strRootLoc + @"\Templates2012\" + strFilePath;
                                    if (gb_UseMacPath)
                                    {
                                        strOldFile = strOldFile.Replace("/", @"\");
                                        strNewFile = strNewFile.Replace("/", @"\");
                                        strNewFilePath = strNewFilePath.Replace("/", @"\");
                                    }
                                    //Creating Subdirectory.
                                    try
                                    {
                                        System.IO.Directory.CreateDirectory(strNewFilePath);
                                        System.IO.DirectoryInfo diSubDir = new System.IO.DirectoryInfo(strNewFilePath);
                                        gp_ApplyFolderPermission(diSubDir);
                                    }
                                    catch (Exception)
                                    {
                                    }
                                    // Only names containing a dot are treated as files. File.Copy
                                    // does not overwrite, so an existing target throws into the
                                    // empty catch, and file_unc_path is still written with the new
                                    // path.
                                    if (strFileName.Contains("."))
                                    {
                                        try
                                        {
                                            System.IO.File.Copy(strOldFile, strNewFile);
                                            gp_ApplyFolderFilePermission(strNewFile);
                                        }
                                        catch (Exception)
                                        {
                                        }
                                        strQuery = "UPDATE pref_document_template set file_unc_path=? WHERE pref_document_template_id=?";
                                        fp_ByPassError(cnDestination, strQuery, strNewFile, data.Rows[i]["pref_document_template_id"].ToString());
                                    }
                                }
                                catch (Exception)
                                {
                                }
                            }
                        }
                    }
            }
            catch (Exception)
            {
 
            }
        }

        /// <summary>
        /// Copies all files and sub folders of the source folder into the target folder.
        /// </summary>
        public static void CopyFolder(System.IO.DirectoryInfo source, System.IO.DirectoryInfo target)
        {
            // Recurses depth-first, creating and filling each subfolder before copying the files
            // of the current folder. Each call has its own catch, so an error, such as an existing
            // target that CopyTo will not overwrite, stops the rest of that folder only while the
            // parent continues with its next entry.
            try
            {
                foreach (System.IO.DirectoryInfo diSubDir in source.GetDirectories())
                {
                    CopyFolder(diSubDir, target.CreateSubdirectory(diSubDir.Name));
                }
                foreach (System.IO.FileInfo fiFile in source.GetFiles())
                {
                    fiFile.CopyTo(System.IO.Path.Combine(target.FullName, fiFile.Name));
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Inserts the home records of every home master item for every user.
        /// </summary>
        private void fp_InsertHomeRecords()
        {
            // Inserts one home row per user and home_master row, each with a new GUID id and
            // ol_client_id 1. Example: 5 users and 8 master rows give 40 inserts. There is no
            // existence check, and the first failing insert ends the method silently with the
            // remaining pairs skipped.
            try
            {
                string strSQL = "";
                System.Data.DataTable dtUsers = null;
                System.Data.DataTable dtHomeMaster = null;
                OleDbCommand objCommand = null;
                strSQL = "SELECT user_id FROM user_table;";
                dtUsers = gf_GetDataTable(cnDestination, strSQL, 0, 30000, 3000, true);
                strSQL = "SELECT * FROM home_master;";
                dtHomeMaster = gf_GetDataTable(cnDestination, strSQL, 0, 30000, 3000, true);
                int i = 0;
                int j = 0;
                for (i = 0; i < dtUsers.Rows.Count; i++)
                {
                    for (j = 0; j < dtHomeMaster.Rows.Count; j++)
                    {
                        string strFormName = dtHomeMaster.Rows[j]["form_name"].ToString();
                        strSQL = "INSERT INTO home(home_id,home_name,ol_client_id,user_id,home_master_id,flag_system) VALUES(?,?,1,?,?,";
                        // These four forms get flag_system 0 and every other form gets 1.
                        if (strFormName == "Contacts" || strFormName == "Projects" || strFormName == "Realization" || strFormName == "AccountsRecievable")
                        {
                            strSQL += "0";
                        }
                        else
                        {
                            strSQL += "1";
                        }
                        strSQL += ");";
                        objCommand = new OleDbCommand(strSQL);
                        objCommand.Connection = cnDestination;
                        fp_AddParameters(objCommand, new object[] { System.Guid.NewGuid().ToString(), strFormName, dtUsers.Rows[i]["user_id"].ToString(), dtHomeMaster.Rows[j]["home_master_id"].ToString() });
                        objCommand.ExecuteNonQuery();
                    }
                }
                objCommand.Dispose();
            }
            catch (Exception)
            {
            }
        }

        #region "Folder Sharing through WMI and ManagementClass"
        /// <summary>
        /// Invokes the WMI delete method on the Win32_Share instance with this name and returns its
        /// ReturnValue, where 0 means success. A share that does not exist makes the call throw,
        /// which also yields 0.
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
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// Converts a path on a mapped drive to its UNC path.
        /// </summary>
        /// <param name="sFilePath"></param>
        /// <returns></returns>
        public static string GetUniversalName(string sFilePath)
        {
            try
            {
                //
                // No sense trying this for a null or blank value!
                //
                if (sFilePath == string.Empty || sFilePath.IndexOf(":") > 1)
                    return sFilePath;
                //
                // Another disqualifier
                //
                if (sFilePath.StartsWith(@"\"))
                    return new Uri(sFilePath).ToString();
                //
                // If we have a drive letter and reference a mapped drive, then we
                // should be able to find the drive via WMI lookups
                //
                ManagementObjectSearcher moSearch = null;
                // LocalName is the first two characters, such as Z:, with quotes escaped for WQL;
                // only the first matching connection is used.
                moSearch = new ManagementObjectSearcher("SELECT RemoteName FROM win32_NetworkConnection WHERE LocalName = '" + sFilePath.Substring(0, 2).Replace("'", @"\'") + "'");
                string s;
                foreach (ManagementObject moConnection in moSearch.Get())
                {
                    s = moConnection["RemoteName"] as string;
                    s += sFilePath.Substring(2);
                    return s;//converting local folder path to UNC path here
                }
                return sFilePath;
            }
            catch (Exception)
            {
                return sFilePath;
            }
        }

        /// <summary>
        /// Creates the share through Win32_Share.Create with Type 0 and no user limit, password or
        /// access descriptor, then grants EVERYONE on the share and applies the folder ACLs.
        /// Returns 1 on success and 0 when Create reports a non-zero code or anything throws.
        /// </summary>
        private static int ff_ShareFolder(string pFolderPath, string pShareName, string pDescription)
        {
            try
            {
                System.Management.ManagementClass mgmtClass = new System.Management.ManagementClass("Win32_Share");
                System.Management.ManagementBaseObject inParams = mgmtClass.GetMethodParameters("Create");
                inParams["Description"] = pDescription;
                inParams["Name"] = pShareName;
                inParams["Path"] = pFolderPath;
                inParams["Type"] = 0;
                inParams["MaximumAllowed"] = null;
                inParams["Password"] = null;
                inParams["Access"] = null;
                System.Management.ManagementBaseObject outParams = mgmtClass.InvokeMethod("Create", inParams, null);

                if ((uint)outParams.Properties["ReturnValue"].Value != 0)
                    return 0;

                // Runs only after Create returned 0, because SetShareInfo needs the share instance
                // to exist.
                fp_SetSharedFolderPermissions(pShareName, pDescription, "EVERYONE");

                System.IO.DirectoryInfo di_folder = new System.IO.DirectoryInfo(pFolderPath);
                gp_ApplyFolderPermission(di_folder);
                return 1;
            }
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// Replaces the share's security with a single allow entry for the named account: the
        /// account is translated to a SID, wrapped in a Win32_Trustee, placed in one Win32_Ace with
        /// object and container inheritance and set as the whole DACL through SetShareInfo. Returns
        /// "1" after the call and "0" when translation or any WMI call throws.
        /// </summary>
        public static string fp_SetSharedFolderPermissions(string pShareName, string pDescription, string pSharePermissionName)
        {
            try
            {
                System.Management.ManagementClass mgmtClass = new System.Management.ManagementClass("Win32_Share");
                System.Security.Principal.NTAccount ntAccount = new System.Security.Principal.NTAccount(pSharePermissionName);
                // Translate throws for an account name unknown to this machine, which sends the
                // method to the catch before any share change.
                System.Security.Principal.SecurityIdentifier sid = (SecurityIdentifier)ntAccount.Translate(typeof (SecurityIdentifier));
                Byte[] arrSid = new Byte[sid.BinaryLength];
                sid.GetBinaryForm(arrSid, 0);

                System.Management.ManagementObject trustee = new System.Management.ManagementClass(new System.Management.ManagementPath(@"Win32_Trustee"), null);
                trustee["Name"] = pSharePermissionName;//user name
                trustee["SID"] = arrSid;
                System.Management.ManagementObject ace = new System.Management.ManagementClass(new System.Management.ManagementPath(@"Win32_Ace"), null);
                ace["AccessMask"] = 2032127;//full control
                ace["AceFlags"] = AceFlags.ObjectInherit | AceFlags.ContainerInherit;
                ace["AceType"] = AceType.AccessAllowed;
                ace["Trustee"] = trustee;

                System.Management.ManagementObject security = new System.Management.ManagementClass(new System.Management.ManagementPath(@"Win32_SecurityDescriptor"), null);

                security["ControlFlags"] = 4;//SE_DACL_PRESENT 
                security["DACL"] = new object[] { ace };
                // The instance path is the Win32_Share class path plus a Name key, so the share
                // name must not contain a single quote.
                System.Management.ManagementObject objShareSecurity = new System.Management.ManagementObject(mgmtClass.Path + ".Name='" + pShareName + "'");

                // Arguments are maximum users, description and descriptor in that order;
                // Int32.MaxValue is passed as the user count.
                objShareSecurity.InvokeMethod("SetShareInfo", new object[] { Int32.MaxValue, pDescription, security });
                return "1";

            }
            catch (Exception)
            {
                return "0";
            }
        }

        /// <summary>
        /// Shares the local folder and returns its IP based UNC path.
        /// </summary>
        /// <param name="sharedFolderpath"></param>
        /// <returns></returns>
        public static string ConvertLocalFilePathsToUNCPath(string sharedFolderpath)
        {
            // Deleting the fixed name first removes any existing share called AO2012_Docs,
            // whatever folder it points at, before the new share is created. The result is the
            // IPv4-based path of whichever share the lookup finds for this folder, or "" when none
            // exists.
            try
            {
                DeleteShare("AO2012_Docs");        // make sure no stray share is open
                ff_ShareFolder(sharedFolderpath, "AO2012_Docs", ""); // opens the new Share
                return ConvertLocalFolderPathToIPBasedUNCPath(sharedFolderpath);
            }
            catch (Exception)
            {
                return sharedFolderpath;
            }

        }

        /// <summary>
        /// Returns the IP based UNC path of a shared local folder, or an empty string when it is not shared.
        /// </summary>
        /// <param name="localFolderName"></param>
        /// <returns></returns>
        public static string ConvertLocalFolderPathToIPBasedUNCPath(string localFolderName)
        {
            // WQL string literals treat backslash as an escape, so each \ is doubled: D:\Docs is
            // queried as 'D:\\Docs'. The first matching share wins, and the host part is the first
            // IPv4 address from ReturnMachineIP; a host without one throws, which the catch turns
            // into returning the input path.
            try
            {
                string shareQuery = String.Empty;
                shareQuery = "SELECT Name FROM Win32_share WHERE path ='" + localFolderName.Replace(@"\", @"\\").Replace("'", @"\'") + "'";
                ManagementObjectSearcher moSearch = null;
                moSearch = new ManagementObjectSearcher(shareQuery);
                ManagementObjectCollection moCollection = moSearch.Get();
                if (moCollection.Count != 0)
                {
                    foreach (System.Management.ManagementObject moShare in moCollection)
                    {
                        string _MachineIP = ReturnMachineIP().ToString();
                        string s;
                        s = moShare["Name"] as string;
                        // Example: share AO2012_Docs on a host whose first IPv4 address is a.b.c.d
                        // gives \\a.b.c.d\AO2012_Docs.
                        s = @"\\" + _MachineIP + @"\" + s;
                        return s;
                    }
                }
                return String.Empty;
            }
            catch (Exception)
            {

                return localFolderName;
            }

        }
        /// <summary>
        /// Resolves this host's own name through DNS and returns the first IPv4 entry in list
        /// order; IPv6 entries are skipped, and a host with only IPv6 entries throws
        /// ApplicationException.
        /// </summary>
        private static IPAddress ReturnMachineIP()
        {
            string strHostName = System.Net.Dns.GetHostName();
            IPHostEntry ipEntry = System.Net.Dns.GetHostEntry(strHostName);

            IPAddress[] ipAddresses = ipEntry.AddressList;
            IPAddress addr = null;


            foreach (IPAddress ip in ipAddresses)
            {

                if (ip.AddressFamily == AddressFamily.InterNetwork)
                {
                    addr = ip;
                    break;
                }
            }

            if (addr == null)
            {

                throw new ApplicationException("You have no IP of Version 4.Server can not run witout it");

            }
            return addr;
        }
        #endregion

        #region "Document Path Updation"

        /// <summary>
        /// Grants full control to four service accounts, each as two rules: one on the folder
        /// itself and one inherit-only rule passed to subfolders and files. Each account has its
        /// own try, so an account missing on this machine is skipped without stopping the others.
        /// GetAccessControl is outside any try, so a missing folder throws to the caller.
        /// </summary>
        public static void gp_ApplyFolderPermission(DirectoryInfo pdInfo)
        {
            // ds is shared by all four blocks, so each SetAccessControl writes every rule added so
            // far, including rules from earlier blocks.
            DirectorySecurity ds = pdInfo.GetAccessControl();
            try
            {
                ds.AddAccessRule(new FileSystemAccessRule(Environment.MachineName + "\\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow));
                ds.AddAccessRule(new FileSystemAccessRule(Environment.MachineName + "\\ASPNET", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow));
                pdInfo.SetAccessControl(ds);
            }
            catch (Exception)
            {
 
            }
            try
            {
                ds.AddAccessRule(new FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow));
                ds.AddAccessRule(new FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow));
                pdInfo.SetAccessControl(ds);
            }
            catch (Exception)
            {

            }
            try
            {
                ds.AddAccessRule(new FileSystemAccessRule("IUSR", FileSystemRights.FullControl, AccessControlType.Allow));
                ds.AddAccessRule(new FileSystemAccessRule("IUSR", FileSystemRights.FullControl, InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow));

                pdInfo.SetAccessControl(ds);
            }
            catch (Exception)
            {

            }
            try
            {
                ds.AddAccessRule(new FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow));
                ds.AddAccessRule(new FileSystemAccessRule("IIS_IUSRS", FileSystemRights.FullControl, InheritanceFlags.None, PropagationFlags.InheritOnly, AccessControlType.Allow));
                pdInfo.SetAccessControl(ds);
            }
            catch (Exception)
            {

            }


        }
        /// <summary>
        /// Adds a full-control allow rule for four accounts to one file, each in its own read, add
        /// and write pass, so a failure for one account neither undoes nor blocks the others. All
        /// failures are silent. NETWORK SERVICE is named alone, while the other three are qualified
        /// with the machine name.
        /// </summary>
        public static void gp_ApplyFolderFilePermission(String pstrFilePathAndName)
        {
            try
            {
                FileSecurity fSecurity = null;

                fSecurity = File.GetAccessControl(pstrFilePathAndName);
                FileSystemAccessRule fsRule = new FileSystemAccessRule("NETWORK SERVICE", FileSystemRights.FullControl, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsRule);
                System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception)
            {
            }
            try
            {
                FileSecurity fSecurity = null;

                fSecurity = File.GetAccessControl(pstrFilePathAndName);
                FileSystemAccessRule fsRule = new FileSystemAccessRule(Environment.MachineName + "\\ASPNET", FileSystemRights.FullControl, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsRule);
                System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception)
            {

            }
            try
            {
                FileSecurity fSecurity = null;

                fSecurity = File.GetAccessControl(pstrFilePathAndName);
                FileSystemAccessRule fsRule = new FileSystemAccessRule(Environment.MachineName + "\\IUSR", FileSystemRights.FullControl, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsRule);
                System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception)
            {

            }
            try
            {
                FileSecurity fSecurity = null;

                fSecurity = File.GetAccessControl(pstrFilePathAndName);

                FileSystemAccessRule fsRule = new FileSystemAccessRule(Environment.MachineName + "\\IIS_IUSRS", FileSystemRights.FullControl, AccessControlType.Allow);
                fSecurity.AddAccessRule(fsRule);
                System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity);
            }
            catch (Exception)
            {
            }
        }
    #endregion

    /// <summary>
    /// Applies the version updates depending on the major version of the database.
    /// </summary>
    /// <returns></returns>
    private bool ff_ApplyUpdates()
    {
        // major_version in ol_client chooses the chain: below 2014 runs the 2013, 2014 and 2015
        // updates in that order, anything else runs only 2015. Their return values are not read,
        // so this returns true unless reading or parsing the version throws; a NULL version makes
        // ToString throw and yields false.
        try
        {
            OleDbCommand cmdLocal = new OleDbCommand();
            cmdLocal.Connection = cnDestination;
            cmdLocal.CommandText = "SELECT major_version FROM ol_client";

            string sVersion = cmdLocal.ExecuteScalar().ToString(); // check major version first
            if (int.Parse(sVersion) < 2014)
            {
                ff_ApplyUpdates2013();
                ff_ApplyUpdates2014();
                ff_ApplyUpdates2015();

            }
            else
            {
                ff_ApplyUpdates2015();
            }
           
            return true;
        }
        catch (Exception)
        {
            return false;
        }
    }

    /// <summary>
    /// Brings the destination to the 2013 state. It rebuilds event from event_temp, stamps
    /// major_version 2013, relicenses one admin user, then runs numbered steps gated by the stored
    /// minor version, each stamping its number through fp_UpdateAppVersion so a rerun skips
    /// finished steps. The ungated tail copies billing settings into invoice_options, reloads
    /// system reports, grants new reports and privileges and finally stamps minor 1, so the next
    /// routine runs all of its own steps.
    /// </summary>
    private bool ff_ApplyUpdates2013()
    {
        int iDBMinorVer;
        OleDbCommand cmdLocal = new OleDbCommand();
        // progTables is pinned at 140 in every update stage, and progRecords only shows a single
        // step.
        objProgress.progRecords.Maximum = 1;
        objProgress.progTables.Value = 140;
        objProgress.lblTableName.Text = "Applying 2013 Updates..";
        objProgress.txtProg.Text = "Applying 2013 Updates..";
        objProgress.progRecords.Value = 1;
        Application.DoEvents();


        // Modify the event identity column
        try
        {
 
            cmdLocal.Connection = cnDestination;
            // IDENTITY_INSERT lets the INSERT supply explicit values for event_temp's identity
            // column, so event ids keep their values. Only one table per session may have it ON,
            // so it is switched OFF before anything else runs. event_temp must already exist with
            // these columns, or the error ends this routine.
            cmdLocal.CommandText = "SET IDENTITY_INSERT event_temp ON";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "INSERT INTO event_temp(";
            cmdLocal.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
            cmdLocal.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
            cmdLocal.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
            cmdLocal.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
            cmdLocal.CommandText += ") SELECT ";
            cmdLocal.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
            cmdLocal.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
            cmdLocal.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
            cmdLocal.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
            // HOLDLOCK TABLOCKX keeps an exclusive lock on event until the statement ends, so the
            // table cannot change while its rows are copied.
            cmdLocal.CommandText += " FROM event WITH (HOLDLOCK TABLOCKX)";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "SET IDENTITY_INSERT event_temp OFF";
            cmdLocal.ExecuteNonQuery();

            // event is dropped before the rename so event_temp can take its name; if the rename
            // then fails, no table named event remains.
            cmdLocal.CommandText = "DROP TABLE event";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "EXECUTE sp_rename N'dbo.event_temp', N'event', 'OBJECT';";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "UPDATE ol_client SET  major_version = 2013;";
            cmdLocal.ExecuteNonQuery();

            // To Check current minor version
            cmdLocal.CommandText = "SELECT minor_version FROM ol_client";
            // Read once; every gate below compares with this starting value, not with the numbers
            // stamped by the steps as they run.
            iDBMinorVer = int.Parse(cmdLocal.ExecuteScalar().ToString());

            // check default user license
            string strAdminUser = "";
            // Chooses one user whose joined privileges are all allowed, who is not deleted, is
            // Active and is licensed. All users are then unlicensed and only this one is
            // relicensed and reactivated. If no user qualifies, ExecuteScalar returns null,
            // ToString throws, and the routine returns false before any numbered step.
            cmdLocal.CommandText = "SELECT TOP 1 U.USER_ID FROM user_table U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
            cmdLocal.CommandText += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1 ";
            strAdminUser = cmdLocal.ExecuteScalar().ToString();
            cmdLocal.CommandText = "UPDATE user_table set is_licensed=0;";
            cmdLocal.ExecuteNonQuery();
            cmdLocal.CommandText = "UPDATE user_table set is_active=1,is_deleted=null,is_licensed=1 where user_id=?;";
            fp_ExecuteWithValues(cmdLocal, strAdminUser);

            // Update pref_document_template column
            if (iDBMinorVer < 217)
            {
                // Example of the gates: with stored minor 220, steps 217 and 218 are skipped and
                // every step from 223 on runs, each stamping its own number.
                cmdLocal.CommandText = "UPDATE pref_document_template SET pref_document_type_id = '00000000-0000-0000-0000-000000000000' WHERE pref_document_type_id IS NULL;";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(217);
            }

            // Update pp_display_phase_name update
            if (iDBMinorVer < 218)
            {
                System.Data.DataTable dtDisplaynamePhase = new System.Data.DataTable();
                OleDbDataAdapter daDisplayName = new OleDbDataAdapter();

                // Top-level phases without a display name are read before the update, so their
                // children can be walked afterwards; after the update each of them has phase_name
                // as its display name.
                cmdLocal.CommandText = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id IS NULL";
                daDisplayName.SelectCommand = cmdLocal;
                daDisplayName.Fill(dtDisplaynamePhase);

                cmdLocal.CommandText = "UPDATE project_phase SET clc_display_phasename = phase_name WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id IS NULL";
                cmdLocal.ExecuteNonQuery();

                if (dtDisplaynamePhase != null && dtDisplaynamePhase.Rows.Count > 0)
                {
                    foreach(DataRow dr in dtDisplaynamePhase.Rows)
                    {
                        // Each listed top-level phase starts a recursive walk that builds child
                        // display names from the parent's.
                        fp_UpdateChildren(dr["project_phase_id"].ToString());
                    }
                }

                fp_UpdateAppVersion(218);
            }

            // Update exp reimbursable
            if (iDBMinorVer < 223)
            {
                cmdLocal.CommandText = "UPDATE time_expense SET flag_employee_reimbursable  = 0 WHERE flag_employee_reimbursable IS NULL;";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(223);
            }

            // Update Show Total to True
            if (iDBMinorVer < 224)
            {
                cmdLocal.CommandText = "UPDATE invoice_lineitems SET flag_show_on_invoice  = 1;";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(224);
            }
           

            // Update Time time_expense table
            if (iDBMinorVer < 226)
            {
                // Strips the time part: the day count from day 0 added back to day 0 gives
                // midnight of the same date, so 14:30 on a date becomes 00:00 on that date.
                cmdLocal.CommandText = "UPDATE time_expense SET slip_date=DATEADD(D, 0, DATEDifF(D, 0, slip_date));";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(226);
            }
        

            // Update invoice settings
            if (iDBMinorVer < 246)
            {
                // Billing defaults are filled only where the column is NULL, so existing settings
                // stay as they are.
                cmdLocal.CommandText = "UPDATE project_bill SET invoice_summarize_by = 0 WHERE invoice_summarize_by IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET flag_invoice_time = 1 WHERE flag_invoice_time IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET invoice_time_method = 0 WHERE invoice_time_method IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET flag_invoice_time_showhrs = 1 WHERE flag_invoice_time_showhrs IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET flag_invoice_time_showrate = 1 WHERE flag_invoice_time_showrate IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET flag_invoice_exp = 1 WHERE flag_invoice_exp IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET invoice_exp_method = 0 WHERE invoice_exp_method IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET flag_invoice_exp_qtyrate = 0 WHERE flag_invoice_exp_qtyrate IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET invoice_balance_due = 1 WHERE invoice_balance_due IS NULL";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE project_bill SET invoice_method = 'Hourly Rate' WHERE invoice_method IS NULL";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(246);
            }
           
            //Update SP 
            if (iDBMinorVer < 248)
            {
                // Script steps need the .sql file in the Script folder under the startup path. A
                // missing file logs and returns false, leaving minor_version at the last stamped
                // step so a rerun resumes at this step.
                if (!System.IO.File.Exists(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER.sql"))
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER.sql");
                    return false;
                }

                cmdLocal.Connection = cnDestination;
                cmdLocal.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_INVOICE_SORT_ORDER.sql");

                try
                {
                    // The script text runs first, which creates the procedure; then the procedure
                    // runs by name with a 600 second timeout. A failure in either is logged and
                    // the step is still stamped as done.
                    cmdLocal.ExecuteNonQuery();

                    cmdLocal.CommandType = CommandType.StoredProcedure;
                    cmdLocal.CommandTimeout = 600;
                    cmdLocal.CommandText = "SETINVSORT";
                    cmdLocal.ExecuteNonQuery();
                }
                catch (Exception e)
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013 - Update 248: Cause: " + (e.InnerException ?? e).ToString());
                }

                fp_UpdateAppVersion(248);
            }
     
            if (iDBMinorVer < 256)
            {
                cmdLocal.Connection = cnDestination;
                // CommandType is set back to Text because the previous script step may have left
                // the shared command in StoredProcedure mode.
                cmdLocal.CommandType = CommandType.Text;

                // Removes every single quote from project names; '''' in the SQL is one quote
                // character.
                cmdLocal.CommandText = "UPDATE project SET project_name = REPLACE(project_name, '''', '');";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(256);
            }

            // task for update TASKSORT field column
            if (iDBMinorVer < 274)
            {
                if (!System.IO.File.Exists(Application.StartupPath + @"\Script\SP_SETTASKSORT.sql"))
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_SETTASKSORT.sql");
                    return false;
                }

                cmdLocal.Connection = cnDestination;
                cmdLocal.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_SETTASKSORT.sql");

                try
                {

                    cmdLocal.ExecuteNonQuery();
                    cmdLocal.CommandType = CommandType.StoredProcedure;
                    cmdLocal.CommandTimeout = 600;
                    cmdLocal.CommandText = "SETTASKSORT";
                    cmdLocal.ExecuteNonQuery();
                }
                catch (Exception e)
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 274, Cause: " + (e.InnerException ?? e).ToString());
                }

                fp_UpdateAppVersion(274);
            }
            if (iDBMinorVer < 276)
            {
                if (!System.IO.File.Exists(Application.StartupPath + @"\Script\SP_CORRECTTASKSORT.sql"))
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 248, File not found: " + Application.StartupPath + @"\Script\SP_CORRECTTASKSORT.sql");
                    return false;
                }

                cmdLocal.Connection = cnDestination;
                cmdLocal.CommandType = CommandType.Text;

                cmdLocal.CommandText = gf_ReadTextStreams(Application.StartupPath + @"\Script\SP_CORRECTTASKSORT.sql");

                try
                {
                    cmdLocal.ExecuteNonQuery();

                    cmdLocal.CommandType = CommandType.StoredProcedure;
                    cmdLocal.CommandTimeout = 600;
                    cmdLocal.CommandText = "SP_CORRECTTASKSORT";
                    cmdLocal.ExecuteNonQuery();

                }
                catch (Exception e)
                {
                    Errfile.WriteLine("Error in ff_ApplyUpdates2013: Update 276, Cause: " + (e.InnerException ?? e).ToString());
                }

                fp_UpdateAppVersion(276);
            }

            if (iDBMinorVer < 277)
            {

                cmdLocal.Connection = cnDestination;
                cmdLocal.CommandType = CommandType.Text;
                // Report permission rows pointing at reports that no longer exist, or at ids that
                // compare at or above the given id, are removed before the new grants are added.
                cmdLocal.CommandText = "DELETE FROM user_security_report WHERE report_id NOT IN (SELECT report_id from report) OR report_id >= '00000099-0000-0000-0000-000000000000'; ";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; ";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "DELETE FROM Security_Group_Report WHERE report_id NOT IN (SELECT report_id FROM report)  OR report_id >= '00000099-0000-0000-0000-000000000000'; ";
                cmdLocal.ExecuteNonQuery();

                // Grants are inserted only when no group holds any of the listed report ids yet,
                // which keeps a rerun from adding duplicates.
                cmdLocal.CommandText = "SELECT COUNT(*) FROM security_group_report WHERE report_id IN('00000099-0000-0000-0000-000000000000',  ";
                cmdLocal.CommandText += " '00000100-0000-0000-0000-000000000000', '00000101-0000-0000-0000-000000000000');";
                Int32 iCtr = Int32.Parse(cmdLocal.ExecuteScalar().ToString());

                System.Data.DataRowCollection FileData = null;
                // gf_GetDataRows returns null when no rows match, so the inner loops test FileData
                // before reading it.
                FileData = gf_GetDataRows("SELECT report_id FROM report where report_id IN ('00000099-0000-0000-0000-000000000000',  "+
                                                                                        " '00000100-0000-0000-0000-000000000000', '00000101-0000-0000-0000-000000000000') ORDER BY report_id ;");
                String strReportId = "";
                int i = 0;
                int j = 0;

                if (iCtr == 0) 
                {
                    System.Data.DataRowCollection UserSecu = null;
                    UserSecu = gf_GetDataRows("SELECT * FROM security_group;");
                    
                    // One row per security group and listed report, each with a new id and
                    // is_allowed 1: 4 groups and 3 reports give 12 rows.
                    for (i = 0; i < UserSecu.Count; i++)
                    {
                        for (j = 0; FileData != null && j < FileData.Count; j++)
                        {
                            if (FileData != null && FileData.Count > 0)
                            {

                                if (FileData[j]["report_id"] != null && FileData[j]["report_id"].ToString() != "")
                                {
                                    strReportId = FileData[j]["report_id"].ToString();
                                }
                                else
                                {
                                    strReportId = System.Guid.Empty.ToString();
                                }
                                cmdLocal.CommandText = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) ";
                                cmdLocal.CommandText += " VALUES (?, ?, ?, 1, 1);";
                                fp_ExecuteWithValues(cmdLocal, System.Guid.NewGuid().ToString(), strReportId, UserSecu[i]["security_group_id"].ToString());
                            }
                        }
                    }
                }

                cmdLocal.CommandText = "SELECT COUNT(*) FROM user_security_report WHERE report_id IN('00000099-0000-0000-0000-000000000000', ";
                cmdLocal.CommandText+="  '00000100-0000-0000-0000-000000000000', '00000101-0000-0000-0000-000000000000');";
                iCtr = Int32.Parse(cmdLocal.ExecuteScalar().ToString());

                if (iCtr == 0)
                {
                    string strAdminUserId = string.Empty;
                    // The same grant per user runs when no user holds any listed report; a user
                    // row with an empty id falls back to g_AdminUser.
                    DataRowCollection drUserData = gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;");

                    for (int iUsr = 0; iUsr < drUserData.Count; iUsr++)
                    {
                        if (drUserData[iUsr]["user_id"] != null && drUserData[iUsr]["user_id"].ToString() != "")
                        {
                            strAdminUserId = drUserData[iUsr]["user_id"].ToString();
                        }
                        else
                        {
                            strAdminUserId = g_AdminUser;
                        }

                        for (j = 0; FileData != null && j < FileData.Count; j++) 
                        {
                            if (FileData != null && FileData.Count > 0)
                            {
                                if (FileData[j]["report_id"] != null && FileData[j]["report_id"].ToString() != "")
                                {
                                    strReportId = FileData[j]["report_id"].ToString();
                                }
                                else
                                {
                                    strReportId = System.Guid.Empty.ToString();
                                }
                                cmdLocal.CommandText = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) ";
                                cmdLocal.CommandText += " VALUES (?, ?, ?, 1, 1, NULL);";
                                fp_ExecuteWithValues(cmdLocal, System.Guid.NewGuid().ToString(), strReportId, strAdminUserId);
                            }
                        }
                    }
                }


                // Every invoice gets the invoice title from its project's billing settings.
                cmdLocal.CommandText = "UPDATE invoice SET INVOICE_TITLE = PB.INVOICE_TITLE FROM project_bill PB INNER JOIN invoice I ON PB.project_id = I.project_id";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(277);
            }

            if (iDBMinorVer < 288)
            {
                cmdLocal.Connection = cnDestination;
                cmdLocal.CommandText = "UPDATE invoice SET INVOICE_TITLE = PB.INVOICE_TITLE FROM project_bill PB INNER JOIN invoice I ON PB.project_id = I.project_id";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.Connection = cnDestination;
                // NULL required hours in each of the seven day columns become 0.
                cmdLocal.CommandText = "UPDATE user_hr SET req_hours1 = ISNULL( req_hours1,0), req_hours2 = ISNULL(req_hours2,0), ";
                cmdLocal.CommandText += "req_hours3 = ISNULL(req_hours3,0), req_hours4 = ISNULL(req_hours4,0), req_hours5 = ISNULL(req_hours5,0), req_hours6 = ISNULL(req_hours6,0), req_hours7 = ISNULL(req_hours7,0);";
                cmdLocal.ExecuteNonQuery();

                fp_UpdateAppVersion(288);
            }

            System.Data.DataTable data = new System.Data.DataTable();
            System.Data.DataTable dtInvoiceOption = new System.Data.DataTable();
            OleDbDataAdapter dataAdapter = new OleDbDataAdapter();
            int iProcessedRecords = 0;

            cmdLocal.Connection = cnDestination;
            // Each invoice is paired with its project's billing row, and each pair becomes one
            // invoice_options row; a project with three invoices yields three rows.
            cmdLocal.CommandText = "SELECT I.invoice_id, PB.* FROM project_bill PB INNER JOIN invoice I on PB.project_id = I.project_id";
            dataAdapter.SelectCommand = cmdLocal;
            dataAdapter.Fill(data);

            // WHERE 1=2 returns the schema with no rows, giving an empty table shaped like
            // invoice_options; the command builder derives the INSERT used by Update. This block
            // is not gated, so every pass through this routine adds option rows again.
            cmdLocal.CommandText = "SELECT * FROM invoice_options WHERE 1=2";
            dataAdapter.SelectCommand = cmdLocal;
            OleDbCommandBuilder builder = new OleDbCommandBuilder(dataAdapter);
            dataAdapter.Fill(dtInvoiceOption);

            objProgress.lblTableName.Text = "Upgrading Table " + "invoice_options..";
            objProgress.Show();
            objProgress.progRecords.Maximum = data.Rows.Count + 1;

            foreach (DataRow dr in data.Rows)
            {
                DataRow drSel = dtInvoiceOption.NewRow();
                
                drSel["invoice_options_id"]= System.Guid.NewGuid();
                drSel["invoice_id"]= dr["invoice_id"];
                drSel["project_id"]= dr["project_id"];
                drSel["ol_client_id"]= dr["ol_client_id"];
                drSel["charge_status"]= dr["charge_status"];
                drSel["flag_compound_interest"]= dr["flag_compound_interest"];
                drSel["interest_rate"]= dr["interest_rate"];
                drSel["interest_terms"]= dr["interest_terms"];
                drSel["last_invoice_amount"]= dr["last_invoice_amount"];
                drSel["last_invoice_date"]= dr["last_invoice_date"];
                drSel["last_invoice_no"]= dr["last_invoice_no"];
                drSel["payment_terms"]= dr["payment_terms"];
                drSel["previous_balance"]= dr["previous_balance"];
                drSel["project_balance_adjustment"]= dr["project_balance_adjustment"];
                drSel["invoice_method"] = dr["invoice_method"];
                drSel["flag_cap"]= dr["flag_cap"];
                drSel["hourly_cap_amount"]= dr["hourly_cap_amount"];
                drSel["adjustment_type"]= dr["adjustment_type"];
                drSel["adjustment_by"]= dr["adjustment_by"];
                drSel["adjustment_amount"]= dr["adjustment_amount"];
                drSel["adjustment_apply_to"]= dr["adjustment_apply_to"];
                drSel["adjustment_description"]= dr["adjustment_description"];
                drSel["expense_markup_by"]= dr["expense_markup_by"];
                drSel["expense_markup_amount"]= dr["expense_markup_amount"];
                drSel["show_optional_report"]= dr["show_optional_report"];
                drSel["flag_include_statement"]= dr["flag_include_statement"];
                drSel["flag_show_retainer"]= dr["flag_show_retainer"];
                drSel["invoice_report"]= dr["invoice_report"];
                drSel["invoice_message"]= dr["invoice_message"];
                drSel["invoice_title"]= dr["invoice_title"];
                drSel["flag_invoice_msg_top"]= dr["flag_invoice_msg_top"];
                drSel["tax_rate1"]= dr["tax_rate1"];
                drSel["tax_rate2"]= dr["tax_rate2"];
                drSel["unit_cost_size"]= dr["unit_cost_size"];
                drSel["unit_cost_rate"]= dr["unit_cost_rate"];
                drSel["unit_cost_units"]= dr["unit_cost_units"];
                drSel["tax_method"]= dr["tax_method"];
                drSel["tax_rate_time"]= dr["tax_rate_time"];
                drSel["tax_rate_exp"]= dr["tax_rate_exp"];
                drSel["flag_invoice_time"]= dr["flag_invoice_time"];
                drSel["flag_invoice_time_showrate"]= dr["flag_invoice_time_showrate"];
                drSel["flag_invoice_exp"]= dr["flag_invoice_exp"];
                drSel["flag_invoice_time_showhrs"]= dr["flag_invoice_time_showhrs"];
                drSel["invoice_time_method"]= dr["invoice_time_method"];
                drSel["invoice_exp_method"]= dr["invoice_exp_method"];
                drSel["invoice_summarize_by"]= dr["invoice_summarize_by"];
                drSel["flag_invoice_exp_qtyrate"]= dr["flag_invoice_exp_qtyrate"];
                drSel["flag_show_fee_calc"]= dr["flag_show_fee_calc"];
                drSel["invoice_balance_due"]= dr["invoice_balance_due"];
                drSel["dsedpe_rate"]= dr["dsedpe_rate"];
                drSel["dsedpe_type"]= dr["dsedpe_type"];
                drSel["poc_value"]= dr["poc_value"];
                drSel["poc_percent"]= dr["poc_percent"];
                drSel["poc_fees_clc"]= dr["poc_fees_clc"];
                drSel["invoice_output"]= dr["invoice_output"];

                // Each row is inserted immediately and AcceptChanges clears its added state, so
                // the next Update sends only the newly added row.
                dtInvoiceOption.Rows.Add(drSel);
                dataAdapter.Update(dtInvoiceOption);
                dtInvoiceOption.AcceptChanges();

                iProcessedRecords = iProcessedRecords + 1;
                this.objProgress.txtProg.Text = iProcessedRecords.ToString() + "/" + data.Rows.Count;
                // progTables shows 100 during this loop, while progRecords counts invoices.
                this.objProgress.progTables.Value = 100;
                this.objProgress.progRecords.Value = iProcessedRecords;
                Application.DoEvents();
            }

            cmdLocal.Connection = cnDestination;
            cmdLocal.CommandType = CommandType.Text;
            // System reports other than those marked 3 are deleted and then reloaded from the
            // master database file, so the system definitions are replaced.
            cmdLocal.CommandText = "DELETE FROM [report] WHERE [flag_system]=1 AND ISNULL([IsCustom], 0) <> 3;";
            cmdLocal.ExecuteNonQuery();


            LoadMasterDBSettings("report");

            cmdLocal.CommandText = "DELETE FROM user_security_report WHERE ol_client_id IS NULL; ";
            cmdLocal.ExecuteNonQuery();

            // Same grant-if-absent pattern as step 277, for a second list of report ids.
            cmdLocal.CommandText = "SELECT COUNT(*) FROM security_group_report WHERE report_id IN('00000102-0000-0000-0000-000000000000', ";
            cmdLocal.CommandText += "'00000103-0000-0000-0000-000000000000', '00000104-0000-0000-0000-000000000000', '00000105-0000-0000-0000-000000000000', ";
            cmdLocal.CommandText += "'00000112-0000-0000-0000-000000000000', '00000113-0000-0000-0000-000000000000', '00000114-0000-0000-0000-000000000000', ";
            cmdLocal.CommandText += "'00000115-0000-0000-0000-000000000000', '00000116-0000-0000-0000-000000000000'";
            cmdLocal.CommandText += ");";

            Int32 iReportCtr = Int32.Parse(cmdLocal.ExecuteScalar().ToString());

            System.Data.DataRowCollection ReportData = gf_GetDataRows("SELECT report_id FROM report where report_id IN ('00000102-0000-0000-0000-000000000000', '00000103-0000-0000-0000-000000000000', '00000104-0000-0000-0000-000000000000', '00000105-0000-0000-0000-000000000000', '00000112-0000-0000-0000-000000000000', '00000113-0000-0000-0000-000000000000', '00000114-0000-0000-0000-000000000000', '00000115-0000-0000-0000-000000000000', '00000116-0000-0000-0000-000000000000') ORDER BY report_id ;");
            String strNewReportId = "";

            if (iReportCtr == 0) 
            {

                System.Data.DataRowCollection UserSecu = null;
                UserSecu = gf_GetDataRows("SELECT * FROM security_group;");
                
                for (int iGrp = 0; iGrp < UserSecu.Count; iGrp++)
                { 
                    for (int iRpt = 0; iRpt < ReportData.Count; iRpt++)
                    {
                        if (ReportData != null && ReportData.Count > 0)
                        {

                            if (ReportData[iRpt]["report_id"] != null && ReportData[iRpt]["report_id"].ToString() != "")
                            {
                                strNewReportId = ReportData[iRpt]["report_id"].ToString();
                            }
                            else
                            {
                                strNewReportId = System.Guid.Empty.ToString();
                            }
                            cmdLocal.CommandText = "INSERT INTO security_group_report (security_group_report_id, report_id, security_group_id, is_allowed, ol_client_id) ";
                            cmdLocal.CommandText += " VALUES (?, ?, ?, 1, 1);";
                            fp_ExecuteWithValues(cmdLocal, System.Guid.NewGuid().ToString(), strNewReportId, UserSecu[iGrp]["security_group_id"].ToString());
                        }
                    }
                }
            }

            cmdLocal.CommandText = "SELECT COUNT(*) FROM user_security_report WHERE report_id IN('00000102-0000-0000-0000-000000000000', '00000103-0000-0000-0000-000000000000', '00000104-0000-0000-0000-000000000000', '00000105-0000-0000-0000-000000000000', '00000112-0000-0000-0000-000000000000', '00000113-0000-0000-0000-000000000000', '00000114-0000-0000-0000-000000000000', '00000115-0000-0000-0000-000000000000', '00000116-0000-0000-0000-000000000000');";
            iReportCtr = Int32.Parse(cmdLocal.ExecuteScalar().ToString());

            if (iReportCtr == 0)
            {
                string strAdminUserId = string.Empty;
                DataRowCollection drUserData = gf_GetDataRows("SELECT user_id FROM user_table ORDER BY user_id;");

                for (int iUsr = 0; iUsr < drUserData.Count; iUsr++)
                {
                    if (drUserData[iUsr]["user_id"] != null && drUserData[iUsr]["user_id"].ToString() != "")
                    {
                        strAdminUserId = drUserData[iUsr]["user_id"].ToString();
                    }
                    else
                    {
                        strAdminUserId = g_AdminUser;
                    }

                    for (int iRpt = 0; iRpt < ReportData.Count; iRpt++)
                    {
                        if (ReportData != null && ReportData.Count > 0)
                        {
                            if (ReportData[iRpt]["report_id"] != null && ReportData[iRpt]["report_id"].ToString() != "")
                            {
                                strNewReportId = ReportData[iRpt]["report_id"].ToString();
                            }
                            else
                            {
                                strNewReportId = System.Guid.Empty.ToString();
                            }
                            cmdLocal.CommandText = "INSERT INTO user_security_report (users_security_report_id, report_id, user_id, is_allowed, ol_client_id, is_custom) ";
                            cmdLocal.CommandText += " VALUES (?, ?, ?, 1, 1, NULL);";
                            fp_ExecuteWithValues(cmdLocal, System.Guid.NewGuid().ToString(), strNewReportId, strAdminUserId);
                        }
                    }
                }
            }

            // Renames the rate privileges to their time-specific names; fp_AddNewSecurities later
            // finds the time privileges by these new names.
            cmdLocal.CommandText = "UPDATE security_privilege SET name ='Edit Time Slip(s) Bill Rate', code='edit_time_rate' where code='edit_rate'";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "UPDATE security_privilege SET name ='Edit Time Slip(s) Cost Rate', code='edit_time_cost' where code='edit_cost'";
            cmdLocal.ExecuteNonQuery();

            // Appends \Templates2012 to the storage root unless it already ends with it, so a
            // rerun does not append it twice.
            cmdLocal.CommandText = "UPDATE preferences SET doc_storage_path_win=doc_storage_path_win + '\\Templates2012' WHERE doc_storage_path_win NOT LIKE '%Templates2012'";
            cmdLocal.ExecuteNonQuery();

            // New privileges and home settings are added before minor 1 is stamped, so the 2014
            // routine starts its own gates from 1.
            fp_AddNewSecurities();
            fp_AddHomeSettings();
            fp_UpdateAppVersion(1);

            return true;
        }
        catch (Exception e)
        {
            Errfile.WriteLine("Error in ff_ApplyUpdates2013: Cause: " + (e.InnerException ?? e).ToString());
            return false;
        }

    }
    /// <summary>
    /// Stamps the given minor version on the ol_client row whose id SELECT id returns first; with
    /// several ol_client rows only that one changes. A missing row makes ToString throw to the
    /// caller.
    /// </summary>
    private void fp_UpdateAppVersion(int pUpdateBuild)
    {
        string strSQL;
        //set the minor version once a patch or system script is complete.
        string sId;
        OleDbCommand cmdLocal = new OleDbCommand();
        cmdLocal.Connection = cnDestination;
        cmdLocal.CommandText = "SELECT id FROM ol_client;";
        sId = cmdLocal.ExecuteScalar().ToString();

        strSQL = "UPDATE ol_client ";
        strSQL = strSQL + "SET minor_version = ?";
        strSQL = strSQL + " WHERE id = ?;";

        cmdLocal.CommandText = strSQL;
        fp_ExecuteWithValues(cmdLocal, pUpdateBuild, sId);
    }
    /// <summary>
    /// Reads the whole file as text. The stream is opened outside the try, so a missing or locked
    /// file throws to the caller, while a read error after opening returns "". Both streams are
    /// closed in finally.
    /// </summary>
    private string gf_ReadTextStreams(string pFilePath)
    {
        System.IO.FileStream fsTemplate = new System.IO.FileStream(pFilePath, FileMode.Open, FileAccess.Read);
        System.IO.StreamReader srTemplate = new System.IO.StreamReader(fsTemplate);
        string sTemplateString = "";

        try
        {
            //since could be open in another app, make sure position at begin of stream.
            srTemplate.BaseStream.Seek(0, System.IO.SeekOrigin.Begin);
            sTemplateString = srTemplate.ReadToEnd();
        }
        catch (Exception)
        {
        }
        finally
        {
            srTemplate.Close();
            fsTemplate.Close();
        }

        return sTemplateString;
    }
    /// <summary>
        /// Function to give all rows in rows collection loaded from SQL
        /// </summary>
        /// <param name="SQL">Whole SQL</param>

    public System.Data.DataRowCollection gf_GetDataRows(string SQL)
    {
        // Runs the query on cnDestination and returns its rows, or null when there are none, so
        // callers must test for null before reading Count. Exceptions from Fill reach the caller.
        OleDbDataAdapter myDataAdapter = new OleDbDataAdapter();
        OleDbCommand myDbCommand = new OleDbCommand();
        myDbCommand.Connection = cnDestination;
        myDbCommand.CommandText = SQL;

        myDataAdapter.SelectCommand = myDbCommand;
        System.Data.DataTable myDataTable = new System.Data.DataTable();
        

        myDataAdapter.Fill(myDataTable);
        if (myDataTable != null)
        {
            if (myDataTable.Rows.Count > 0)
            {
                return myDataTable.Rows;
            }
        }
           
            return null;
        
    }

    /// <summary>
    /// Sets the display name of every direct child of pParentId to the parent's display name plus
    /// ':' plus the child's phase name, then recurses into the children that had no display name
    /// when read. Example: parent Design with child Schematic and grandchild Review gives
    /// Design:Schematic and Design:Schematic:Review. An error ends that branch silently.
    /// </summary>
    private void fp_UpdateChildren(string pParentId)  // pParentId : Project Phase id
    {
        OleDbDataAdapter myDataAdapter = new OleDbDataAdapter();
        OleDbCommand cmdLocal = new OleDbCommand();
        System.Data.DataTable dtPhase = new System.Data.DataTable();

        try
        {
            string strSql = "SELECT phase_name, project_phase_id FROM project_phase WHERE ISNULL(clc_display_phasename, '') = '' AND parent_id =?";
            cmdLocal.Connection = cnDestination;
            cmdLocal.CommandText = strSql;
            // The parameter bound here stays on cmdLocal and also serves the single ? of the
            // UPDATE below.
            fp_AddParameters(cmdLocal, new object[] { pParentId });
            myDataAdapter.SelectCommand = cmdLocal;

            myDataAdapter.Fill(dtPhase);

            // The child list is read before this update, so its blank-name filter sees the values
            // from before the rename.
            strSql = "UPDATE pp1 SET pp1.clc_display_phasename = pp2.clc_display_phasename + ':' + pp1.phase_name FROM project_phase PP1 INNER JOIN project_phase PP2 ";
            strSql = strSql + "ON pp1.parent_id=pp2.project_phase_id WHERE pp1.parent_id =?";
            cmdLocal.CommandText = strSql;

            cmdLocal.ExecuteNonQuery();

            if (dtPhase != null && dtPhase.Rows.Count > 0)
            {
                foreach (DataRow drChdr in dtPhase.Rows)
                {
                    fp_UpdateChildren(drChdr["project_phase_id"].ToString());
                }
            }
        }
        catch (Exception)
        {

        }
    }

        /// <summary>
        /// Inserts the master records of the given table from the master database.
        /// </summary>
        /// <param name="sTableName"></param>
        /// <param name="whereClause"></param>
    private void LoadMasterDBSettings(string sTableName, string whereClause = "")
    {
        // Copies every row of a table from MasterDB.cdb in the Script folder, opened through the
        // ACE OLE DB provider, into the destination table of the same name. Rows are added by
        // value into an empty schema table whose command builder generates the INSERTs, so the
        // file's column order and count must match the destination. Any failure, including
        // duplicates during Update, is swallowed without logging.
        try
        {
            OleDbDataAdapter myDataAdapter = new OleDbDataAdapter();
            OleDbCommand objCommand = new OleDbCommand();
            objCommand.Connection = cnDestination;

            string strFile = Application.StartupPath + @"\Script\MasterDB.cdb";
            string strConnOldDb = "";
            strConnOldDb = "Provider=Microsoft.ACE.OLEDB.12.0" + @";Data Source=" + strFile;
            System.Data.OleDb.OleDbConnection cnAccess = new System.Data.OleDb.OleDbConnection(strConnOldDb);
            cnAccess.Open();

            //Get Default records from Access database
            string sSql = "";
            // whereClause is appended as raw SQL text after the table name, so it must start with
            // WHERE when given.
            sSql = "SELECT * FROM " + sTableName + " " + whereClause + ";";

            System.Data.DataTable data = new System.Data.DataTable();
            objCommand.Connection = cnAccess;
            objCommand.CommandText = sSql;
            myDataAdapter.SelectCommand = objCommand;
            myDataAdapter.Fill(data);

            //Save to Archi-Office database.
            sSql = "SELECT * FROM " + sTableName + " WHERE 1=2;"; 
            DataSet cds = new DataSet();
            OleDbDataAdapter myDataAdapter2 = new OleDbDataAdapter(sSql, cnDestination);
            OleDbCommandBuilder myCommandBuilder2 = new OleDbCommandBuilder(myDataAdapter2);
            objCommand.Connection = cnDestination;
            myDataAdapter2.Fill(cds, sTableName);
            DataRow dr1;
            for (int i = 0; i < data.Rows.Count; i++)
            {
                dr1 = cds.Tables[sTableName].NewRow();
                dr1.BeginEdit();
                // Only the ItemArray values are added below, because a DataRow that belongs to the
                // source table cannot be added to a second table.
                dr1 = data.Rows[i];
                dr1.EndEdit();
                //make sure the data row datatable is copied.
                cds.Tables[sTableName].Rows.Add(dr1.ItemArray);
            }
            try
            {
                // All collected rows go in one Update; a failing row stops the rest, and rows sent
                // before it stay in the destination.
                myDataAdapter2.Update(cds, sTableName);
                cds.Tables[sTableName].AcceptChanges();
            }
            catch (Exception)
            {
            }

            cds.Dispose();
            objCommand.Dispose();
            cnAccess.Close();
            myDataAdapter2.Dispose();
        }
        catch (Exception)
        {

        }
    }

        /// <summary>
        /// Adds the new slip permissions.
        /// </summary>
        /// <returns></returns>
    private bool fp_AddNewSecurities()
    {
        // Adds three privileges, copies each user's time bill-rate and cost-rate permission onto
        // the matching new expense privilege with is_custom 1, then adds two more privileges. The
        // copy statements must follow the inserts because they look up the expense privileges by
        // name. Returns false on the first exception, leaving earlier inserts in place.
        try
        {
            fp_AddSecurityIntegrity("Edit Slip(s) Charge Status", "edit_charge_status");
            fp_AddSecurityIntegrity("Edit Expense Slip(s) Bill Rate", "edit_expense_rate");
            fp_AddSecurityIntegrity("Edit Expense Slip(s) Cost Rate", "edit_expense_cost");

            OleDbCommand objCommand = new OleDbCommand();
            objCommand.Connection = cnDestination;

            //Filling Time security settings to Expenses
            objCommand.CommandText = "UPDATE user_security_privilege SET is_allowed = TBL.is_allowed, is_custom = 1 ";
            objCommand.CommandText += "FROM (SELECT is_allowed, user_id FROM user_security_privilege USP INNER JOIN security_privilege SP ON USP.security_privilege_id = SP.security_privilege_id ";
            objCommand.CommandText += "WHERE name ='Edit Time Slip(s) Bill Rate') TBL ";
            objCommand.CommandText += "INNER JOIN user_security_privilege ON user_security_privilege.user_id = TBL.user_id WHERE user_security_privilege.security_privilege_id = ";
            objCommand.CommandText += "(SELECT security_privilege_id FROM security_privilege WHERE name ='Edit Expense Slip(s) Bill Rate')";
            objCommand.ExecuteNonQuery();

            objCommand.CommandText = "UPDATE user_security_privilege SET is_allowed = TBL.is_allowed, is_custom = 1 ";
            objCommand.CommandText += "FROM (SELECT is_allowed, user_id FROM user_security_privilege USP INNER JOIN security_privilege SP ON USP.security_privilege_id = SP.security_privilege_id ";
            objCommand.CommandText += "WHERE name ='Edit Time Slip(s) Cost Rate') TBL ";
            objCommand.CommandText += "INNER JOIN user_security_privilege ON user_security_privilege.user_id = TBL.user_id WHERE user_security_privilege.security_privilege_id = ";
            objCommand.CommandText += "(SELECT security_privilege_id FROM security_privilege WHERE name ='Edit Expense Slip(s) Cost Rate')";
            objCommand.ExecuteNonQuery();


            fp_AddSecurityIntegrity("Mark Slip(s) as Emp Reimb After Approval/Billed", "mark_reimbursable_after_AB");
            fp_AddSecurityIntegrity("Mark Slip(s) as Emp Paid Out After Approval/Billed", "mark_paid_out_after_AB");

            return true;
        }
        catch (Exception)
        {
            return false;
        }
    }

        /// <summary>
        /// Adds a privilege and grants it to all security groups and users.
        /// </summary>
        /// <returns></returns>
    private bool fp_AddSecurityIntegrity(string pName, string pCode)
    { 
        // Inserts a privilege with a new GUID under a fixed category id, then one allowed grant
        // per security group and one per user. The INSERT statements list no columns, so the
        // values must follow each table's column order. No existence check is made, so calling it
        // twice adds a second privilege with the same name.
        string strSql;
        string privilegeId = "";
        OleDbCommand objCommand = new OleDbCommand();
        OleDbDataAdapter da = new OleDbDataAdapter("SELECT security_group_id FROM [security_group]", cnDestination);
        System.Data.DataTable dtUserGroup = new System.Data.DataTable();
        da.Fill(dtUserGroup);
        objCommand.Connection = cnDestination;

        System.Guid g;
        g = System.Guid.NewGuid();
        privilegeId = g.ToString();

        //1. Add New Security
        strSql = "INSERT INTO security_privilege VALUES (?, '0000000A-0000-0000-0000-000000000000', ?, ?);";
        objCommand.CommandText = strSql;
        fp_ExecuteWithValues(objCommand, privilegeId, pName, pCode);

        //Give it to all security groups
        foreach (System.Data.DataRow dr in dtUserGroup.Rows)
        {
            strSql = "INSERT INTO security_group_privilege VALUES (?, ?, ?, '1', 1);";
            objCommand.CommandText = strSql;
            fp_ExecuteWithValues(objCommand, System.Guid.NewGuid().ToString(), dr["security_group_id"].ToString(), privilegeId);
        }

        //Give it to Users.
        dtUserGroup = new System.Data.DataTable();
        // The same adapter is reused with new text to read the user ids into a fresh table.
        da.SelectCommand.CommandText = "SELECT user_id FROM user_table";
        da.Fill(dtUserGroup);
        foreach (System.Data.DataRow dr in dtUserGroup.Rows)
        {
            strSql = "INSERT INTO user_security_privilege VALUES (?, ?, 1, ?, 1, null);";
            objCommand.CommandText = strSql;
            fp_ExecuteWithValues(objCommand, System.Guid.NewGuid().ToString(), privilegeId, dr["user_id"].ToString());
        }
        return true;
    }

        /// <summary>
        /// Function that inserts master home records into Home setting for both users and Admin
        /// </summary>
        /// <returns></returns>
    private bool fp_AddHomeSettings()
    {
        // For each user and home_master row, counts existing home rows and inserts one only when
        // none exists, so a rerun adds only missing pairs. Example: a user holding 6 of 8 master
        // rows gets 2 new rows. Forms whose upper-cased name is in lstSecu get flag_system 1 and
        // all others 0.
        string strSql;
        try
        {
            //Get Users
            System.Data.DataTable dtUsers = new System.Data.DataTable();
            System.Data.DataTable dtHome = new System.Data.DataTable();
            OleDbDataAdapter da = new OleDbDataAdapter("", cnDestination);

            strSql = "SELECT User_id FROM User_table";
            da.SelectCommand.CommandText = strSql;
            da.Fill(dtUsers);

            strSql = "SELECT * FROM home_master";
            da.SelectCommand.CommandText = strSql;
            da.Fill(dtHome);

            OleDbCommand myCommand = cnDestination.CreateCommand();

            int cntr = 0;

            foreach (System.Data.DataRow dr in dtUsers.Rows)
            {
                List<string> lstSecu = new List<string>();
                lstSecu.Add("NEWS");
                lstSecu.Add("TIMEEXPENSE");
                lstSecu.Add("APPOINTMENTS");
                lstSecu.Add("TODO");
                lstSecu.Add("INVOICING");
                lstSecu.Add("PROFITABILITY");
                lstSecu.Add("PAYMENTS");
                lstSecu.Add("CONNECTED USERS");

                foreach (System.Data.DataRow dr2 in dtHome.Rows)
                {
                    myCommand.CommandText = "SELECT isnull(count(*),0) from home where user_id=? AND home_master_id=?";
                    // The user id and master id bind to the two ? markers in that order.
                    cntr = int.Parse(fp_ScalarWithValues(myCommand, dr["User_id"].ToString(), dr2["home_master_id"].ToString()).ToString());
                    if (cntr == 0)
                    {
                        myCommand.CommandText = "INSERT INTO home(home_id, home_name, home_master_id, user_id, flag_system, ol_client_id)";
                        // newid() creates the home id on the server, so only name, master id and
                        // user id are bound.
                        myCommand.CommandText += "VALUES(newid(), ?, ?, ?, ";
                        if (lstSecu.Contains(dr2["form_name"].ToString().ToUpper()))
                        {
                            myCommand.CommandText += "1";
                        }
                        else
                        {
                            myCommand.CommandText += "0";
                        }

                        myCommand.CommandText += ", 1);";
                       cntr = fp_ExecuteWithValues(myCommand, dr2["form_name"].ToString(), dr2["home_master_id"].ToString(), dr["User_id"].ToString());
                    }
                }
            }

            return true;
        }
        catch (Exception)
        {
            return false;
        }
    }

    /// <summary>
    /// Patch Update over 2014
    /// </summary>
    private bool ff_ApplyUpdates2014()
    {
        // Same shape as the 2013 routine: event rebuild, major version, admin relicensing,
        // minor-gated steps and ungated schema changes. After the earlier rename event_temp no
        // longer exists, and the inner catch lets the routine continue. Its gated steps stamp
        // nothing; minor 1 is stamped once they finish.
        int iDBMinorVer;
        OleDbCommand cmdLocal = new OleDbCommand();
        objProgress.progRecords.Maximum = 1;
        objProgress.progTables.Value = 140;
        objProgress.lblTableName.Text = "Applying 2014 Updates..";
        objProgress.txtProg.Text = "Applying 2014 Updates..";
        objProgress.progRecords.Value = 1;
        Application.DoEvents();

        // Modify the event identity column
        try
        { 
            cmdLocal.Connection = cnDestination;

            try
            {
                cmdLocal.CommandText = "SET IDENTITY_INSERT event_temp ON";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "INSERT INTO event_temp(";
                cmdLocal.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                cmdLocal.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                cmdLocal.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                cmdLocal.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                cmdLocal.CommandText += ") SELECT ";
                cmdLocal.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                cmdLocal.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                cmdLocal.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                cmdLocal.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                cmdLocal.CommandText += " FROM event WITH (HOLDLOCK TABLOCKX)";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "SET IDENTITY_INSERT event_temp OFF";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "DROP TABLE event";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "EXECUTE sp_rename N'dbo.event_temp', N'event', 'OBJECT';";
                cmdLocal.ExecuteNonQuery();
            }
            catch (Exception)
            {
            }
            cmdLocal.Connection = cnDestination;
            cmdLocal.CommandText = "UPDATE ol_client SET  major_version = 2015;";
            cmdLocal.ExecuteNonQuery();

            // check default user license
            string strAdminUser = "";
            cmdLocal.CommandText = "SELECT TOP 1 U.USER_ID FROM user_table U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
            cmdLocal.CommandText += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1 ";
            strAdminUser = cmdLocal.ExecuteScalar().ToString();
            cmdLocal.CommandText = "UPDATE user_table set is_licensed=0;";
            cmdLocal.ExecuteNonQuery();
            cmdLocal.CommandText = "UPDATE user_table set is_active=1,is_deleted=null,is_licensed=1 where user_id=?;";
            fp_ExecuteWithValues(cmdLocal, strAdminUser);


            // To Check current minor version
            cmdLocal.CommandText = "SELECT minor_version FROM ol_client";
            // Reached after the 2013 routine, this reads the 1 stamped there, so every gate below
            // runs.
            iDBMinorVer = int.Parse(cmdLocal.ExecuteScalar().ToString());

            if (iDBMinorVer < 21)
            {
                cmdLocal.CommandText = "UPDATE contact_checkbox SET is_selected = 0 WHERE is_selected IS NULL";
                cmdLocal.ExecuteNonQuery();
            }

            if (iDBMinorVer < 38)
            {
                cmdLocal.CommandText = "UPDATE time_expense SET task_id = NULL WHERE task_id = '00000000-0000-0000-0000-000000000000'";
                cmdLocal.ExecuteNonQuery();
            }

            if (iDBMinorVer < 57)
            {
                // Negative retainer payments flip to positive, with NULL counted as 0 in the test.
                cmdLocal.CommandText = "UPDATE invoice SET retainer_payment_from = ISNULL(retainer_payment_from,0) * -1 WHERE ISNULL(retainer_payment_from,0) < 0";
                cmdLocal.ExecuteNonQuery();

                // Recalculates the retainer payment of every invoice paid from a retainer.
                cmdLocal.CommandText = "DECLARE @INVID uniqueidentifier " +
                    "SELECT invoice_id INTO TEMP FROM transaction_items WHERE invoice_id = invoice_id_on" +
                    " WHILE ((SELECT COUNT(invoice_id) FROM TEMP) <> 0) " +
                    "BEGIN SELECT TOP 1 @INVID = invoice_id FROM temp " +
                    " UPDATE invoice SET retainer_payment_from =  (SELECT SUM(ISNULL(amount, 0)) FROM transaction_items " +
                    "WHERE invoice_id = @INVID OR invoice_id_on = @invid) " +
                    " WHERE invoice_id = @INVID " +
                    " DELETE FROM temp WHERE invoice_id = @INVID" +
                    " End DROP table TEMP";
                // The batch copies matching invoice ids into a work table TEMP, updates one
                // invoice per loop pass and drops TEMP at the end; a TEMP table already present
                // makes SELECT INTO fail and ends this routine.
                cmdLocal.ExecuteNonQuery();
            }
            // Phase totals are recomputed from slips: type 1 hours are summed, and type 2
            // bill_rate × hours is summed. Example: expense slips of 2 × 50 and 1 × 30 give 130; a
            // phase with no slips gets NULL.
            if (iDBMinorVer < 75)
            {
                //Update clc_project_phase with clc_actuals
                cmdLocal.CommandText = "UPDATE project_phase SET clc_actual_hours = (SELECT SUM(hours) FROM time_expense WHERE slip_type_id = 1 AND project_phase.project_phase_id = time_expense.phase_id);";
                cmdLocal.ExecuteNonQuery();
                //Update clc_project_phase with clc_expenses
                cmdLocal.CommandText = "UPDATE project_phase SET clc_expenses= (SELECT SUM(bill_rate * hours) FROM time_expense WHERE slip_type_id = 2 AND project_phase.project_phase_id = time_expense.phase_id) ;";
                cmdLocal.ExecuteNonQuery();
            }
            if (iDBMinorVer < 85)
            {
                // System reports other than those marked 1 or 3 are deleted and reloaded from the
                // master file.
                cmdLocal.CommandText = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);";
                cmdLocal.ExecuteNonQuery();
                LoadMasterDBSettings("report");
            }

            if (iDBMinorVer < 90)
            {
                try
                {
                    // The column may already exist; the local catch ignores the duplicate-column
                    // error so the routine goes on.
                    cmdLocal.CommandText = "ALTER TABLE user_sync_options ADD flag_auto_sync_emails INT NOT NULL DEFAULT(1);";
                    cmdLocal.ExecuteNonQuery();
                }
                catch (Exception)
                {
                }
            }

            fp_UpdateAppVersion(1);



            cmdLocal.Connection = cnDestination;
            // Slips with charge_status_id 0 whose image points at slip_complete switch to the
            // no-charge image.
            cmdLocal.CommandText = "UPDATE time_expense SET completion_image = '../AO_Images/slip_nocharge.png' WHERE charge_status_id = 0 AND completion_image like '%slip_complete.png%'";
            cmdLocal.ExecuteNonQuery();
            

          
            // Column additions go through fp_ByPassError, so an existing column fails quietly. The
            // UPDATEs below run on cmdLocal and need Flag_Show_Task to exist, so an error there
            // ends the routine.
            fp_ByPassError(cnDestination, "ALTER TABLE report ADD mreports_param10 NVARCHAR(100) NULL;");
            fp_ByPassError(cnDestination, "ALTER TABLE invoice_options ADD Flag_Show_Task INT NULL;");
            fp_ByPassError(cnDestination, "ALTER TABLE Project_Bill ADD Flag_Show_Task INT NULL;"); 
            
            fp_ByPassError(cnDestination, "ALTER TABLE report ADD mreports_param11 NVARCHAR(100) NULL;");

            // Flag_Show_Task is copied from the project's flag_use_tasks_for_time, and becomes
            // NULL where no project matches.
            cmdLocal.CommandText = "UPDATE invoice_options SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=invoice_options.project_id);";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "UPDATE Project_Bill SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=Project_Bill.project_id);";
            cmdLocal.ExecuteNonQuery();

            // Retainer items with no invoice that are not payments to a retainer get their
            // transaction amount negated and flag_payment_from_retainer set to 2; the next
            // statement negates the item amounts. Running both statements twice flips the signs
            // back.
            cmdLocal.CommandText = "UPDATE transaction_table SET flag_payment_from_retainer = 2, transaction_table.amount = transaction_table.amount * -1 FROM transaction_table INNER JOIN transaction_items TI ON transaction_table.trans_id = TI.trans_id WHERE TI.invoice_id IS NULL AND ISNULL(TI.flag_retainer, 0) = 1 AND ISNULL(TI.flag_retainer_payment_to, 0) = 0 ;";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "UPDATE transaction_items SET  transaction_items.amount = TI.amount * -1 FROM transaction_items TI INNER JOIN transaction_table TT ON TT.trans_id = TI.trans_id WHERE TI.invoice_id IS NULL AND ISNULL(TI.flag_retainer, 0) = 1 AND  ISNULL(TI.flag_retainer_payment_to, 0) = 0 ;";
            cmdLocal.ExecuteNonQuery();

            cmdLocal.CommandText = "UPDATE security_privilege_category SET name = 'Project Tasks' WHERE security_privilege_category_id = '00000007-0000-0000-0000-000000000000';";
            cmdLocal.ExecuteNonQuery();

            fp_ByPassError(cnDestination, "ALTER  TABLE transaction_table ADD transfer_trans_id UNIQUEIDENTIFIER NULL;");


            return true;
        }
        catch (Exception e)
        {
            Errfile.WriteLine("Error in ff_ApplyUpdates2014: Cause: " + (e.InnerException ?? e).ToString());
            return false;
        }
    }

    /// <summary>
    /// Patch Update over 2015
    /// </summary>
    private bool ff_ApplyUpdates2015()
    {
        // Same prologue as the 2014 routine, then minor-gated fixes to charts, indexes and
        // reports, home settings and a final stamp of minor 1. A database already at 2014 or later
        // enters here directly, and its stored minor version decides which gates run.
        int iDBMinorVer;
        OleDbCommand cmdLocal = new OleDbCommand();
        objProgress.progRecords.Maximum = 1;
        objProgress.progTables.Value = 140;
        objProgress.lblTableName.Text = "Applying 2015 Updates..";
        objProgress.txtProg.Text = "Applying 2015 Updates..";
        objProgress.progRecords.Value = 1;
        Application.DoEvents();

        // Modify the event identity column
        try
        {
            cmdLocal.Connection = cnDestination;

            try
            {
                cmdLocal.CommandText = "SET IDENTITY_INSERT event_temp ON";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "INSERT INTO event_temp(";
                cmdLocal.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                cmdLocal.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                cmdLocal.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                cmdLocal.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                cmdLocal.CommandText += ") SELECT ";
                cmdLocal.CommandText += "[ol_client_id],[create_date],[all_day_event],[event_id],[csi_id],[duration],[end_time],[event_date],[description],[name],[user_ids]";
                cmdLocal.CommandText += ",[start_time],[start_datetime],[submittal_id],[task_id],[modify_date],[project_id],[event_type_id],[end_datetime],[created_by_id],[modified_by_id],[rfi_id],[clc_duration]";
                cmdLocal.CommandText += ",[clc_project_name_full],[clc_user],[clc_project_name],[clc_project_number],[clc_assigned_user],[clc_assigned_contact],[flag_repeating_event],[flag_all_day_event],[flag_progress_done]";
                cmdLocal.CommandText += ",[clc_flag_outlook],[clc_eventstatus],[event_type],[pref_milestone_id],[event_recurrence_id],[progress_done_date],[clc_event_conflict],[csi_description],[sort_order],[comments],[GUIDevent_id]";
                cmdLocal.CommandText += " FROM event WITH (HOLDLOCK TABLOCKX)";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "SET IDENTITY_INSERT event_temp OFF";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "DROP TABLE event";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "EXECUTE sp_rename N'dbo.event_temp', N'event', 'OBJECT';";
                cmdLocal.ExecuteNonQuery();
            }
            catch (Exception)
            {
            }
            cmdLocal.Connection = cnDestination;
            cmdLocal.CommandText = "UPDATE ol_client SET  major_version = 2015;";
            cmdLocal.ExecuteNonQuery();

            // check default user license
            string strAdminUser = "";
            cmdLocal.CommandText = "SELECT TOP 1 U.USER_ID FROM user_table U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
            cmdLocal.CommandText += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1 ";
            strAdminUser = cmdLocal.ExecuteScalar().ToString();
            cmdLocal.CommandText = "UPDATE user_table set is_licensed=0;";
            cmdLocal.ExecuteNonQuery();
            cmdLocal.CommandText = "UPDATE user_table set is_active=1,is_deleted=null,is_licensed=1 where user_id=?;";
            fp_ExecuteWithValues(cmdLocal, strAdminUser);


            // To Check current minor version
            cmdLocal.CommandText = "SELECT minor_version FROM ol_client";
            iDBMinorVer = int.Parse(cmdLocal.ExecuteScalar().ToString());

            if (iDBMinorVer < 10)
            {
                cmdLocal.CommandText = "UPDATE invoice_options SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=invoice_options.project_id);";
                cmdLocal.ExecuteNonQuery();

                cmdLocal.CommandText = "UPDATE Project_Bill SET flag_Show_Task = (SELECT flag_use_tasks_for_time FROM project WHERE project.project_id=Project_Bill.project_id);";
                cmdLocal.ExecuteNonQuery();
            }

            //Updating the Chart for Utilization
            if (iDBMinorVer < 34)
            {
                // Replaces the whole stored query text of one chart series; '' inside the SQL
                // literal becomes a single quote in the stored text.
                cmdLocal.CommandText = "UPDATE chart_series SET series_sql_query  = 'SELECT    Substring (DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + Substring ";
                cmdLocal.CommandText += "(DATENAME (YYYY   ,MAX(TE.slip_date)), 3, 4) AS MyMonthName,MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear FROM  ";
                cmdLocal.CommandText += "time_expense TE  LEFT JOIN Project P ON P.Project_ID=TE.Project_ID    WHERE  TE.ol_client_id = 1 AND   TE.slip_type_id = 1 AND ";
                cmdLocal.CommandText += "TE.charge_status_id=1 AND MONTH(TE.slip_date) IS NOT NULL GROUP BY  YEAR(TE.slip_date),  MONTH(TE.slip_date) UNION SELECT   Substring (DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + ";
                cmdLocal.CommandText += "Substring (DATENAME (YYYY   ,MAX(TE.slip_date)), 3, 4) AS MyMonthName,  MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear FROM  time_expense TE    LEFT JOIN Project P ON P.Project_ID=TE.Project_ID   ";
                cmdLocal.CommandText += "WHERE  TE.ol_client_id = 1  AND TE.slip_type_id = 1 AND TE.charge_status_id=0 AND MONTH(TE.slip_date) IS NOT NULL GROUP BY  MONTH(TE.slip_date),  YEAR(TE.slip_date) UNION SELECT    Substring ";
                cmdLocal.CommandText += "(DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + Substring (DATENAME (YYYY ,MAX(TE.slip_date )), 3, 4)  AS MyMonthName,  MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear  ";
                cmdLocal.CommandText += "FROM  time_expense TE    LEFT JOIN Project P ON P.Project_ID=TE.Project_ID    WHERE  TE.ol_client_id = 1 AND  TE.slip_type_id = 2 AND  TE.flag_reimbursable = 1  AND MONTH(TE.slip_date) ";
                cmdLocal.CommandText += "IS NOT NULL GROUP BY  YEAR(TE.slip_date),  MONTH(TE.slip_date) UNION SELECT   Substring (DATENAME (M ,MAX(TE.slip_date)), 0, 4) + ''-'' + Substring (DATENAME (YYYY   ,MAX(TE.slip_date)), 3, 4) AS MyMonthName,  ";
                cmdLocal.CommandText += "MONTH(TE.slip_date)AS MyMonth,  YEAR(TE.slip_date)AS MyYear FROM  time_expense TE    LEFT JOIN Project P ON P.Project_ID=TE.Project_ID    WHERE  TE.ol_client_id = 1 AND  TE.slip_type_id = 2 AND  TE.flag_reimbursable = 0  ";
                cmdLocal.CommandText += "AND MONTH(TE.slip_date) IS NOT NULL GROUP BY  YEAR(TE.slip_date),  MONTH(TE.slip_date)  ORDER BY  MyYear ASC,  MyMonth ASC' WHERE  series_id = '2F4D6D5B-11BF-4367-B150-7568BF7451F5' ;";
                cmdLocal.ExecuteNonQuery();
            }

            if (iDBMinorVer < 37)
            {
                cmdLocal.CommandText = "UPDATE security_privilege_category SET name = 'Project Tasks' WHERE security_privilege_category_id = '00000007-0000-0000-0000-000000000000';";
                cmdLocal.ExecuteNonQuery();
            }

            if (iDBMinorVer < 73)
            {
                // Replaces a fixed company text in one bill label with the company name stored in
                // ol_client.
                cmdLocal.CommandText = "UPDATE pref_bill_label SET ParamValue=REPLACE(ParamValue, 'Studio Orange, Inc.', (SELECT Company_name FROM ol_client)) WHERE ParamName='pInvLabSumInvMsg';";
                cmdLocal.ExecuteNonQuery();
            }

            if (iDBMinorVer < 111)
            {
                try
                {
                    // Index creation fails when the names already exist; the local catch ignores
                    // that error.
                    cmdLocal.CommandText = "CREATE INDEX pk_timeExpense_hours ON time_expense(hours);";
                    cmdLocal.ExecuteNonQuery();

                    cmdLocal.CommandText = "CREATE INDEX pk_timeExpense_costrateHours ON time_expense(cost_rate,hours);";
                    cmdLocal.ExecuteNonQuery();
                }
                catch (Exception)
                {
                }
            }

            if (iDBMinorVer < 112)
            {
                // REPLACE changes only stored queries that still hold the exact old efficiency
                // expression, adding a zero-total branch so the division is skipped when
                // MAX(TotSum) is 0.
                cmdLocal.CommandText = "UPDATE chart_series SET series_sql_query = REPLACE(series_sql_query, 'ROUND (SUM(TE.hours)/MAX(TotSum), 3) *100  AS EFFICIENCY',";
                cmdLocal.CommandText += "'CASE WHEN MAX(TotSum) = 0 THEN ROUND (SUM(TE.hours), 3) *100 ELSE  ROUND (SUM(TE.hours)/MAX(TotSum), 3) *100 END  AS EFFICIENCY');";
                cmdLocal.ExecuteNonQuery();
            }

            if (iDBMinorVer < 125)
            {
                cmdLocal.CommandText = "DELETE FROM report where flag_system=1 AND ISNULL(IsCustom,0) NOT IN (1, 3);";
                cmdLocal.ExecuteNonQuery();

                LoadMasterDBSettings("report");
            }

            if (iDBMinorVer < 127)
            {
                // Adds the phase date columns quietly when missing; an existing column fails
                // inside fp_ByPassError.
                fp_ByPassError(cnDestination, "ALTER  TABLE project_phase ADD start_date DATETIME NULL;");
                fp_ByPassError(cnDestination, "ALTER  TABLE project_phase ADD end_date DATETIME NULL;");
            }

            // Home rows are added after the gated steps, and only for user and master pairs that
            // still have none.
            fp_AddHomeSettings();
            fp_UpdateAppVersion(1);

            return true;
        }
        catch (Exception e)
        {
            Errfile.WriteLine("Error in ff_ApplyUpdates2014: Cause: " + (e.InnerException ?? e).ToString());
            return false;
        }
    }


        #region Transfer From AO 2010, 2011

        /// <summary>
        /// Function starts the reading of the SOURCE table and transferring the same
        /// to DESTINATION.
        /// </summary>
        /// <param name="ls_TableName"></param>
        /// <returns></returns>
        private bool fnTransferTable (string ls_TableName, int nIndex, int totalTables)
        {
            // Copies one table from the format 1 source row by row. Source rows are read in pages
            // of up to 50000, each value is mapped to its destination column type, and each new
            // row is inserted and accepted before the next, so a failing row is rejected without
            // losing earlier ones. Returns false on cancel or when setup throws; row-level errors
            // only log or show a message.
            try
            {
                string strSQL = "SELECT * FROM [" + ls_TableName + "];";
                
                // Only the listed columns are copied for these two tables; a source column missing
                // from the destination would otherwise raise a per-column error and a message box
                // for every row.
                if (ls_TableName == "project_member")
                {
                     strSQL = "SELECT [project_member_id],[project_team_id],[role_id],[ol_client_id],[shuffle],[sort_order],[bill_rate],[flag_active],[flag_approve_slips]";
                    strSQL+= ",[flag_use_for_proposal],[user_bio],[user_id],[project_id],[clc_total_amount_time],[clc_total_hours_time] ,[clc_total_amount_expense]"; 
                    strSQL += " ,[clc_total_hours_expense] ,[create_date],[modify_date],[created_by_id],[modified_by_id],[member_role],[qblinkid] FROM [project_member];";
                }
                if (ls_TableName == "document")
                {
                    strSQL  = "SELECT [document_id],[create_date],[modify_date],[document_date],[pref_document_type_id],[pref_document_template_id],[description],[title],";
                    strSQL += "[record_type],[parent_id],[sort_order],[ol_client_id],[sequence_nr],[last_viewed_by_id],[source],[proposal_use_flag],[last_viewed_date],";
                    strSQL += "[default_contact_id],[clc_file_type_id],[clc_file_type],[created_by_id],[zip_password],[modified_by_id],[clc_project_number],[clc_project_name],";
                    strSQL += "[clc_contact_name],[clc_project_id],[clc_file_ext],[clc_file_size],[clc_project_name_full],[shuffle],[document_status],[doc_path],[is_folder],";
                    strSQL += "[is_link],[create_key],[file_name],[is_email],[use_v9filepath],[is_attachment],[clc_project_folder],[lock_status],[file_storage_structure],";
                    strSQL += "[flag_use],[temp_internal] FROM document";
                }
                System.Data.DataTable dtSource = null;

                System.Data.DataTable data = new System.Data.DataTable();
                OleDbDataAdapter dataAdapter = null;
                OleDbCommandBuilder builder = null ;
                bool hasIdentityCol = false;

                string strTable;

                // Format 1 names these tables transaction and user, while the destination uses the
                // _table names; COUNT and SELECT still use the source name.
                if (ls_TableName == "transaction" || ls_TableName == "user")
                {
                    strTable = ls_TableName + "_table";
                }
                else
                {
                    strTable = ls_TableName;
                }

                this.Errfile.WriteLine("Start Converting Table : " + ls_TableName);

                // WHERE 1=2 loads only the destination schema; the command builder derives the
                // INSERT from it, and OverwriteChanges keys generated update and delete commands
                // on the primary key alone.
                dataAdapter = new OleDbDataAdapter("SELECT * FROM [" + strTable + "] WHERE 1=2;", cnDestination);
                dataAdapter.Fill(data);
                builder = new OleDbCommandBuilder(dataAdapter);

                hasIdentityCol = false;
                builder.ConflictOption = ConflictOption.OverwriteChanges;

                double rows = 0;
                string strCountSQL = "SELECT COUNT(*) FROM [" + ls_TableName + "] ;";
                OleDbCommand cmdTest = new OleDbCommand(strCountSQL, cnSource);

                if (cmdTest.Connection.State == System.Data.ConnectionState.Closed)
                {
                    cmdTest.Connection.Open();
                }

                // Page size is the full count up to 50000. Example: 120000 rows read pages 0, 1
                // and 2 starting at rows 0, 50000 and 100000, the last holding 20000; an empty
                // table gives page size 0 and the loop never runs.
                rows = System.Convert.ToDouble(cmdTest.ExecuteScalar());
                int iPageSize;
                if (rows > 50000)
                {
                    iPageSize = 50000;
                }
                else
                {
                    iPageSize = (int)rows;

                }
                int curIteration = 0;
                short iCurPage = 0;

                for (int startRow = 0; startRow < rows; )
                {
                    // GetAllRows false makes gf_GetDataTable fill page iCurPage of size iPageSize
                    // from the source.
                    dtSource = gf_GetDataTable(cnSource, strSQL, iCurPage, iPageSize, 500000, false);

                    this.objProgress.progRecords.Maximum = (int)rows;
                    foreach (System.Data.DataRow dr in dtSource.Rows)
                    {
                        curIteration = curIteration + 1;
                        System.Data.DataRow newRow = data.NewRow();

                        foreach (DataColumn dc in dtSource.Columns)
                        {
                            try
                            {
                                // SQL Server datetime cannot hold dates before 1753-01-01, so such
                                // source dates are written as NULL.
                                if (dc.DataType.FullName.Equals("System.DateTime"))
                                {
                                    if ((dr[dc].ToString().Trim() != "") && (Convert.ToDateTime(dr[dc]) < new DateTime(1753, 01, 01)))
                                    {
                                        newRow[dc.ColumnName] = System.DBNull.Value;
                                        continue;
                                    }
                                }
                                // Destination GUID columns receive source numbers turned into
                                // GUIDs by gf_NumbertoGUID: 17 becomes
                                // {00000011-0000-0000-0000-000000000000}.
                                if ((data.Columns[dc.ColumnName].DataType.FullName.Equals("System.Guid")))
                                {

                                    // submitted_by becomes the empty GUID when its text is not a
                                    // whole number.
                                    if (dc.ColumnName == "submitted_by")
                                    {
                                        long lSubmitID;
                                        try
                                        {
                                            if (long.TryParse(dr[dc].ToString(), out lSubmitID))
                                            {
                                                newRow[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                            }
                                            else
                                            {
                                                newRow[dc.ColumnName] = System.Guid.Empty;
                                            }
                                        }
                                        catch (Exception)
                                        {
                                            newRow[dc.ColumnName] = System.Guid.Empty;
                                        }
                                        continue;
                                    }
                                    // String source columns skip the numeric conversion, except
                                    // payment_terms, which is converted even from text.
                                    if (!dc.DataType.FullName.Equals("System.String") || (dc.ColumnName == "payment_terms"))
                                    {
                                        // On invoice, payment_terms drops any decimal part:
                                        // "30.00" gives 30, stored as
                                        // {0000001E-0000-0000-0000-000000000000}; an empty value
                                        // leaves the column NULL.
                                        if ((dc.ColumnName == "payment_terms") && (strTable == "invoice"))
                                        {
                                            string strPayTerms;
                                            strPayTerms = dr[dc].ToString().Split(".".ToCharArray())[0];
                                            if (strPayTerms != "")
                                            {
                                                strPayTerms = int.Parse(strPayTerms).ToString();
                                                newRow[dc.ColumnName] = gf_NumbertoGUID(long.Parse(strPayTerms));
                                            }
                                            continue;
                                        }
                                        // A zero or negative value in the destination's primary
                                        // key column sets hasIdentityCol, which suppresses the
                                        // message box if that row's insert fails; the error is
                                        // still logged.
                                        if (dr[dc].ToString().Trim() != "")
                                        {
                                            if (long.Parse(dr[dc].ToString()) <= 0)
                                            {
                                                int iValue = (int)dr[dc];

                                                string sKey = GetprimaryKey(strTable, cnDestination);
                                                if (dc.Caption == sKey)
                                                {
                                                    hasIdentityCol = true;
                                                }
                                            }
                                        }
                                        // Positive numbers become GUIDs; zero and negatives stay
                                        // NULL, except that in the listed tables 0 becomes
                                        // {00000000-0000-0000-0000-000000000000}.
                                        if ((dr[dc].ToString().Trim() != "") && (long.Parse(dr[dc].ToString()) > 0))
                                        {
                                            newRow[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                        }
                                        else if (ls_TableName == "tmp_user_document_project_folder_filtered" || ls_TableName == "tmp_user_document_project_folder_tree" ||
                                            ls_TableName == "invoice_lineitems" || ls_TableName == "temp_user_document_project_folder_filtered" ||
                                            ls_TableName == "temp_user_document_project_folder_tree" || ls_TableName == "project_custom_field")
                                        {
                                            if ((dr[dc].ToString().Trim() != "") && (long.Parse(dr[dc].ToString()) >= 0))
                                            {
                                                newRow[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                            }
                                        }
                                        // The numeric trans_id is also kept as trans_no on
                                        // transaction_table, so the old number survives the switch
                                        // to GUID ids.
                                        if (strTable == "transaction_table" && dc.ColumnName == "trans_id" && !string.IsNullOrEmpty(dr[dc].ToString()))
                                        {
                                            newRow["trans_no"] = int.Parse(dr[dc].ToString());
                                        }
                                        continue;
                                    }

                                }

                                // Binary columns are copied only for ol_client, matched without
                                // case; in every other table they stay NULL.
                                if (dc.DataType.FullName.Equals("System.Byte[]"))
                                {
                                    if (ls_TableName.Equals("ol_Client", StringComparison.OrdinalIgnoreCase))
                                    {
                                        newRow[dc.ColumnName] = dr[dc];
                                        continue;
                                    }
                                    else
                                    {
                                        continue; // these fields not used in 2.0
                                    }
                                }
                                // Infinity and NaN values are not copied, leaving the column NULL;
                                // empty decimals are skipped the same way.
                                if (dr[dc].ToString() == "Infinity" || dr[dc].ToString().ToUpper() == "NAN")
                                {
                                    continue;
                                }
                                if ((dc.DataType.FullName.Equals("System.Decimal")) && (dr[dc].ToString().Trim() == ""))
                                {
                                    continue;
                                }

                                //Update the Image column to change checkbox to true
                                if (ls_TableName == "contact" && dc.Caption == "clc_flag_billing")
                                {
                                    // Billing flags stored as image URLs become colour names:
                                    // checked yellow, unchecked white, red flag red, green flag
                                    // green. A value matching none of these leaves the column
                                    // NULL, since this branch never copies the raw value.
                                    if (dr[dc].ToString().Contains("media:///checkbox_checked.gif"))
                                    {
                                        newRow[dc.ColumnName] = dr[dc].ToString().Replace("media:///checkbox_checked.gif", "yellow");
                                    }
                                    if (dr[dc].ToString().Contains("media:///checkbox_unchecked.gif"))
                                    {
                                        newRow[dc.ColumnName] = dr[dc].ToString().Replace("media:///checkbox_unchecked.gif", "white");
                                    }
                                    if (dr[dc].ToString().Contains("media:///bill_flag_red.gif"))
                                    {
                                        newRow[dc.ColumnName] = dr[dc].ToString().Replace("media:///bill_flag_red.gif", "red");
                                    }
                                    if (dr[dc].ToString().Contains("media:///bill_flag_green.gif"))
                                    {
                                        newRow[dc.ColumnName] = dr[dc].ToString().Replace("media:///bill_flag_green.gif", "green");
                                    }
                                }
                                else
                                {
                                    if (ls_TableName == "time_expense")
                                    {
                                        if ((dc.Caption == "completion_image") || (dc.Caption == "clc_completion_image"))
                                        {
                                            newRow[dc.ColumnName] = dr[dc].ToString().Replace("media:///", "../AO_Images/"); 
                                            continue;
                                        }
                                    }

                                    newRow[dc.ColumnName]=dr[dc];
                                }
                                if (strTable == "transaction_table" && dc.ColumnName == "trans_id" && !string.IsNullOrEmpty(dr[dc].ToString()))
                                {
                                    newRow["trans_no"] = int.Parse(dr[dc].ToString());
                                }
                                
                            }
                            catch (Exception e)
                            {
                                System.Windows.Forms.MessageBox.Show(e.Message);
                            }

                        }
                        try
                        {
                            // Inserting and accepting one row at a time keeps at most one pending
                            // row in data, so a rejected insert discards only that row.
                            data.Rows.Add(newRow);
                            dataAdapter.Update(data);
                            data.AcceptChanges();
                        }
                        catch (Exception e)
                        {
                            // Failures on invoice_lineitems and pref_document_type are neither
                            // shown nor logged; other tables log every failure and show it unless
                            // the row had a non-positive primary key.
                            if (ls_TableName != "invoice_lineitems" &&  ls_TableName !="pref_document_type" )
                            {
                                if (!hasIdentityCol)
                                {
                                    System.Windows.Forms.MessageBox.Show(e.Message);
                                }
                                this.Errfile.WriteLine("Error occured : " + e.Message);
                            }

                            data.RejectChanges();
                            hasIdentityCol = false;
                        }

                        try
                        {
                            // Cancel is polled after each row; a cancelled table returns false, so
                            // StartConversion stops with that table partly copied.
                            if (gb_cancelpressed)
                            {
                                return false;
                            }
                            this.objProgress.lblTableName.Text = "Upgrading Table " + ls_TableName + " (" + nIndex + " of " + totalTables + ")";
                            this.objProgress.txtProg.Text = curIteration + "/" + rows;
                            this.objProgress.progTables.Value = nIndex;
                            this.objProgress.progRecords.Value = curIteration;
                            Application.DoEvents();
                        }
                        catch (Exception e)
                        {
                            System.Windows.Forms.MessageBox.Show(e.StackTrace +"\n\r" + e.Message);
                            this.Errfile.WriteLine("Error occured : " + e.Message);
                        }
                    }
                    iCurPage = (short)(iCurPage + 1);
                    startRow = startRow + iPageSize;

                } //end of for loop 2nd
                objProgress.progRecords.Value = 0;
                Errfile.WriteLine("Sucessfully Converted Table : " + ls_TableName);

                return true;
            }
            catch (Exception e)
            {
                this.Errfile.WriteLine("Error occured : " + e.Message);
                System.Windows.Forms.MessageBox.Show(e.Message + "\n\r" + e.StackTrace);
                return false;
            }
        }
        #endregion

        #region Transfer From 2012

        private bool fnTransferTableNET(string ls_TableName, int nIndex, int totalTables)
        {
            // Copies one table from a 2012-format SQL Server source, passing values through
            // unchanged apart from pre-1753 dates and the numeric-to-GUID conversion of
            // submitted_by. Paging, one-row-at-a-time inserts, error handling and cancel polling
            // follow fnTransferTable.
            try
            {
                string strSQL = "SELECT * FROM [" + ls_TableName + "]";
                
                // Condition to handled for report to prevent da update error for primary key duplication. Becuase for custom reports there is no such report as there are
                // 3 different already available
                if (ls_TableName == "report")
                {
                    // Only custom report rows, isCustom 1 or 3, are copied; system reports are
                    // reloaded from the master file during the updates.
                    strSQL += " WHERE isCustom = 1 OR isCustom = 3;";
                }
                System.Data.DataTable dtSource = null;

                System.Data.DataTable data = new System.Data.DataTable();
                OleDbDataAdapter dataAdapter = null;
                OleDbCommandBuilder builder = null;

                string strTable;

                if (ls_TableName == "transaction" || ls_TableName == "user")
                {
                    strTable = ls_TableName + "_table";
                }
                else
                {
                    strTable = ls_TableName;
                }

                this.Errfile.WriteLine("Start Converting Table : " + ls_TableName);

                dataAdapter = new OleDbDataAdapter("SELECT * FROM [" + strTable + "] WHERE 1=2;", cnDestination);
                dataAdapter.Fill(data);
                builder = new OleDbCommandBuilder(dataAdapter);

                bool hasIdentityCol = false;
                builder.ConflictOption = ConflictOption.OverwriteChanges;

                double rows = 0;
                string strCountSQL = "SELECT COUNT(*) FROM [" + ls_TableName + "] ;";
                OleDbCommand cmdTest = new OleDbCommand(strCountSQL, cnSource);

                if (cmdTest.Connection.State == System.Data.ConnectionState.Closed)
                {
                    cmdTest.Connection.Open();
                }
                try
                {
                    rows = System.Convert.ToDouble(cmdTest.ExecuteScalar());
                }
                catch (Exception e2)
                {
                    // A timed-out COUNT is retried once with a 500 second timeout; any other error
                    // leaves rows at 0, so the table is treated as empty and reported as
                    // converted.
                    if (e2.Message.ToUpper() == "QUERY TIMEOUT EXPIRED")
                    {
                        cmdTest.CommandTimeout = 500;
                        rows = System.Convert.ToDouble(cmdTest.ExecuteScalar());
                    }
                
                }

                int iPageSize;
                if (rows > 50000)
                {
                    iPageSize = 50000;
                }
                else
                {
                    iPageSize = (int)rows;

                }
                int curIteration = 0;
                short iCurPage = 0;

                for (int startRow = 0; startRow < rows; )
                {
                    dtSource = gf_GetDataTable(cnSource, strSQL, iCurPage, iPageSize, 500000, false);

                    this.objProgress.progRecords.Maximum = (int)rows;
                    foreach (System.Data.DataRow dr in dtSource.Rows)
                    {
                        curIteration = curIteration + 1;
                        System.Data.DataRow newRow = data.NewRow();

                        foreach (DataColumn dc in dtSource.Columns)
                        {
                            try
                            {
                                if (dc.DataType.FullName.Equals("System.DateTime"))
                                {
                                    if ((dr[dc].ToString().Trim() != "") && (Convert.ToDateTime(dr[dc]) < new DateTime(1753, 01, 01)))
                                    {
                                        newRow[dc.ColumnName] = System.DBNull.Value;
                                        continue;
                                    }
                                }
                                // Only submitted_by is converted when a numeric source feeds a
                                // GUID column; any other mismatched column falls through to the
                                // direct assignment below.
                                if ((data.Columns[dc.ColumnName].DataType.FullName.Equals("System.Guid")) && (dtSource.Columns[dc.ColumnName].DataType.FullName !="System.Guid"))
                                {

                                    if (dc.ColumnName == "submitted_by")
                                    {
                                        long lSubmitID;
                                        try
                                        {
                                            if (long.TryParse(dr[dc].ToString(), out lSubmitID))
                                            {
                                                newRow[dc.ColumnName] = gf_NumbertoGUID(long.Parse(dr[dc].ToString()));
                                            }
                                            else
                                            {
                                                newRow[dc.ColumnName] = System.Guid.Empty;
                                            }
                                        }
                                        catch (Exception)
                                        {
                                            newRow[dc.ColumnName] = System.Guid.Empty;
                                        }
                                        continue;
                                    }
                                }

                                newRow[dc.ColumnName] = dr[dc];
                                
                            }
                            catch (Exception e)
                            {
                                System.Windows.Forms.MessageBox.Show(e.Message);
                            }

                        }
                        try
                        {
                            data.Rows.Add(newRow);
                            dataAdapter.Update(data);
                            data.AcceptChanges();
                        }
                        catch (Exception e)
                        {
                            if (ls_TableName != "invoice_lineitems" && ls_TableName != "pref_document_type")
                            {
                                if (!hasIdentityCol)
                                {
                                    System.Windows.Forms.MessageBox.Show(e.Message);
                                }
                                this.Errfile.WriteLine("Error occured : " + e.Message);
                            }

                            data.RejectChanges();
                            hasIdentityCol = false;
                        }

                        try
                        {
                            // Cancel polling and progress updates match fnTransferTable;
                            // progTables takes the table's list position.
                            if (gb_cancelpressed)
                            {
                                return false;
                            }
                            this.objProgress.lblTableName.Text = "Upgrading Table " + ls_TableName + " (" + nIndex + " of " + totalTables + ")";
                            this.objProgress.txtProg.Text = curIteration + "/" + rows;
                            this.objProgress.progTables.Value = nIndex;
                            this.objProgress.progRecords.Value = curIteration;
                            Application.DoEvents();
                        }
                        catch (Exception e)
                        {
                            System.Windows.Forms.MessageBox.Show(e.StackTrace + "\n\r" + e.Message);
                            this.Errfile.WriteLine("Error occured : " + e.Message);
                        }
                    }
                    iCurPage = (short)(iCurPage + 1);
                    startRow = startRow + iPageSize;

                } //end of for loop 2nd
                objProgress.progRecords.Value = 0;
                Errfile.WriteLine("Sucessfully Converted Table : " + ls_TableName);

                return true;
            }
            catch (Exception e)
            {
                this.Errfile.WriteLine("Error occured : " + e.Message);
                System.Windows.Forms.MessageBox.Show(e.Message + "\n\r" + e.StackTrace);
                return false;
            }
        }
        #endregion

        #region Transfer From 2012

        private bool fnTransferTableNETNew(string ls_TableName, int nIndex, int totalTables)  
        { 
            // Copies one table from a 2013-or-later source in bulk. It loads the whole destination
            // table with its key, adds any columns the destination expects to each source page,
            // deletes destination rows whose key also appears in the page, then inserts the page
            // in one Update. OnRowUpdated advances progress per row and turns a confirmed cancel
            // into an exception that this method maps to false.
            try
            {
                String _pk = "";

                string strSQL = "SELECT * FROM [" + ls_TableName + "]";

                // progTables advances by one on every call rather than taking nIndex.
                objProgress.progTables.Value = objProgress.progTables.Value + 1;

                objProgress.progRecords.Value = 0;
                // Condition to handled for report to prevent da update error for primary key duplication. Becuase for custom reports there is no such report as there are
                // 3 different already available
                if (ls_TableName == "report")
                {
                    strSQL += " WHERE isCustom = 1 OR isCustom = 3;";
                }
                System.Data.DataTable dtSource = null;

                System.Data.DataTable data = new System.Data.DataTable();
                System.Data.DataTable dtDestination = new System.Data.DataTable();
                OleDbDataAdapter dataAdapter = null;
                OleDbCommandBuilder builder = null;
                OleDbDataAdapter destinationAdapter = null; 
                string strTable;

                short iCurPage;

                strTable = ls_TableName;
              

                // The whole destination table is loaded; AddWithKey brings the primary key so _pk
                // can be read. Only the first key column is used, and a table without a key leaves
                // _pk empty.
                destinationAdapter = new OleDbDataAdapter(
                 "SELECT * FROM [" + strTable + "];", cnDestination);

                destinationAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                destinationAdapter.Fill(dtDestination);
                if (dtDestination.PrimaryKey.Length > 0)
                {
                    _pk = dtDestination.PrimaryKey[0].ColumnName;
                }

                this.Errfile.WriteLine("Start Converting Table : " + ls_TableName);

                dataAdapter = new OleDbDataAdapter("SELECT * FROM [" + strTable + "] WHERE 1=2;", cnDestination);
                dataAdapter.Fill(data);
                builder = new OleDbCommandBuilder(dataAdapter);
                // This second builder gives destinationAdapter the DELETE command used when
                // overlapping destination rows are removed.
                new OleDbCommandBuilder(destinationAdapter);

                bool hasIdentityCol = false;
                builder.ConflictOption = ConflictOption.OverwriteChanges;


                // The handler is attached to a new adapter on every call, so it fires once per row
                // of this table's Update.
                dataAdapter.RowUpdated += new OleDbRowUpdatedEventHandler(OnRowUpdated);


                double rows = 0;
                string strCountSQL = "SELECT COUNT(*) FROM [" + ls_TableName + "] ;";
                OleDbCommand cmdTest = new OleDbCommand(strCountSQL, cnSource);

                if (cmdTest.Connection.State == System.Data.ConnectionState.Closed)
                {
                    cmdTest.Connection.Open();
                }
                try
                {
                    rows = System.Convert.ToDouble(cmdTest.ExecuteScalar());
                }
                catch (Exception e2)
                {
                    if (e2.Message.ToUpper() == "QUERY TIMEOUT EXPIRED")
                    {
                        cmdTest.CommandTimeout = 500;
                        rows = System.Convert.ToDouble(cmdTest.ExecuteScalar());
                    }

                }

                int iPageSize;
                if (rows > 50000)
                {
                    iPageSize = 50000;
                }
                else
                {
                    iPageSize = (int)rows;

                }
                iCurPage = 0;
                int startRow = 0;

                while (startRow < rows)
                {
                    dtSource = gf_GetDataTable(cnSource, strSQL, iCurPage, iPageSize, 500000, false);


                    // Converting the source schema to destination 
                    
                    if ( (strTable.ToUpper() == "USER_SYNC_OPTIONS") && !(dtSource.Columns.Contains("flag_auto_sync_emails")))
                    {
                            dtSource.Columns.Add("flag_auto_sync_emails", System.Type.GetType("System.Int32"));
                    }

                    if (strTable.ToUpper() == "REPORT")
                    {
                        if (!(dtSource.Columns.Contains("mreports_param10")))
                        {
                            dtSource.Columns.Add("mreports_param10", System.Type.GetType("System.String"));
                        }

                        if (!(dtSource.Columns.Contains("mreports_param11")))
                        {
                            dtSource.Columns.Add("mreports_param11", System.Type.GetType("System.String"));
                        }

                        if (!(dtSource.Columns.Contains("mreports_param12")))
                        {
                            dtSource.Columns.Add("mreports_param12", System.Type.GetType("System.String"));
                        }

                        if (!(dtSource.Columns.Contains("SPExeCommand")))
                        {
                            dtSource.Columns.Add("SPExeCommand", System.Type.GetType("System.String"));
                        }
                    }

                    if ((strTable.ToUpper() == "INVOICE_OPTIONS") && !(dtSource.Columns.Contains("Flag_Show_Task")))
                    {
                        dtSource.Columns.Add("Flag_Show_Task", System.Type.GetType("System.Int32"));
                    }

                    if (strTable.ToUpper() == "PROJECT_BILL")
                    {
                        if (!dtSource.Columns.Contains("Flag_Show_Task"))
                        {
                            dtSource.Columns.Add("Flag_Show_Task", System.Type.GetType("System.Int32"));
                        }

                        if (!dtSource.Columns.Contains("Flag_Show_Detailed_Draft"))
                        {
                            dtSource.Columns.Add("Flag_Show_Detailed_Draft", System.Type.GetType("System.Int32"));
                        }

                    }

                    if (strTable.ToUpper() == "TRANSACTION_TABLE")
                    {
                       
                        if (!dtSource.Columns.Contains("transfer_trans_id"))
                        {
                            dtSource.Columns.Add("transfer_trans_id", System.Type.GetType("System.Guid"));
                        }

                        if (!(dtSource.Columns.Contains("reference_no")))
                        {
                            dtSource.Columns.Add("reference_no", System.Type.GetType("System.String"));
                        }
                    }

                    if (strTable.ToUpper() == "PROJECT_PHASE")
                    {
                        if (!(dtSource.Columns.Contains("start_date")))
                        {
                            dtSource.Columns.Add("start_date", System.Type.GetType("System.DateTime"));
                        }

                        if (!(dtSource.Columns.Contains("end_date")))
                        {
                            dtSource.Columns.Add("end_date", System.Type.GetType("System.DateTime"));
                        }
                    }

                    if (strTable.ToUpper() == "OL_CLIENT")
                    {
                        if (!dtSource.Columns.Contains("report_header_Path"))
                        {
                            dtSource.Columns.Add("report_header_Path", System.Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("report_footer_Path"))
                        {
                            dtSource.Columns.Add("report_footer_Path", System.Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("invoice_header_Path"))
                        {
                            dtSource.Columns.Add("invoice_header_Path", System.Type.GetType("System.String"));
                        }
                        if (!dtSource.Columns.Contains("invoice_footer_Path"))
                        {
                            dtSource.Columns.Add("invoice_footer_Path", System.Type.GetType("System.String"));
                        }
                    }

                    if ((strTable.ToUpper() == "CHARTFILTERS") && !(dtSource.Columns.Contains("leaderFilter")))
                    {
                        dtSource.Columns.Add("leaderFilter", System.Type.GetType("System.String"));
                    }

                    if ((strTable.ToUpper() == "SUBMITTAL") && !(dtSource.Columns.Contains("received_date")))
                    {
                        dtSource.Columns.Add("received_date", System.Type.GetType("System.DateTime"));
                    }

                    if ((strTable.ToUpper() == "INVOICE") && !(dtSource.Columns.Contains("flag_DetailedDraft")))
                    {
                        dtSource.Columns.Add("flag_DetailedDraft", System.Type.GetType("System.Int32"));
                    }

                    // remove the destination rows that are present in the source
                    if (dtDestination.Rows.Count > 0)
                    {
                        // Pairs every destination row with every source row and keeps destination
                        // rows whose _pk GUID matches, so N destination and M source rows take N ×
                        // M comparisons. Field<Guid> requires the key to be a non-null GUID in
                        // both tables; otherwise it throws and the outer catch returns false.
                        var commonRows = from dr1 in dtDestination.AsEnumerable()
                                         from dr2 in dtSource.AsEnumerable()
                                         select new
                                         {
                                             dr1,
                                             dr2
                                         } into a where a.dr1.Field<System.Guid>(_pk)
                                                        == a.dr2.Field<System.Guid>(_pk) select a.dr1;

                        // Deletions are pushed to the destination before the insert, so copying a
                        // table again replaces the earlier copy of each row instead of failing on
                        // a duplicate key.
                        commonRows.ToList().ForEach(a => a.Delete());

                        destinationAdapter.Update(dtDestination);
                        dtDestination.AcceptChanges();
                    }

                    // Copy keeps the rows Unchanged; SetAdded below marks every row so Update
                    // sends an INSERT for each.
                    data = dtSource.Copy();

                    this.objProgress.lblTableName.Text = "Upgrading Table " + ls_TableName + " (" + nIndex + " of " + totalTables +")";


                    this.objProgress.progRecords.Maximum = (int)rows;
                    data.AsEnumerable().ToList().ForEach(r => r.SetAdded());

                    try
                    {
                        // All rows of the page go in one Update, with RowUpdated firing once per
                        // row.
                        dataAdapter.Update(data);
                        data.AcceptChanges();
                        data.Clear();
                        System.Windows.Forms.Application.DoEvents();
                    }
                    catch (Exception e)
                    {
                        // The message text is the only link to CancelException here; changing the
                        // text thrown in OnRowUpdated breaks this check.
                        if (e.Message == "Cancel Pressed")
                        {
                            data.RejectChanges();
                            Errfile.WriteLine("Cancel was pressed by the user.");
                            return false;
                        }
                        // Other failures reject the rest of the page; rows sent before the failing
                        // one stay in the destination.
                        if (ls_TableName != "invoice_lineitems" && ls_TableName != "pref_document_type")
                        {
                            if (!hasIdentityCol)
                            {
                                System.Windows.Forms.MessageBox.Show(e.Message);
                            }
                            this.Errfile.WriteLine("Error occured : " + e.Message);
                        }

                        data.RejectChanges();
                        hasIdentityCol = false;
                    }
                    
                    iCurPage = (short)(iCurPage + 1);
                    startRow = startRow + iPageSize;

                } //end of while loop
                objProgress.progRecords.Value = 0;
                Errfile.WriteLine("Sucessfully Converted Table : " + ls_TableName);

                return true;
            }
            catch (Exception e)
            {
                this.Errfile.WriteLine("Error occured : " + e.Message);
                System.Windows.Forms.MessageBox.Show(e.Message + "\n\r" + e.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// Runs after each row that Update sends, advancing the record bar and its text. When
        /// gb_cancelpressed is set it asks for confirmation: Yes throws CancelException out of
        /// Update into fnTransferTableNETNew, No clears the flag and the copy continues.
        /// </summary>
        protected void OnRowUpdated(object sender, OleDbRowUpdatedEventArgs args)
        {
            objProgress.progRecords.Value = objProgress.progRecords.Value + 1;
            objProgress.txtProg.Text = objProgress.progRecords.Value.ToString() + "/" + objProgress.progRecords.Maximum.ToString();
            if (gb_cancelpressed)
            {

                if ((MessageBox.Show("Are you sure, you want to cancel?", gs_ProductName,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)) == System.Windows.Forms.DialogResult.Yes)
                {
                    throw new CancelException("Cancel Pressed");
                }
                else
                {
                    gb_cancelpressed = false;
                }


            }
            Application.DoEvents();
        }

        #endregion

        #endregion

        #region Accounting helpers functions
        /// <summary>
        /// Function gets the Data Table of the particular query ..
        /// </summary>
        /// <param name="pcnGlobal"></param>
        /// <param name="SQL"></param>
        /// <param name="pCurrentPage"></param>
        /// <returns></returns>

        public System.Data.DataTable gf_GetDataTable(System.Data.OleDb.OleDbConnection pcnGlobal, string SQL, short pCurrentPage, int pPageSize, int maxRecords, bool GetAllRows)
        {

            // The start row is pCurrentPage × pPageSize, so page 2 of size 50000 starts at row
            // 100000. With GetAllRows true it fills from row 0 up to maxRecords and ignores the
            // page. Any Fill error returns null.
            OleDbDataAdapter myDataAdapter = new OleDbDataAdapter(SQL, pcnGlobal);
            DataSet myDataSet = new DataSet();
            System.Data.DataTable myDataTable = new System.Data.DataTable();


            //
            // calculate the first row
            int startRow = 0;
            startRow = pCurrentPage * pPageSize;

            try
            {
                // check to see if we want all the rows in one page (usefull
                // for reports)
                if (GetAllRows == true)
                {
                    myDataAdapter.Fill(myDataSet, 0, maxRecords, "TC");
                    myDataTable = myDataSet.Tables["TC"];
                    return myDataTable;
                }

                myDataAdapter.Fill(myDataSet, startRow, pPageSize, "TC");
                myDataTable = myDataSet.Tables["TC"];
                return myDataTable;
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                myDataTable.Dispose();
                myDataSet.Dispose();
                myDataAdapter.Dispose();

            }
        }

        /// <summary>
        /// Returns the primaryKey of table provided in argument
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="cnDestination"></param>
        /// <returns></returns>
        public string GetprimaryKey(string tableName, OleDbConnection cnDestination)
        {
            // Calls the sp_pkeys system procedure, which returns one row per key column with the
            // column name at ordinal 3. The loop keeps the last row, so for a composite key the
            // last returned column wins; a table without a key returns "".
            string primaryKeyName = "";

            OleDbCommand cmd = new OleDbCommand("sp_pkeys", cnDestination);
            try
            {
                cmd.CommandType = CommandType.StoredProcedure;
                // AddWithValue first stores the enum as the value; assigning Value replaces it
                // with the table name.
                cmd.Parameters.AddWithValue("@table_name", SqlDbType.NVarChar).Value = tableName;
                OleDbDataReader reader = cmd.ExecuteReader();
                while (reader.Read())
                {
                    primaryKeyName = reader[3].ToString();
                }
                reader.Close();

            }
            finally
            {
                if (cmd != null)
                    cmd.Dispose();
            }
            return primaryKeyName;
        }
        /// <summary>
        /// Function for convert a simple number to GUID format..
        /// </summary>
        /// <param name="lNumber"></param>
        /// <returns></returns>
        public string gf_NumbertoGUID(long lNumber)
        {
            // Formats the number in upper-case hex, left-pads it with zeros to eight digits and
            // places it in the first group of a braced GUID. Example: 255 gives FF, padded to
            // 000000FF, returning {000000FF-0000-0000-0000-000000000000}. More than eight hex
            // digits, including any negative value, which prints as sixteen, make Remove throw.
            string sGuidSuffix = "-0000-0000-0000-000000000000}";
            string sNumberString = lNumber.ToString("X");
            sNumberString = ("00000000").Remove(0, sNumberString.Length) + sNumberString;
            //Return the guid
            return "{" + sNumberString + sGuidSuffix;
        }
        #endregion

    }

    /// <summary>
    /// Thrown from OnRowUpdated to abort a bulk Update; fnTransferTableNETNew recognises it by its
    /// message text rather than by its type.
    /// </summary>
    public class CancelException : Exception
    {
        /// <summary>
        /// Keeps its own copy of the message for ToString, which prefixes it with a fixed label.
        /// </summary>
        private string message;

        public CancelException(string message)
            : base(message)
        {
            this.message = message;
        }

        public override string ToString()
        {
            return "MyExceptionType: " + message;
        }
    }
}
