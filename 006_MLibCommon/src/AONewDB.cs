/*
 * Builds a new SQL Server database and fills it with starting data. First it creates the database
 * on the server, then adds two server logins mapped to database users in db_owner. Next it runs a
 * DDL script split on "GO", and finally copies master rows from an Access file into the new
 * tables. gf_CreateDatabase drives this order, and each step runs only if the previous one
 * returned true, except account creation, whose errors are swallowed. The public fields are the
 * state every step reads, so they must be set before the call; gb_FromConversion narrows both the
 * script and the imported tables.
 */
using System;
using System.Linq;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Data.SqlClient;

namespace _MLibCommon
{
    public class AONewDB
    {
        /// <summary>
        /// Server, database and credentials feed every connection string; user name and password
        /// are used only when gb_WindowsAuthentication is false.
        /// </summary>
        public string gs_ServerName = "";
        public string gs_UserName = "";
        public string gs_DatabaseName = "";
        public string gs_Password = "";
        /// <summary>
        /// When true, connection strings use Integrated Security=SSPI and ignore gs_UserName and
        /// gs_Password.
        /// </summary>
        public bool gb_WindowsAuthentication = true;
        /// <summary>
        /// Path of the script file that gf_CreateTables reads and splits into batches.
        /// </summary>
        public string gs_ScriptPath = "";
        /// <summary>
        /// Access file opened through the ACE OLE DB provider by both import methods; it must hold
        /// the cdbTables list and every table named there.
        /// </summary>
        public string gs_MasterDBPath = "";
        /// <summary>
        /// Selects which Access columns supply report_header and invoice_header for ol_client, and
        /// whether eo_version is written as 0 or 1.
        /// </summary>
        public bool gb_IsAppModeAO = true;

        /// <summary>
        /// When true, the [dbo].[event] batch loses IDENTITY(1,1), batches naming event_temp are
        /// run, and only six listed master tables are imported.
        /// </summary>
        public bool gb_FromConversion = false;

