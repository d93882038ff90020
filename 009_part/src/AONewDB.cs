/*
 * Builds a new SQL Server database for the application from the public fields at the end of the
 * class. gf_CreateDatabase fixes the order: create the empty database, add two logins with users
 * in db_owner, run a table script batch by batch, then copy master records from a local
 * Access-format file read through the ACE OLE DB provider. Creating the database and every script
 * batch must succeed before records are imported, while errors from account creation are ignored.
 * Failure is reported as a false return with the exception text in the ref ErrMessage string.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.IO;
using System.Data.Odbc;


/// <summary>
/// Set the public fields before calling gf_CreateDatabase, since every step reads them rather than
/// taking parameters.
/// </summary>
public class AONewDB
{
    #region Methods

    /// <summary>
    /// To create the database, the SQL accounts, all tables and insert master records
    /// </summary>
    /// <param name="ErrMessage"></param>
    /// <returns></returns>
    public bool gf_CreateDatabase(ref string ErrMessage)
    {
        string ls_ConnStrAO = "";
        ls_ConnStrAO = "";


        // The database must exist first, because the connection strings built below name it and
        // would fail to open without it.
        if (CreateInstanceDb(ref ErrMessage))
        {
            // With SQL authentication the user name and password go into the string; with Windows
            // authentication SSPI is used and both are ignored.
            if (!gb_WindowsAuthentication)
            {
                ls_ConnStrAO = "User ID=" + gs_UserName + ";Pwd=" + gs_Password + ";Data Source=" + gs_ServerName + ";database=" + gs_DatabaseName + ";Persist Security Info=False;";
            }
            else
            {
                ls_ConnStrAO = "Server=" + gs_ServerName + ";DataBase=" + gs_DatabaseName + ";Integrated Security=SSPI;";
            }
            // Nothing is returned here, and any failure inside is swallowed, so setup carries on
            // to table creation whatever happened to the accounts.
            gf_CreateSQLAccounts(ls_ConnStrAO);

            //create tables
            if (gf_CreateTables(gs_ScriptPath, ls_ConnStrAO, ref ErrMessage))
            {
                //insert master records
                if (!fp_importMasterRecords(ls_ConnStrAO, ref ErrMessage))
                    return false;
            }
            else
            {
                return false;
            }
        }
        else
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Runs six statements on one connection to the new database: login, then user, then db_owner
    /// membership, for each of two accounts.
    /// </summary>
    private void gf_CreateSQLAccounts(string ls_ConnString)
    {
        string ls_SQL = null;

        SqlConnection objConnection = new SqlConnection(ls_ConnString);
        try
        {
            objConnection.Open();

            ls_SQL = "CREATE LOGIN [AOEOSQL] WITH PASSWORD=N'<AOEOSQL_PASSWORD>', ";
            ls_SQL += "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF ";
            SqlCommand objCmd = new SqlCommand(ls_SQL, objConnection);
            // Each statement goes through fp_ByPassError, so a statement that fails, for example
            // because the login already exists, does not stop the ones after it.
            fp_ByPassError(objConnection, ls_SQL);

            ls_SQL = "CREATE USER [AOEOSQL] FOR LOGIN [AOEOSQL] ";
            objCmd = new SqlCommand(ls_SQL, objConnection);
            fp_ByPassError(objConnection, ls_SQL);

            // sp_addrolemember acts on the current database, which is the new one named in the
            // connection string, and needs the user created just above.
            ls_SQL = "EXEC sp_addrolemember N'db_owner', N'AOEOSQL'";
            objCmd = new SqlCommand(ls_SQL, objConnection);
            fp_ByPassError(objConnection, ls_SQL);

            //guest user level
            ls_SQL = "CREATE LOGIN [AOEOGuest] WITH PASSWORD=N'<AOEOGUEST_PASSWORD>', ";
            ls_SQL += "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF ";
            objCmd = new SqlCommand(ls_SQL, objConnection);
            fp_ByPassError(objConnection, ls_SQL);

            ls_SQL = "CREATE USER [AOEOGuest] FOR LOGIN [AOEOGuest] ";
            objCmd = new SqlCommand(ls_SQL, objConnection);
            fp_ByPassError(objConnection, ls_SQL);

            ls_SQL = "EXEC sp_addrolemember N'db_owner', N'AOEOGuest'";
            objCmd = new SqlCommand(ls_SQL, objConnection);
            fp_ByPassError(objConnection, ls_SQL);

            objConnection.Close();
        }
        catch (Exception ex)
        {
            // Reached mainly when the connection cannot be opened; the connection is closed if
            // needed and nothing is reported to the caller.
            if (objConnection.State == ConnectionState.Open)
                objConnection.Close();
        }
    }

    /// <summary>
    /// Runs one statement through gf_ExecuteQuery and discards any exception it throws.
    /// </summary>
    private void fp_ByPassError(SqlConnection objConnection, string sSQL)
    {
        try
        {
            gf_ExecuteQuery(objConnection, sSQL);
        }
        catch (Exception ex)
        {
        }
    }

    /// <summary>
    /// Reads the names of the tables to copy from the local cdbTables table, column MasterTables,
    /// then copies each one row for row into the SQL Server table of the same name.
    /// </summary>
    private bool fp_importMasterRecords(string pConnStrAO, ref string ErrMessage)
    {
        try
        {
            DataSet ds = null;
            DataTable dt = null;
            SqlDataAdapter adpt = null;
            SqlCommandBuilder cb = null;

            //AO Connection
            SqlConnection objConnectionAO = new SqlConnection(pConnStrAO);
            SqlCommand objCmdAO = new SqlCommand();
            objCmdAO.Connection = objConnectionAO;
            objConnectionAO.Open();

            //Local Connection
            string ls_ConnStrLocal = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + gs_MasterDBPath;

            //System preferences
            OleDbConnection objConnectionLocal = new OleDbConnection(ls_ConnStrLocal);
            objConnectionLocal.Open();

            string ls_SQL = "SELECT * FROM cdbTables;";
            // gf_GetDataTable returns null on failure, so the Rows access below would throw and
            // the outer catch would report the message.
            DataTable dtTables = gf_GetDataTable(ls_SQL, objConnectionLocal);

            //SQL Server tables
            for (int i = 0; i < dtTables.Rows.Count; i++)
            {
                string ls_Table = "";
                ls_Table = dtTables.Rows[i]["MasterTables"].ToString();
                // During a conversion only the six tables named here are copied. This test is
                // case-sensitive, while the ol_client test below ignores case.
                if (gb_FromConversion)
                    if ((ls_Table != "home_master") && (ls_Table != "chart") && (ls_Table != "chart_categories") && (ls_Table != "chart_series") && (ls_Table != "report") && (ls_Table != "pref_document_type"))
                        continue;

                // ol_client is copied column by column because its columns do not map one to one,
                // for example the header columns chosen by gb_IsAppModeAO.
                if (ls_Table.ToLower() == "ol_client")
                {
                    if (!fp_Import_ol_client(pConnStrAO, ref ErrMessage))
                        return false;
                    else
                        continue;
                }
                else
                {
                    // Brackets quote the table name and any closing bracket in it is doubled, so a
                    // name a]b becomes [a]]b].
                    string ls_QuotedTable = "[" + ls_Table.Replace("]", "]]") + "]";

                    ls_SQL = "SELECT * FROM " + ls_QuotedTable + ";";
                    dt = new DataTable();
                    dt = gf_GetDataTable(ls_SQL, objConnectionLocal);

                    // WHERE 1=2 returns no rows but still gives the SQL table's schema, so the
                    // filled table has its columns and SqlCommandBuilder can generate the INSERT
                    // used by Update.
                    ls_SQL = "SELECT * FROM " + ls_QuotedTable + " WHERE 1=2;";

                    ds = new DataSet();
                    adpt = new SqlDataAdapter(ls_SQL, objConnectionAO);
                    cb = new SqlCommandBuilder(adpt);
                    // Filling with the table name creates ds.Tables[ls_Table], which the loop
                    // below adds rows to.
                    adpt.Fill(ds, ls_Table);

                    for (int j = 0; j <= dt.Rows.Count - 1; j++)
                    {
                        // ItemArray is positional, so the local table's columns must have the same
                        // order and compatible types as the SQL table; Rows.Add throws if the
                        // array holds more values than there are columns.
                        object[] rowValues = dt.Rows[j].ItemArray;
                        ds.Tables[ls_Table].Rows.Add(rowValues);
                        rowValues = null;
                    }

                    // Each added row is sent as an INSERT through the command-builder command.
                    adpt.Update(ds, ls_Table);
                    // Clears the rows before the next table's copy, which uses a new DataSet.
                    ds.Clear();
                }
            }

            objConnectionAO.Close();
            return true;
        }
        catch (Exception ex)
        {
            ErrMessage = ex.Message;
            return false;
        }
    }

    /// <summary>
    /// Fills a new DataTable from an already open OLE DB connection. BeginLoadData suspends
    /// notifications, index upkeep and constraint checks until EndLoadData, and any exception gives
    /// a null result instead of a throw.
    /// </summary>
    private DataTable gf_GetDataTable(string pSQL, OleDbConnection pConn)
    {
        DataTable dtReturnTable = null;
        OleDbDataAdapter oda = null;
        try
        {
            dtReturnTable = new DataTable();
            oda = new OleDbDataAdapter(pSQL, pConn);
            dtReturnTable.BeginLoadData();
            oda.Fill(dtReturnTable);
            dtReturnTable.EndLoadData();
            return dtReturnTable;

        }
        catch (Exception ex)
        {
            return null;
        }
        finally
        {
            oda.Dispose();
        }
    }

    /// <summary>
    /// Does the same as gf_GetDataTable, but on a SqlConnection.
    /// </summary>
    private DataTable gf_GetDataTableNative(string pSQL, SqlConnection pConn)
    {
        DataTable dtReturnTable = null;
        SqlDataAdapter oda = null;
        try
        {
            dtReturnTable = new DataTable();
            oda = new SqlDataAdapter(pSQL, pConn);
            dtReturnTable.BeginLoadData();
            oda.Fill(dtReturnTable);
            dtReturnTable.EndLoadData();
            return dtReturnTable;

        }
        catch (Exception ex)
        {
            return null;
        }
        finally
        {
            oda.Dispose();
        }
    }

    /// <summary>
    /// Reads the whole script file, splits it into batches and runs them in order on one
    /// connection, stopping at the first batch that fails.
    /// </summary>
    public bool gf_CreateTables(string pSQlFilePath, string pConStr, ref string ErrMessage)
    {
        try
        {
            FileStream objfs = new FileStream(pSQlFilePath, FileMode.Open, FileAccess.Read);
            StreamReader objSRead = new StreamReader(objfs);
            objSRead.BaseStream.Seek(0, SeekOrigin.Begin);
            string ls_LoadScript = objSRead.ReadToEnd();
            objSRead.Close();
            objfs.Close();

            // The split is on the literal uppercase text GO wherever it appears, not only on
            // separator lines, and RemoveEmptyEntries drops empty pieces such as the one after a
            // trailing GO.
            string[] separatingStrings = { "GO" };
            string[] strsplit;
            strsplit = ls_LoadScript.Split(separatingStrings, System.StringSplitOptions.RemoveEmptyEntries);

            SqlConnection conn = new SqlConnection(pConStr);
            SqlCommand Cmd = new SqlCommand();
            Cmd.Connection = conn;

            conn.Open();

            for (int startidx = 0; startidx <= strsplit.Length - 1; startidx++)
            {
                if (strsplit[startidx].Length > 0)
                {
                    try
                    {
                        // During a conversion, the batch mentioning [dbo].[event] has
                        // IDENTITY(1,1) removed, so that table is created without an identity
                        // property.
                        if (gb_FromConversion)
                        {
                            if (strsplit[startidx].Contains("[dbo].[event]"))
                                Cmd.CommandText = strsplit[startidx].Replace("IDENTITY(1,1)", "");
                            else
                                Cmd.CommandText = strsplit[startidx];
                        }
                        else
                        {
                            Cmd.CommandText = strsplit[startidx];
                        }

                        // Outside a conversion, batches containing event_temp are skipped; during
                        // a conversion every batch runs.
                        if (!gb_FromConversion)
                        {
                            if (!strsplit[startidx].Contains("event_temp"))
                                Cmd.ExecuteNonQuery();
                        }
                        else
                        {
                            Cmd.ExecuteNonQuery();
                        }
                    }
                    catch (Exception ex)
                    {
                        // Batches that ran before this one stay applied; only the first error
                        // message is returned.
                        ErrMessage = ex.Message;
                        conn.Close();
                        return false;
                    }
                }
            }

            conn.Close();

            return true;
        }
        catch (Exception ex)
        {
            // Catches errors that occur before any batch runs, such as a missing script file or a
            // connection that fails to open.
            ErrMessage = ex.Message;
            return false;
        }
    }

    /// <summary>
    /// To create the database on the server.
    /// </summary>
    /// <param name="ErrMessage"></param>
    /// <returns>True if database was Created</returns>
    private bool CreateInstanceDb(ref string ErrMessage)
    {
        // The connection string names an empty database, so the login connects to its default
        // database to issue CREATE DATABASE.
        string ls_ConnStrSQL = "", ls_CreateDbSQL;

        if (!gb_WindowsAuthentication)
        {
            ls_ConnStrSQL = "User ID=" + gs_UserName + ";Pwd=" + gs_Password + ";Data Source=" + gs_ServerName + ";database=;Persist Security Info=False;";
        }
        else
        {
            ls_ConnStrSQL = "Server=" + gs_ServerName + ";DataBase=;Integrated Security=SSPI;";
        }
        // The name is wrapped in double quotes with any embedded quote doubled, and a null name is
        // treated as empty; for example my"db becomes "my""db".
        ls_CreateDbSQL = "CREATE DATABASE \"" + (gs_DatabaseName ?? "").Replace("\"", "\"\"") + "\";";

        SqlConnection ActiveConnection;
        SqlCommand ActiveCommand;
        ActiveConnection = new SqlConnection(ls_ConnStrSQL);
        ActiveCommand = new SqlCommand(ls_CreateDbSQL, ActiveConnection);

        try
        {
            ActiveConnection.Open();
            ActiveCommand.ExecuteNonQuery();
            ActiveConnection.Close();
            return true;

        }
        catch (SqlException e)
        {
            ErrMessage = e.Message;
            return false;
        }
    }

    /// <summary>
    /// Returns -1 for text that is empty or whitespace without touching the connection. Otherwise
    /// it returns the ExecuteNonQuery count, which is also -1 for statements such as CREATE. The
    /// connection must already be open.
    /// </summary>
    public int gf_ExecuteQuery(SqlConnection pcnGlobal, string pString)
    {
        int liCount = 0;

        liCount = -1;
        if (string.IsNullOrWhiteSpace(pString.Trim()))
            return liCount;

        SqlCommand sqlLocalCmd = new SqlCommand(pString, pcnGlobal);

        liCount = sqlLocalCmd.ExecuteNonQuery();
        sqlLocalCmd = null;

        return liCount;
    }

    /// <summary>
    /// Streams ol_client rows from the local file with a data reader and maps them by name into an
    /// empty copy of the SQL Server ol_client schema. All rows are then inserted with one Update.
    /// </summary>
    public bool fp_Import_ol_client(string pConnStrAO, ref string ErrMessage)
    {
        OleDbConnection pConn = null;
        OleDbDataReader myReader = null;
        OleDbCommand myCommand = null;
        string pConnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + gs_MasterDBPath;
        DataSet olClienDs = new DataSet();

        SqlDataAdapter adapterAO = null;
        try
        {
            //AO Connection
            SqlConnection objConnectionAO = new SqlConnection(pConnStrAO);
            SqlCommand objCmdAO = new SqlCommand();
            objCmdAO.Connection = objConnectionAO;
            objConnectionAO.Open();

            //Access Connection
            pConn = new OleDbConnection(pConnString);
            pConn.Open();

            myCommand = new OleDbCommand("SELECT ol_client.* FROM ol_client;", pConn);
            myReader = myCommand.ExecuteReader();

            // WHERE 1=2 loads only the schema, and the SqlCommandBuilder created from this adapter
            // supplies the INSERT command that Update uses.
            adapterAO = new SqlDataAdapter("SELECT ol_client.* FROM ol_client WHERE 1=2;", objConnectionAO);
            adapterAO.Fill(olClienDs, "ol_client");
            SqlCommandBuilder builderAO = new SqlCommandBuilder(adapterAO);

            while (myReader.Read())
            {

                DataRow r = olClienDs.Tables["ol_client"].NewRow();
                // Prefixing with an empty string turns a DBNull value into an empty string.
                // Columns assigned without it keep DBNull.
                r["phone"] = "" + myReader["phone"];
                r["state"] = "" + myReader["state"];
                r["city"] = "" + myReader["city"];
                r["company_name"] = "" + myReader["company_name"];
                r["address1"] = "" + myReader["address1"];
                r["zip"] = "" + myReader["zip"];
                r["id"] = "" + myReader["id"];
                r["address2"] = "" + myReader["address2"];
                r["email"] = "" + myReader["email"];
                r["ol_client_id"] = "" + myReader["ol_client_id"];
                r["fax"] = "" + myReader["fax"];
                r["url"] = "" + myReader["url"];
                r["home_logo"] = myReader["home_logo"];
                r["country"] = "" + myReader["country"];
                r["license_count"] = myReader["license_count"];
                // gb_IsAppModeAO chooses the source columns for the headers: report_header and
                // invoice_header with eo_version 0, or their _eo versions with eo_version 1.
                if (gb_IsAppModeAO)
                {
                    r["report_header"] = myReader["report_header"];
                    r["invoice_header"] = myReader["invoice_header"];
                    r["eo_version"] = 0;
                }
                else
                {
                    r["report_header"] = myReader["report_header_eo"];
                    r["invoice_header"] = myReader["invoice_header_eo"];
                    r["eo_version"] = 1;
                }

                r["report_footer"] = myReader["report_footer"];
                r["invoice_footer"] = myReader["invoice_footer"];

                r["calcs_run_after_data_load"] = "" + myReader["calcs_run_after_data_load"];
                r["eff_control_hrs"] = myReader["eff_control_hrs"];
                r["eff_threshold"] = myReader["eff_threshold"];
                r["eff_emp_avg_last_wk"] = "" + myReader["eff_emp_avg_last_wk"];
                r["eff_emp_avg_last_yr"] = "" + myReader["eff_emp_avg_last_yr"];
                r["update_version_run"] = "" + myReader["update_version_run"];
                r["update_version_run"] = "" + myReader["update_version_run"];
                r["vl_cache"] = "" + myReader["vl_cache"];
                r["major_version"] = myReader["major_version"];
                r["minor_version"] = myReader["minor_version"];
                r["backup_daily_hour"] = myReader["backup_daily_hour"];
                r["backup_flag_active"] = myReader["backup_flag_active"];
                r["backup_hourly_end_hour"] = myReader["backup_hourly_end_hour"];
                r["backup_hourly_frequency"] = myReader["backup_hourly_frequency"];
                r["backup_hourly_start_hour"] = myReader["backup_hourly_start_hour"];
                r["backup_hourly_weekdays"] = myReader["backup_hourly_weekdays"];
                r["backup_path"] = "" + myReader["backup_path"];
                r["backup_server"] = "" + myReader["backup_server"];
                r["backup_type"] = myReader["backup_type"];
                r["minor_version"] = myReader["minor_version"];
                r["productcode"] = "" + myReader["productcode"];
                r["flag_secure_login"] = myReader["flag_secure_login"];

                olClienDs.Tables["ol_client"].Rows.Add(r);
            }

            myReader.Close();
            // Each row added in the loop is inserted here, after the reader is closed.
            adapterAO.Update(olClienDs.Tables["ol_client"]);
            myCommand.Dispose();
            pConn.Close();
            adapterAO.Dispose();
            builderAO.Dispose();
            return true;
        }
        catch (Exception ex)
        {
            // Any failure while reading or inserting is reported through ErrMessage and gives a
            // false return.
            ErrMessage = ex.Message;
            return false;
        }
    }

    #endregion

    #region Class Variables
    public string gs_ServerName = "";
    public string gs_UserName = "";
    public string gs_DatabaseName = "";
    public string gs_Password = "";

    /// <summary>
    /// When true, the connection strings use SSPI and gs_UserName and gs_Password are ignored.
    /// </summary>
    public bool gb_WindowsAuthentication = true;
    /// <summary>
    /// Path to the table script that gf_CreateDatabase passes to gf_CreateTables.
    /// </summary>
    public string gs_ScriptPath = "";

    /// <summary>
    /// Path of the local Access-format file read through the ACE OLE DB provider for master
    /// records.
    /// </summary>
    public string gs_MasterDBPath = "";
    /// <summary>
    /// When true, the table script runs with its conversion changes and only six master tables are
    /// copied.
    /// </summary>
    public bool gb_FromConversion = false;

    /// <summary>
    /// Chooses which header columns fill ol_client and the eo_version value stored with them.
    /// </summary>
    public bool gb_IsAppModeAO = true;
    #endregion
}