        /// <summary>
        /// Returns false at the first failing step, with ErrMessage set by that step. Returns true
        /// only when database creation, the script and the import all succeed.
        /// </summary>
        public bool gf_CreateDatabase(ref string ErrMessage)
        {
            string lsB_Connstring = "";
            if (CreateInstanceDb(ref ErrMessage))
            {
                // Unlike CreateInstanceDb, this string names the new database, so it can only be
                // opened once the database exists.
                if (!gb_WindowsAuthentication)
                {
                    lsB_Connstring = "User ID=" + gs_UserName + ";Pwd=" + gs_Password + ";Data Source=" + gs_ServerName + ";database=" + gs_DatabaseName + ";Persist Security Info=False;";
                }
                else
                {
                    lsB_Connstring = "Server=" + gs_ServerName + ";DataBase=" + gs_DatabaseName + ";Integrated Security=SSPI;";
                }
                // Returns nothing and discards its own errors, so a failure here never stops the
                // sequence.
                gf_CreateSQLAccounts(lsB_Connstring);

                if (gf_CreateTables(gs_ScriptPath, lsB_Connstring, ref ErrMessage))
                {
                    // Import runs only after every script batch succeeded, because it inserts into
                    // the tables the script creates.
                    if (!fp_importMasterRecords(lsB_Connstring,ref  ErrMessage))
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
        /// Creates two logins, maps each to a user in the current database and adds that user to
        /// db_owner. The order within each account matters: the login must exist before the user,
        /// and the user before the role membership. Each statement goes through fp_ByPassError, so
        /// one failure does not skip the rest.
        /// </summary>
        private void gf_CreateSQLAccounts(string ls_ConnString)
        {
            string ls_Sql = null;

            SqlConnection clCon = new System.Data.SqlClient.SqlConnection(ls_ConnString);

            try
            {
                clCon.Open();
              
                ls_Sql = "CREATE LOGIN [AOEOSQL] WITH PASSWORD=N'admin', ";
                ls_Sql += "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF ";
                fp_ByPassError(clCon, ls_Sql);
               
                ls_Sql = "CREATE USER [AOEOSQL] FOR LOGIN [AOEOSQL] ";
                fp_ByPassError(clCon, ls_Sql);
              
                ls_Sql = "EXEC sp_addrolemember N'db_owner', N'AOEOSQL'";
                fp_ByPassError(clCon, ls_Sql);
              
                ls_Sql = "CREATE LOGIN [AOEOGuest] WITH PASSWORD=N'Guest', ";
                ls_Sql += "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF ";
                fp_ByPassError(clCon, ls_Sql);
              
                ls_Sql = "CREATE USER [AOEOGuest] FOR LOGIN [AOEOGuest] ";
                fp_ByPassError(clCon, ls_Sql);
              
                ls_Sql = "EXEC sp_addrolemember N'db_owner', N'AOEOGuest'";
                fp_ByPassError(clCon, ls_Sql);
                clCon.Close();
            }
            catch (Exception Ex)
            {
                // Only Open or Close can land here, since statement errors are caught inside
                // fp_ByPassError; the connection is closed and the error dropped.
                if (clCon.State == ConnectionState.Open)
                {
                    clCon.Close();
                }
            }
        }
        /// <summary>
        /// Runs one statement and discards any exception, letting the caller move on to the next
        /// statement.
        /// </summary>
        private void fp_ByPassError(SqlConnection objConnection, string sSQL)
        {
            try
            {
                gf_ExecuteQuery(objConnection, sSQL);
            }
            catch (Exception Ex)
            {
            }
        }
        /// <summary>
        /// Copies rows from Access into the same-named SQL table for each name listed in cdbTables,
        /// in the order those rows come back. ol_client is routed to its own method. All other
        /// tables go through a schema-only SqlDataAdapter so SqlCommandBuilder can generate
        /// INSERTs. The first failure returns false with the exception message.
        /// </summary>
        private bool fp_importMasterRecords(string pConnStrAO, ref string ErrMessage)
        {
            try
            {
                DataSet ds=null;
                DataTable dt = null;
                string ls_sql = "";
                SqlDataAdapter da=null ;


                //Open SQL database
                SqlConnection lcnSqlConnection = new SqlConnection(pConnStrAO);
                lcnSqlConnection.Open();


                //Open MS Access database
                string msAccessConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + this.gs_MasterDBPath;
                OleDbConnection cOleDbConnection = new OleDbConnection(msAccessConnectionString);
                cOleDbConnection.Open();
                //Select Tables Information
                ls_sql = "SELECT * FROM cdbTables;";
                DataTable loDataTable = gf_GetDataTable(ls_sql, cOleDbConnection);

                for (int liTable = 0; liTable < loDataTable.Rows.Count; liTable++)
                {
                    string sTableName = loDataTable.Rows[liTable]["MasterTables"].ToString();
                    // In conversion mode a listed name outside these six is skipped; the
                    // comparison here is case-sensitive.
                    if (gb_FromConversion == true)
                    {
                        string[] tables = { "home_master", "chart", "chart_categories", "chart_series", "report", "pref_document_type" };
                        if (!tables.Any(str => str == sTableName))
                            continue;
                    }
                    // This comparison ignores case, so OL_CLIENT is also routed to the
                    // column-by-column import.
                    if (sTableName.ToLower() == "ol_client")
                    {
                        if (fp_Import_ol_client(pConnStrAO, ref ErrMessage) == false)
                        {
                            return false;
                        }
                    }
                    else
                    {
                        ls_sql = "SELECT * FROM " + sTableName + ";";

                        dt = gf_GetDataTable(ls_sql, cOleDbConnection);
                        
                        // WHERE 1=2 returns no rows, so Fill only creates an empty table with the
                        // SQL columns, which the command builder needs to derive its insert
                        // command.
                        ls_sql = "SELECT * FROM " + sTableName + " WHERE 1=2;";

                        ds = new DataSet();
                        da = new SqlDataAdapter(ls_sql, lcnSqlConnection);
                        SqlCommandBuilder cb = new SqlCommandBuilder(da);
                        da.Fill(ds, sTableName);
                        
                        for (int liRow = 0;liRow <= dt.Rows.Count-1; liRow++)
                        {
                             // ItemArray copies values by position, so the Access table's columns
                             // must line up in order and type with the SQL table's. Supplying more
                             // values than there are columns throws, and the outer catch then
                             // reports the error.
                             ds.Tables[sTableName].Rows.Add(dt.Rows[liRow].ItemArray);
                         }
                         // Update sends one INSERT for each added row; Clear then empties the set
                         // before the next table.
                         da.Update(ds, sTableName);
                         ds.Clear();
                    }
                }
                lcnSqlConnection.Close();
                return true;
            }
            catch (Exception Ex)
            {
                // Covers opening either connection, a table name missing on either side, and any
                // rejected insert.
                ErrMessage = Ex.Message;
                return false;
            }
        }
        /// <summary>
        /// Fills a DataTable from an OLE DB query and returns null if the query fails.
        /// BeginLoadData and EndLoadData suspend notifications, index upkeep and constraint checks
        /// while the table loads.
        /// </summary>
        private DataTable gf_GetDataTable(string pSQL, OleDbConnection pConn)
        {
            DataTable ldtResult = null;
            OleDbDataAdapter lDataAdapter = null;
            try
            {
                ldtResult = new DataTable();
                lDataAdapter = new OleDbDataAdapter(pSQL, pConn);
                ldtResult.BeginLoadData();
                lDataAdapter.Fill(ldtResult);
                ldtResult.EndLoadData();

                return ldtResult;
            }
            catch
            {
                return null;
            }
            finally
            {
                lDataAdapter.Dispose();
            }
        }
        /// <summary>
        /// Same steps as gf_GetDataTable, but reads through a SqlConnection.
        /// </summary>
        private System.Data.DataTable gf_GetDataTableNative(string pSQL, SqlConnection pConn)
        {
            DataTable ldtResult = null;
            SqlDataAdapter lDataAdapter = null;
            try
            {
                ldtResult = new DataTable();
                lDataAdapter = new SqlDataAdapter(pSQL, pConn);
                ldtResult.BeginLoadData();
                lDataAdapter.Fill(ldtResult);
                ldtResult.EndLoadData();

                return ldtResult;
            }
            catch
            {
                return null;
            }
            finally
            {
                lDataAdapter.Dispose();
            }
        }
        /// <summary>
        /// Reads the whole script and splits it on the exact, case-sensitive text GO wherever it
        /// appears, dropping empty pieces. Each piece then runs as one batch on a single
        /// connection. The first failing batch returns false, leaving the batches before it
        /// applied.
        /// </summary>
        public bool gf_CreateTables(string pSQlFilePath, string pConStr, ref string ErrMessage)
        {
            try
            {
                string ls_Str;

                var fileStream = new FileStream(pSQlFilePath, FileMode.Open, FileAccess.Read);
                StreamReader srTxtFile = new StreamReader(fileStream);
                srTxtFile.BaseStream.Seek(0, SeekOrigin.Begin);
                ls_Str = srTxtFile.ReadToEnd();
                srTxtFile.Close();
                fileStream.Close();

                string[] mark = { "GO" };
                string[] sqls;
                sqls = ls_Str.Split(mark, StringSplitOptions.RemoveEmptyEntries);

                SqlConnection lcnSqlConnection = new SqlConnection(pConStr);
                SqlCommand lcmSqlCMD = new SqlCommand();
                lcmSqlCMD.Connection = lcnSqlConnection;
                lcnSqlConnection.Open();
                for (int liBatch = 0; liBatch <= sqls.Length - 1; liBatch++)
                {
                    if (sqls[liBatch].Length > 0)
                    {
                        try
                        {
                            // In conversion mode the batch containing [dbo].[event] runs with
                            // IDENTITY(1,1) removed, so that table is created without an identity
                            // column.
                            if (gb_FromConversion)
                            {
                                if (sqls[liBatch].Contains("[dbo].[event]"))
                                {
                                    lcmSqlCMD.CommandText = sqls[liBatch].Replace("IDENTITY(1,1)", "");
                                }
                                else
                                {
                                    lcmSqlCMD.CommandText = sqls[liBatch];
                                }
                            }
                            else
                            {
                                lcmSqlCMD.CommandText = sqls[liBatch];
                            }

                            // Outside conversion mode, any batch whose text contains event_temp is
                            // skipped; in conversion mode every batch runs.
                            if (!gb_FromConversion)
                            {
                                if (!sqls[liBatch].Contains("event_temp"))
                                    lcmSqlCMD.ExecuteNonQuery();
                            }
                            else
                            {
                                lcmSqlCMD.ExecuteNonQuery();
                            }
                        }
                        catch (Exception Ex)
                        {
                            // Message of the first failing batch; later batches are not attempted.
                            ErrMessage = Ex.Message;
                            lcnSqlConnection.Close();
                            return false;
                        }
                    }
                }
                lcnSqlConnection.Close();
                return true;
            }
            catch (Exception Ex)
            {
                // Covers failures to read the file or open the connection, before any batch runs.
                ErrMessage = Ex.Message;
                return false;
            }
        }
        /// <summary>
        /// Connects with no database named and issues CREATE DATABASE. The name is wrapped in
        /// double quotes with inner quotes doubled, so it is sent as one quoted identifier. For
        /// example, a"b becomes CREATE DATABASE "a""b"; and a null name becomes "". Only
        /// SqlException is caught here.
        /// </summary>
        private bool CreateInstanceDb(ref string ErrMessage)
        {
            string ls_connString;
            string ls_QryCreate;
            if (!gb_WindowsAuthentication)
            {
                ls_connString = "User ID=" + this.gs_UserName + ";Pwd=" + this.gs_Password + ";Data Source=" + this.gs_ServerName + ";database=;Persist Security Info=False;";
            }
            else
            {
                ls_connString = "Server=" + this.gs_ServerName + ";DataBase=;Integrated Security=SSPI;";
            }
            ls_QryCreate = "CREATE DATABASE \"" + (this.gs_DatabaseName ?? "").Replace("\"", "\"\"") + "\";";

            SqlConnection lcnSqlConnection = new SqlConnection(ls_connString);
            SqlCommand cmd = new SqlCommand(ls_QryCreate, lcnSqlConnection);
            try
            {
                lcnSqlConnection.Open();
                cmd.ExecuteNonQuery();
                lcnSqlConnection.Close();
                return true;
            }
            catch (SqlException Ex)
            {
                ErrMessage = Ex.Message;
                return false;
            }
        }
        /// <summary>
        /// Returns -1 without running anything for blank or whitespace text; otherwise returns the
        /// affected row count from ExecuteNonQuery. A null pString throws at Trim, and execution
        /// errors reach the caller.
        /// </summary>
        public int gf_ExecuteQuery(SqlConnection pcnGlobal, string pString)
        {
            int ExecQuery = -1;
            if (string.IsNullOrWhiteSpace(pString.Trim()))
            {
                return ExecQuery;
            }

            //Send the string
            SqlCommand cmd = new SqlCommand(pString, pcnGlobal);
            ExecQuery = cmd.ExecuteNonQuery();
            return ExecQuery;
        }
        /// <summary>
        /// Copies ol_client from Access column by column rather than by position. A data reader
        /// streams the Access rows, and a schema-only fill gives an empty SQL table to build rows
        /// on. All rows are inserted in one Update after the reader is closed. Any failure returns
        /// false with the exception message.
        /// </summary>
        public bool fp_Import_ol_client(string pConnStrAO, ref string ErrMessage)
        {
            OleDbConnection olcnConnection = null;
            OleDbDataReader olcmdReader = null;
            OleDbCommand olcmdCommand = null;
            string lsConnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + this.gs_MasterDBPath;
            System.Data.DataSet lDataSet = new DataSet();
            SqlDataAdapter cmdSqlDataAdapter = null;
            try
            {
                SqlConnection lcnSqlConnection = new SqlConnection(pConnStrAO);
                lcnSqlConnection.Open();

                olcnConnection = new OleDbConnection(lsConnString);
                olcnConnection.Open();
                olcmdCommand = new OleDbCommand("SELECT ol_client.* FROM ol_client;", olcnConnection);
                olcmdReader = olcmdCommand.ExecuteReader();

                //For Select On SQL
                cmdSqlDataAdapter = new SqlDataAdapter("SELECT ol_client.* FROM ol_client WHERE 1=2;", lcnSqlConnection);
                cmdSqlDataAdapter.Fill(lDataSet, "ol_client");
                SqlCommandBuilder cb = new SqlCommandBuilder(cmdSqlDataAdapter);

                while (olcmdReader.Read())
                {
                    DataRow ldrNewRow = lDataSet.Tables["ol_client"].NewRow();
                    // Columns read through ToString turn DBNull into an empty string; columns
                    // assigned directly keep DBNull.
                    ldrNewRow["phone"] = olcmdReader["phone"].ToString();
                    ldrNewRow["state"] = olcmdReader["state"].ToString();
                    ldrNewRow["city"] = olcmdReader["city"].ToString();
                    ldrNewRow["company_name"] = olcmdReader["company_name"].ToString();
                    ldrNewRow["address1"] = olcmdReader["address1"].ToString();
                    ldrNewRow["zip"] = olcmdReader["zip"].ToString();
                    ldrNewRow["id"] = olcmdReader["id"].ToString();
                    ldrNewRow["address2"] = olcmdReader["address2"].ToString();
                    ldrNewRow["email"] = olcmdReader["email"].ToString();
                    ldrNewRow["ol_client_id"] = olcmdReader["ol_client_id"].ToString();
                    ldrNewRow["fax"] = olcmdReader["fax"].ToString();
                    ldrNewRow["url"] = olcmdReader["url"].ToString();
                    ldrNewRow["home_logo"] = olcmdReader["home_logo"];
                    ldrNewRow["country"] = olcmdReader["country"].ToString();
                    ldrNewRow["license_count"] = olcmdReader["license_count"];
                    // AO mode takes the plain header columns and writes eo_version 0; otherwise
                    // the _eo columns are used and eo_version is 1.
                    if (gb_IsAppModeAO)
                    {
                        ldrNewRow["report_header"] = olcmdReader["report_header"];
                        ldrNewRow["invoice_header"] = olcmdReader["invoice_header"];
                        ldrNewRow["eo_version"] = 0;
                    }
                    else
                    {
                        ldrNewRow["report_header"] = olcmdReader["report_header_eo"];
                        ldrNewRow["invoice_header"] = olcmdReader["invoice_header_eo"];
                        ldrNewRow["eo_version"] = 1;
                    }
                    
                    ldrNewRow["report_footer"] = olcmdReader["report_footer"];
                    ldrNewRow["invoice_footer"] = olcmdReader["invoice_footer"];
                    ldrNewRow["calcs_run_after_data_load"] = olcmdReader["calcs_run_after_data_load"].ToString();
                    ldrNewRow["eff_control_hrs"] = olcmdReader["eff_control_hrs"];
                    ldrNewRow["eff_threshold"] = olcmdReader["eff_threshold"];
                    ldrNewRow["eff_emp_avg_last_wk"] = olcmdReader["eff_emp_avg_last_wk"].ToString();
                    ldrNewRow["eff_emp_avg_last_yr"] = olcmdReader["eff_emp_avg_last_yr"].ToString();
                    ldrNewRow["update_version_run"] = olcmdReader["update_version_run"].ToString();
                    ldrNewRow["update_version_run"] = olcmdReader["update_version_run"].ToString();
                    ldrNewRow["vl_cache"] = olcmdReader["vl_cache"].ToString();
                    ldrNewRow["major_version"] = olcmdReader["major_version"];
                    ldrNewRow["minor_version"] = olcmdReader["minor_version"];
                    ldrNewRow["backup_daily_hour"] = olcmdReader["backup_daily_hour"];
                    ldrNewRow["backup_flag_active"] = olcmdReader["backup_flag_active"];
                    ldrNewRow["backup_hourly_end_hour"] = olcmdReader["backup_hourly_end_hour"];
                    ldrNewRow["backup_hourly_frequency"] = olcmdReader["backup_hourly_frequency"];
                    ldrNewRow["backup_hourly_start_hour"] = olcmdReader["backup_hourly_start_hour"];
                    ldrNewRow["backup_hourly_weekdays"] = olcmdReader["backup_hourly_weekdays"];
                    ldrNewRow["backup_path"] = olcmdReader["backup_path"].ToString();
                    ldrNewRow["backup_server"] = olcmdReader["backup_server"].ToString();
                    ldrNewRow["backup_type"] = olcmdReader["backup_type"];
                    ldrNewRow["minor_version"] = olcmdReader["minor_version"];
                    ldrNewRow["productcode"] = olcmdReader["productcode"].ToString();
                    ldrNewRow["flag_secure_login"] = olcmdReader["flag_secure_login"];

                    lDataSet.Tables["ol_client"].Rows.Add(ldrNewRow);
                }
                olcmdReader.Close();
                // A rejected row makes Update throw, and the catch then returns false with its
                // message.
                cmdSqlDataAdapter.Update(lDataSet.Tables["ol_client"]);

                olcmdCommand.Dispose();
                olcnConnection.Close();
                cmdSqlDataAdapter.Dispose();
                cb.Dispose();

                return true;
            }
            catch (Exception ex)
            {
                ErrMessage = ex.Message;
                return false;
            }
        }
        /// <summary>
        /// Serializes obj with BinaryFormatter into a byte array; null input returns null without
        /// serializing.
        /// </summary>
        private byte[] ObjectToByteArray(Object obj)
        {
            if (obj == null)
                return null;
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            MemoryStream ms = new MemoryStream();
            bf.Serialize(ms, obj);
            return ms.ToArray();
        }
    }
}
