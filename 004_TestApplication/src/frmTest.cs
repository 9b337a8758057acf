/*
 * Windows Forms front end that copies data from an older installation into a newly created SQL
 * Server database. The user picks a source version with radio buttons, and rb2012_CheckedChanged
 * relabels the shared source fields and records the choice in g_ConvertFrom. On Start,
 * btnSendToAO_Click sends the 2010/2011 choice to fp_ConvertFromSybase (an OLE DB source reached
 * by engine, host and port) and every other choice to fp_ConvertFromNet (a SQL Server source).
 * Both paths look up a fully privileged active user in the source, have AONewDB create the target
 * from the bundled script, then pass both sides' settings and an append-mode log writer to
 * AOConvertMain.StartConversion. After a version-5 conversion, fp_CheckArchiveDB and
 * fp_CreateArchiveDBAndConvert repeat the process for databases whose names end in "ARK".
 */
using System;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Data.SqlClient;
using AOConvert;
using System.Data;
using System.IO;
using AOConvertLaunchApp;

namespace Test_Application
{
    public partial class frmTest : Form
    {
        /// <summary>
        /// Builds only the designer layout; product-specific captions and the source layout are
        /// applied later in frmTest_Load.
        /// </summary>
        public frmTest()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Full product name used in captions and message titles, chosen in frmTest_Load from
        /// resources and switched by a marker file.
        /// </summary>
        public string gs_ProductName = "";
        /// <summary>
        /// gs_ShortProductName is the short code used in the privilege warning; gs_LogFile is
        /// rebuilt on each Start click before either conversion path opens it.
        /// </summary>
        public string gs_ShortProductName = "",gs_LogFile;
        /// <summary>
        /// Set in frmTest_Load when the marker file exists, and passed unchanged to every
        /// AOConvertMain constructor.
        /// </summary>
        bool EngOffice;


        /// <summary>
        /// Source version code set by rb2012_CheckedChanged: 2, 3 and 4 for the 2012, 2013 and 2014
        /// buttons, 5 for any other sender when 2010/2011 is not checked; checking 2010/2011 leaves
        /// the previous value. Only fp_CheckArchiveDB reads it, because the conversion paths
        /// compute their own code from the Checked states.
        /// </summary>
        public int g_ConvertFrom = 1;
        private void frmTest_Load(object sender, EventArgs e)
        {
            txtDocTemplate.Text = "";
            txtProjContactDoc.Text = "";
            // Both authentication combo boxes are Sorted, so index 0 is "SQL Server
            // Authentication" and index 1 "Windows Authentication"; setting 0 here fires
            // cmbAuthentication_SelectedIndexChanged, which enables the login and password fields.
            cmbAuthentication.SelectedIndex = 0;
            cmbSQLAuth.SelectedIndex = 0;

            gs_ProductName = AOConvertLaunchApp.Properties.Resources.ProductNameFullAO;
            gs_ShortProductName = AOConvertLaunchApp.Properties.Resources.ProductCodeAO;

            // A marker text file in the startup folder switches both names to the second resource
            // set and sets EngOffice.
            if (File.Exists(Application.StartupPath + "\\engineeroffice.txt"))
            {
                EngOffice = true;
                gs_ProductName = AOConvertLaunchApp.Properties.Resources.ProductNameFullEO;
                gs_ShortProductName = AOConvertLaunchApp.Properties.Resources.ProductCodeEO;
            }
            this.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " Conversion Tool";
            // The designer checks rb2015, so at load this test is false and the else branch runs;
            // the grpConvertFrom caption set in either branch is overwritten by the handler call
            // at the end.
            if (rb2011.Checked)
            {
                grpConvertFrom.Text = gs_ProductName + " 2010 or 2011 :";
                lblAODatabaseName.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " Database:";
                lblAOEng.Text = gs_ProductName + " Engine:";
                lblAOPort.Text = gs_ProductName + " Port:";
                lblAOServername.Text = gs_ProductName + " Server Name:";
                
                rb2011.Text = rb2011.Text.Replace("ArchiOffice", gs_ProductName);
                rb2012.Text = rb2012.Text.Replace("ArchiOffice", gs_ProductName);
            }
            else
            {
                grpConvertFrom.Text = gs_ProductName + " 2012 :";
                lblAODatabaseName.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " Database:";
            }
            // Replace only changes captions that still contain the designer's default product
            // word, so a second call on the same caption leaves it as it is.
            rb2011.Text = rb2011.Text.Replace("ArchiOffice", gs_ProductName);
            rb2012.Text = rb2012.Text.Replace("ArchiOffice", gs_ProductName);
            rb2013.Text = rb2013.Text.Replace("ArchiOffice", gs_ProductName);
            rb2014.Text = rb2014.Text.Replace("ArchiOffice", gs_ProductName);
            rb2015.Text = rb2015.Text.Replace("ArchiOffice", gs_ProductName);

            groupBox1.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " :";  

            
            // Calls the radio handler directly with rb2015 as sender so the SQL Server source
            // layout is shown and g_ConvertFrom becomes 5 before any click; the handler does not
            // use the null event args.
            rb2012_CheckedChanged(rb2015,null);
        }

        private void btnSendToAO_Click(object sender, EventArgs e)
        {            
            // Month, day and year are joined without padding or separators, so month 1 day 12 and
            // month 11 day 2 both give "112" before the year; the writers append, so all runs on
            // the same day share one file.
            gs_LogFile = Application.StartupPath + "\\AOCoverterLog_" + DateTime.Now.Month + DateTime.Now.Day + DateTime.Now.Year + ".txt";
            // Only the 2010/2011 choice takes the OLE DB source path; every other version goes to
            // the SQL Server source path.
            if (rb2011.Checked)
            {
                fp_ConvertFromSybase();                
            }
            else
            {
                fp_ConvertFromNet();
            }
        }
        private void btExit_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// After sorting, index 1 is Windows Authentication, so the login and password fields are
        /// disabled; any other index, including -1 with nothing selected, enables them. Only
        /// cmbAuthentication is read, so the result is the same when txtServer's selection change
        /// raises this handler.
        /// </summary>
        private void cmbAuthentication_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cmbAuthentication.SelectedIndex == 1)
            {
                txtLogin.Enabled = false;
                txtPassword.Enabled = false;
                lblLogin.Enabled = false;
                lblPasword.Enabled = false;
            }
            else
            {
                txtLogin.Enabled = true;
                txtPassword.Enabled = true;
                lblLogin.Enabled = true;
                lblPasword.Enabled = true;
            }
        }

        /// <summary>
        /// Adds each SQL Server instance the network enumeration returns to the target server list
        /// (txtServer), keeping existing entries.
        /// </summary>
        private void lblRefreshServerList_Click(object sender, EventArgs e)
        {
            // The enumeration call blocks the UI thread, so the wait cursor is shown for its
            // duration.
            Cursor.Current = Cursors.WaitCursor;

            // Retrieve the enumerator instance and then the data.
            DataTable dataSources = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources();
            string ServerName = null;
            
            if (dataSources != null)
            {
                for (int i = 0; i <= dataSources.Rows.Count - 1; i++)
                {
                    // Each row supplies ServerName and InstanceName, e.g. SRV and SQLX give
                    // SRV\SQLX; a DBNull instance concatenates as empty text, giving SRV\.
                    ServerName = dataSources.Rows[i]["ServerName"] + @"\" + dataSources.Rows[i]["InstanceName"];
                    // FindStringExact ignores case and returns -1 when the name is absent, so
                    // repeated clicks add no duplicates; the Sorted list places new names in
                    // order.
                    if (txtServer.FindStringExact(ServerName) < 0)
                    {
                        txtServer.Items.Add(ServerName);
                    }
                }
            }

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Shared CheckedChanged handler for all five version buttons, raised for the button being
        /// unchecked as well as the one being checked. The three source text boxes are reused: for
        /// 2010/2011 they hold host, engine name and port; for later versions they hold SQL Server
        /// login, masked password and database name.
        /// </summary>
        private void rb2012_CheckedChanged(object sender, EventArgs e)
        {
            // The layout is chosen by rb2011's Checked state, not by the sender.
            if (rb2011.Checked)
            {
                // Restores the default host, engine and port each time this layout is chosen,
                // replacing whatever was typed.
                txtAOServer.Text = "localhost";
                txtEngName.Text = "archioffice2011";
                txtPortNo.Text = "5555";
                
                txtEngName.UseSystemPasswordChar = false;
                lblAOEng.Text = gs_ProductName+" Engine:";
                lblAOPort.Text = gs_ProductName+" Port: ";
                lblAOServername.Text = gs_ProductName+" Server Name:";
                grpConvertFrom.Text = gs_ProductName + " 2010 or 2011";
                
                // Source server, source authentication and their refresh icon are needed only when
                // the source is itself SQL Server.
                cmbSQLServer.Visible = false;
                cmbSQLAuth.Visible = false;
                lblSQLAuth.Visible = false;
                lblSQLServer.Visible = false;
                lblRefServer.Visible = false;
            }
            else
            {
                // The fields are cleared because their meaning changes, and txtEngName becomes a
                // masked password box.
                txtAOServer.Text = "";
                txtEngName.Text = "";
                txtEngName.UseSystemPasswordChar = true;
                txtPortNo.Text = "";

                lblAOEng.Text = "SQL Server Password:";
                lblAOPort.Text = "Database Name: ";
                lblAOServername.Text = "SQL Server Login:";

                cmbSQLServer.Visible = true;
                cmbSQLAuth.Visible = true;
                lblSQLAuth.Visible = true;
                lblSQLServer.Visible = true;
                lblRefServer.Visible = true;

                // The version comes from the sender's Name; the call from frmTest_Load passes
                // rb2015 and lands in the final else, as any unmatched sender would.
                if (((RadioButton)sender).Name == "rb2012")
                {
                    this.g_ConvertFrom = 2;
                    grpConvertFrom.Text = gs_ProductName + " 2012";
                }
                else if (((RadioButton)sender).Name == "rb2013")
                {
                    this.g_ConvertFrom = 3;
                    grpConvertFrom.Text = gs_ProductName + " 2013";
                }
                else if (((RadioButton)sender).Name == "rb2014")
                {
                    this.g_ConvertFrom = 4;
                    grpConvertFrom.Text = gs_ProductName + " 2014";
                }
                else
                {
                    this.g_ConvertFrom = 5;
                    grpConvertFrom.Text = gs_ProductName + " 2015";
                }
            }
        }

        #region "Convert From Sybase"
        /// <summary>
        /// Converts from the OLE DB source: checks input, finds an admin user, creates the target
        /// with AONewDB, then runs AOConvertMain with code 1. Each failure shows a message and
        /// returns without throwing; unexpected exceptions show the stack trace.
        /// </summary>
        private void fp_ConvertFromSybase()
        {
            StreamWriter Errfile = null;
            try
            {
                // All five fields this path reads must be non-empty; the target login and password
                // are not among them.
                if (txtDatabase.Text == "" || txtEngName.Text == "" || txtPortNo.Text == "" || txtServer.Text == "" || txtAOServer.Text == "")
                {
                    MessageBox.Show("Please enter required data. All fields are required", gs_ProductName + " Conversion", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return;
                }

                // Engine, host and port are trimmed into the link settings; the database name and
                // credentials are fixed in the string.
                String Connectionstring = "Provider=SAOLEDB.11;UID=dba;PWD=sql;ENG=" + txtEngName.Text.Trim() + ";DBN=archioffice;" + "LINKS=tcpip(host=" + txtAOServer.Text.Trim() + ";Port=" + txtPortNo.Text.Trim() + ";DoBroadcast=Direct;Verify=Yes)";

                OleDbConnection oConn = null;
                // MIN over is_allowed is 1 only when every privilege row of a user is allowed
                // (null counts as 0), and MAX over is_deleted is 0 only when none is deleted; the
                // user must also be 'Active' and licensed.
                String strSql = "SELECT TOP 1 U.USER_ID FROM [user] U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                strSql += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1;";
                String gs_AdminUser = "";
                try
                {
                    oConn = new OleDbConnection(Connectionstring);
                    try
                    {
                        // An open failure shows the provider's message and leaves the method at
                        // once.
                        oConn.Open();
                    }
                    catch (Exception Ex)
                    {
                        MessageBox.Show(Ex.Message);
                        return;
                    }
                    OleDbCommand oCmd = new OleDbCommand(strSql);
                    oCmd.Connection = oConn;
                    // When no user matches, ExecuteScalar returns null and ToString throws; the
                    // catch below turns that, and any query error, into an empty id.
                    gs_AdminUser = oCmd.ExecuteScalar().ToString();
                    oConn.Close();
                }
                catch (Exception)
                {
                    gs_AdminUser = "";
                }

                // An empty id stops the run before any database is created or log file opened.
                if (gs_AdminUser == "")
                {
                    MessageBox.Show(gs_ShortProductName + " Converter utility has detected that there is no user with all privileges. \r\n Please add atleast one user with all privileges and try again.", gs_ShortProductName + " Converter");
                    return;
                }
                else
                {

                    bool lb_WindowsAuth = false;
                    Cursor.Current = Cursors.WaitCursor;
                    // Same sorted-index rule as the handler: 1 means Windows Authentication for
                    // the target server.
                    if (cmbAuthentication.SelectedIndex == 1)
                    {
                        lb_WindowsAuth = true;
                    }

                    //Creating Log file

                    Errfile = new StreamWriter(this.gs_LogFile, true);
                    // The writer opened just above appends to gs_LogFile; it is closed on each
                    // branch below, and by the catch if an exception escapes.
                    Errfile.WriteLine("Conversion started on " + DateTime.Now.ToString());

                    AONewDB objAONew;
                    Cursor.Current = Cursors.WaitCursor;
                    lblProgress.Text = "Starting .... ";
                    lblProgress.Visible = true;
                    // DoEvents lets the label repaint before the blocking database work that
                    // follows on the UI thread.
                    Application.DoEvents();

                    objAONew = new AONewDB();
                    objAONew.gb_WindowsAuthentication = lb_WindowsAuth;
                    objAONew.gs_DatabaseName = txtDatabase.Text.Trim();
                    objAONew.gs_ServerName = txtServer.Text.Trim();
                    objAONew.gs_UserName = txtLogin.Text.Trim();
                    objAONew.gs_Password = txtPassword.Text.Trim();

                    // The resource Year goes into the script name, e.g. a Year of 2015 gives
                    // Script\AO2015_CreateTables.sql under the startup folder.
                    objAONew.gs_ScriptPath = Application.StartupPath + "\\Script\\AO" + AOConvertLaunchApp.Properties.Resources.Year + "_CreateTables.sql";
                    objAONew.gs_MasterDBPath = Application.StartupPath + "\\Script\\MasterDB.cdb";

                    objAONew.gb_FromConversion = true;

                    lblProgress.Text = "Creating Database. Please wait .... ";
                    lblProgress.Visible = true;
                    Application.DoEvents();
                    
                    Errfile.WriteLine("Creating datbase on SQL Server");
                   
                    string ErrMsg = "";
                    // gf_CreateDatabase signals success by its return value and fills ErrMsg on
                    // failure, which the else branch shows.
                    if (objAONew.gf_CreateDatabase(ref ErrMsg))
                    {
                        Errfile.WriteLine("Database Created sucessfully");
                        Cursor.Current = Cursors.Default;
                        lblProgress.Text = "Database created successfully.";
                        lblProgress.Visible = true;
                        Application.DoEvents();
                        // Keeps the success text on screen for three seconds, blocking the form
                        // meanwhile.
                        System.Threading.Thread.Sleep(3000);
                        //Conversion Start Here

                        AOConvert.AOConvertMain objAoConvert = new AOConvert.AOConvertMain(EngOffice);
                        // Source values come from the host, port and engine boxes and target
                        // values from the lower group; login and password reach the converter
                        // untrimmed, unlike the trimmed values given to AONewDB.
                        objAoConvert.g_ConvertFrom = 1;           
                        objAoConvert.gs_ArchiOfficeServer = txtAOServer.Text.Trim();
                        objAoConvert.gs_ArchiOfficePort = txtPortNo.Text.Trim();
                        objAoConvert.gs_ArchiOfficwENG = txtEngName.Text.Trim();
                        objAoConvert.gs_SQLDB = txtDatabase.Text.Trim();
                        objAoConvert.gs_ServerName = txtServer.Text.Trim();
                        objAoConvert.gs_LoginName = txtLogin.Text;
                        objAoConvert.gs_Password = txtPassword.Text;
                        objAoConvert.gs_isWinAuth = lb_WindowsAuth;
                        
                        objAoConvert.Errfile = Errfile;
                        if (chkUserMacPath.Checked)
                        {
                            objAoConvert.gb_UseMacPath = true;
                        }
                        // The label is hidden before StartConversion; the converter's own
                        // objProgress window is closed on failure below.
                        lblProgress.Visible = false;
                        Application.DoEvents();
                        if (objAoConvert.StartConversion(false))
                        {
                            Errfile.WriteLine("Conversion Ends on " + DateTime.Now.ToString());
                            MessageBox.Show("Data converted successfully.");
                            // Closing the form does not end this method; the cursor reset and
                            // writer close below still run.
                            this.Close();
                            Cursor.Current = Cursors.Default;                            
                        }
                        else
                        {
                            Cursor.Current = Cursors.Default;
                            // On failure the converter's progress window, if it was created, is
                            // closed.
                            if (objAoConvert.objProgress != null)
                            {
                                objAoConvert.objProgress.Close();
                            }
                        }

                        Errfile.Close();
                    }
                    else
                    {
                        Errfile.Close();
                        lblProgress.Visible = false;
                        Application.DoEvents();
                        MessageBox.Show(ErrMsg, gs_ProductName + " Conversion", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        Cursor.Current = Cursors.Default;
                    }



                }
            }
            catch (Exception ex)
            {
                // Closes the log only if it was opened before the exception, then shows the stack
                // trace rather than the message.
                if (Errfile != null)
                {
                    Errfile.Close();
                }
                MessageBox.Show(ex.StackTrace);
                Cursor.Current = Cursors.Default;
            }
        }
        #endregion

        /// <summary>
        /// SQL Server source path with the same steps as fp_ConvertFromSybase, minus the
        /// empty-field check, plus passing the admin id to the converter and an optional archive
        /// pass.
        /// </summary>
        private void fp_ConvertFromNet()
        {
            StreamWriter Errfile = null;
            try
            {
                String Connectionstring;
                // Index 0 uses SQL credentials from the reused fields (login in txtAOServer,
                // password in txtEngName, database in txtPortNo); index 1 uses integrated security
                // and ignores login and password.
                if (cmbSQLAuth.SelectedIndex == 0)
                {
                    Connectionstring = "User ID=" + txtAOServer.Text + ";Pwd=" + txtEngName.Text + ";Data Source=" + cmbSQLServer.Text + ";database=" + txtPortNo.Text + ";Persist Security Info=False;";
                }
                else
                { 
                    Connectionstring = "Server=" + cmbSQLServer.Text+";DataBase="+txtPortNo.Text+";Integrated Security=SSPI;";
                }
                SqlConnection oConn = null;
                // Same privilege query as the OLE DB path, run against user_table.
                String strSql = "SELECT TOP 1 U.USER_ID FROM [user_table] U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                strSql += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1;";
                String gs_AdminUser = "";
                try
                {
                    oConn = new SqlConnection(Connectionstring);
                    try
                    {
                        oConn.Open();
                    }
                    catch (Exception Ex)
                    {
                        MessageBox.Show(Ex.Message);
                        return;
                    }
                    SqlCommand oCmd = new SqlCommand(strSql);
                    oCmd.Connection = oConn;
                    // A missing row makes ToString throw, and the catch turns it into an empty id,
                    // as in the other path.
                    gs_AdminUser = oCmd.ExecuteScalar().ToString();
                    oConn.Close();
                }
                catch (Exception)
                {
                    gs_AdminUser = "";
                }

                if (gs_AdminUser == "")
                {
                    MessageBox.Show(gs_ShortProductName + " Converter utility has detected that there is no user with all privileges. \r\n Please add atleast one user with all privileges and try again.", gs_ShortProductName + " Converter");
                    return;
                }
                else
                {

                    bool lb_WindowsAuth = false;
                    Cursor.Current = Cursors.WaitCursor;
                    if (cmbAuthentication.SelectedIndex == 1)
                    {
                        lb_WindowsAuth = true;
                    }

                    //Creating Log file

                    Errfile = new StreamWriter(this.gs_LogFile, true);
                    Errfile.WriteLine("Conversion started on " + DateTime.Now.ToString());

                    AONewDB objAONew;
                    Cursor.Current = Cursors.WaitCursor;
                    lblProgress.Text = "Starting .... ";
                    lblProgress.Visible = true;
                    Application.DoEvents();

                    objAONew = new AONewDB();
                    objAONew.gb_WindowsAuthentication = lb_WindowsAuth;
                    objAONew.gs_DatabaseName = txtDatabase.Text.Trim();
                    objAONew.gs_ServerName = txtServer.Text.Trim();
                    objAONew.gs_UserName = txtLogin.Text.Trim();
                    objAONew.gs_Password = txtPassword.Text.Trim();

                    objAONew.gs_ScriptPath = Application.StartupPath + "\\Script\\AO" + AOConvertLaunchApp.Properties.Resources.Year + "_CreateTables.sql";
                    objAONew.gs_MasterDBPath = Application.StartupPath + "\\Script\\MasterDB.cdb";

                    objAONew.gb_FromConversion = true;

                    lblProgress.Text = "Creating Database. Please wait .... ";
                    lblProgress.Visible = true;
                    Application.DoEvents();
                    
                    Errfile.WriteLine("Creating datbase on SQL Server");
                    
                    string ErrMsg = "";
                    if (objAONew.gf_CreateDatabase(ref ErrMsg))
                    {
                        Errfile.WriteLine("Database Created sucessfully");
                        Cursor.Current = Cursors.Default;
                        lblProgress.Text = "Database created successfully.";
                        lblProgress.Visible = true;
                        Application.DoEvents();
                        System.Threading.Thread.Sleep(3000);
                        // Conversion Start Here

                        AOConvert.AOConvertMain objAoConvert = new AOConvert.AOConvertMain(EngOffice);
                        // Reapplies the SQL Server captions to the reused source fields.
                        lblAOEng.Text = "SQL Server Password:";
                        lblAOPort.Text = "Database Name: ";
                        lblAOServername.Text = "SQL Server Login:";
                        // The admin id found above is passed on; the archive pass gives an empty
                        // one.
                        objAoConvert.g_AdminUser = gs_AdminUser;
                        // The code is recomputed from the Checked states, 1 through 5, without
                        // consulting the form's g_ConvertFrom.
                        if(rb2011.Checked)
                            objAoConvert.g_ConvertFrom = 1;
                        else if (rb2012.Checked)
                            objAoConvert.g_ConvertFrom = 2;
                        else if (rb2013.Checked)
                            objAoConvert.g_ConvertFrom = 3;
                        else if (rb2014.Checked)
                            objAoConvert.g_ConvertFrom = 4;
                        else
                            objAoConvert.g_ConvertFrom = 5;
                        
                        // Source database comes from txtPortNo, login from txtAOServer, and the
                        // password untrimmed from txtEngName.
                        objAoConvert.gs_NetSQLDB = txtPortNo.Text.Trim();
                        objAoConvert.gs_NetServerName = cmbSQLServer.Text;
                        objAoConvert.gs_NetLoginName = txtAOServer.Text.Trim();
                        objAoConvert.gs_NetPassword = txtEngName.Text;
                        // Sorted index 1 is Windows Authentication for the source server.
                        if (cmbSQLAuth.SelectedIndex == 1)
                            objAoConvert.gs_NetisWinAuth = true;
                        else
                            objAoConvert.gs_NetisWinAuth = false;
                        
                        objAoConvert.gs_SQLDB = txtDatabase.Text.Trim();
                        objAoConvert.gs_ServerName = txtServer.Text.Trim();
                        objAoConvert.gs_LoginName = txtLogin.Text;
                        objAoConvert.gs_Password = txtPassword.Text;
                        objAoConvert.gs_isWinAuth = lb_WindowsAuth;

                        objAoConvert.Errfile = Errfile;
                        if (chkUserMacPath.Checked)
                        {
                            objAoConvert.gb_UseMacPath = true;
                        }
                        lblProgress.Visible = false;
                        Application.DoEvents();
                        if (objAoConvert.StartConversion(false))
                        {
                            Errfile.WriteLine("Conversion Ends on " + DateTime.Now.ToString());
                            // Only code 5 reaches the archive step; fp_CheckArchiveDB also
                            // requires the form's g_ConvertFrom to be at least 5.
                            if (objAoConvert.g_ConvertFrom >=5)
                            {
                                // The archive pass runs only when the source archive database
                                // opens; it writes to and closes the same writer, and its failures
                                // show their own message without changing the success message
                                // below.
                                bool lb_ArchiveDBExists = fp_CheckArchiveDB();
                                if (lb_ArchiveDBExists)
                                    fp_CreateArchiveDBAndConvert(Errfile);
                            }                            

                            MessageBox.Show("Data converted successfully.");
                            this.Close();
                            Cursor.Current = Cursors.Default;
                        }
                        else
                        {
                            Cursor.Current = Cursors.Default;
                            if (objAoConvert.objProgress != null)
                            {
                                objAoConvert.objProgress.Close();
                            }
                        }

                        // After an archive pass this writer has already been closed inside
                        // fp_CreateArchiveDBAndConvert.
                        Errfile.Close();
                    }
                    else
                    {
                        Errfile.Close();
                        lblProgress.Visible = false;
                        Application.DoEvents();
                        MessageBox.Show(ErrMsg, gs_ProductName + " Conversion", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        Cursor.Current = Cursors.Default;
                    }



                }
            }
            catch (Exception ex)
            {
                if (Errfile != null)
                {
                    Errfile.Close();
                }
                MessageBox.Show(ex.StackTrace);
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Repeats create-and-convert for the archive pair by appending "ARK" to both database
        /// names, e.g. target "Main" becomes "MainARK". It closes oFile on both creation outcomes;
        /// its catch shows the stack trace and leaves the writer to the caller.
        /// </summary>
        private void fp_CreateArchiveDBAndConvert(StreamWriter oFile)
        {
            try
            {
                bool lb_WindowsAuth = false;
                
                if (cmbAuthentication.SelectedIndex == 1)
                {
                    lb_WindowsAuth = true;
                }

                oFile.WriteLine("Archive database Conversion started on " + DateTime.Now.ToString());

                AONewDB objAONew;
                
                objAONew = new AONewDB();
                objAONew.gb_WindowsAuthentication = lb_WindowsAuth;
                // Target archive name is the trimmed target database name plus "ARK", on the same
                // server and credentials.
                objAONew.gs_DatabaseName = txtDatabase.Text.Trim()+"ARK";
                objAONew.gs_ServerName = txtServer.Text.Trim();
                objAONew.gs_UserName = txtLogin.Text.Trim();
                objAONew.gs_Password = txtPassword.Text.Trim();

                // The archive target is built from the same creation script as the main database.
                objAONew.gs_ScriptPath = Application.StartupPath + "\\Script\\AO" + AOConvertLaunchApp.Properties.Resources.Year + "_CreateTables.sql";
                objAONew.gs_MasterDBPath = Application.StartupPath + "\\Script\\MasterDB.cdb";

                objAONew.gb_FromConversion = true;

                oFile.WriteLine("Creating Archive datbase on SQL Server");

                string ErrMsg = "";
                if (objAONew.gf_CreateDatabase(ref ErrMsg))
                {
                    oFile.WriteLine("Archive Database Created sucessfully");
                    
                    System.Threading.Thread.Sleep(3000);
                    // Conversion Start Here

                    AOConvert.AOConvertMain objAoConvert = new AOConvert.AOConvertMain(EngOffice);                    
                    lblAOEng.Text = "SQL Server Password:";
                    lblAOPort.Text = "Database Name: ";
                    lblAOServername.Text = "SQL Server Login:";
                    // No admin id is given for the archive pass.
                    objAoConvert.g_AdminUser = "";
                    if (rb2011.Checked)
                        objAoConvert.g_ConvertFrom = 1;
                    else if (rb2012.Checked)
                        objAoConvert.g_ConvertFrom = 2;
                    else if (rb2013.Checked)
                        objAoConvert.g_ConvertFrom = 3;
                    else if (rb2014.Checked)
                        objAoConvert.g_ConvertFrom = 4;
                    else
                        objAoConvert.g_ConvertFrom = 5;

                    // Source archive name is the trimmed txtPortNo value plus "ARK", matching the
                    // name fp_CheckArchiveDB opened.
                    objAoConvert.gs_NetSQLDB = txtPortNo.Text.Trim()+"ARK";
                    objAoConvert.gs_NetServerName = cmbSQLServer.Text;
                    objAoConvert.gs_NetLoginName = txtAOServer.Text.Trim();
                    objAoConvert.gs_NetPassword = txtEngName.Text;
                    if (cmbSQLAuth.SelectedIndex == 1)
                        objAoConvert.gs_NetisWinAuth = true;
                    else
                        objAoConvert.gs_NetisWinAuth = false;

                    objAoConvert.gs_SQLDB = txtDatabase.Text.Trim()+"ARK";
                    objAoConvert.gs_ServerName = txtServer.Text.Trim();
                    objAoConvert.gs_LoginName = txtLogin.Text;
                    objAoConvert.gs_Password = txtPassword.Text;
                    objAoConvert.gs_isWinAuth = lb_WindowsAuth;

                    objAoConvert.Errfile = oFile;
                    // The Mac path option is always off for the archive pass, whatever the check
                    // box says.
                    objAoConvert.gb_UseMacPath = false;
                    lblProgress.Visible = false;
                    Application.DoEvents();
                    // The archive pass calls StartConversion with true, where the main passes use
                    // false.
                    if (objAoConvert.StartConversion(true))
                    {
                        oFile.WriteLine("Archive database Conversion Ends on " + DateTime.Now.ToString());                                              
                    }
                    else
                    {
                        Cursor.Current = Cursors.Default;
                        if (objAoConvert.objProgress != null)
                        {
                            objAoConvert.objProgress.Close();
                        }                        
                    }

                    // The writer is closed here for the caller; nothing writes to it afterwards.
                    oFile.Close();
                }
                else
                {
                    oFile.Close();
                    lblProgress.Visible = false;
                    Application.DoEvents();
                    MessageBox.Show(ErrMsg, gs_ProductName + " Conversion", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    Cursor.Current = Cursors.Default;
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.StackTrace);
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Returns true only when an OLE DB connection to the source archive database (txtPortNo
        /// plus "ARK" on cmbSQLServer) opens; any exception, such as a missing database or failed
        /// login, gives false.
        /// </summary>
        private bool fp_CheckArchiveDB()
        {
            try
            {
                // Reads the form's g_ConvertFrom set by the radio handler, not the code given to
                // the converter.
                if (g_ConvertFrom < 5)
                    return false;

                String Connectionstring;
                if (cmbSQLAuth.SelectedIndex == 0)
                {
                    // Index 0 uses the reused login and password fields; the other branch uses
                    // integrated security.
                    Connectionstring = "Provider=SQLOLEDB;Persist Security Info=True;Connect Timeout=500;Data Source=" + cmbSQLServer.Text + ";Initial Catalog=" + txtPortNo.Text.Trim() + "ARK;User ID=" + txtAOServer.Text.Trim() + ";Password=" + txtEngName.Text + ";";
                }
                else
                {
                    Connectionstring = "Provider=SQLOLEDB;;Integrated Security=SSPI;Connect Timeout=500;Persist Security Info=False;Data Source=" + cmbSQLServer.Text + ";Initial Catalog=" + txtPortNo.Text.Trim() + "ARK;";
                }
             
                OleDbConnection oConn;               

                oConn = new OleDbConnection(Connectionstring);

                oConn.Open();
                // A successful Open is the only test; no query is run.
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        #region "Refresh Server"
        /// <summary>
        /// Same enumeration as lblRefreshServerList_Click, filling cmbSQLServer, the source server
        /// list, instead of the target list.
        /// </summary>
        private void lblRefServer_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;

            // Retrieve the enumerator instance and then the data.
            DataTable dataSources = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources();
            string ServerName = null;
           
            
            if (dataSources != null)
            {
                for (int i = 0; i <= dataSources.Rows.Count - 1; i++)
                {
                    // Names are built as server\instance, so a row without an instance gives a
                    // name ending in the backslash.
                    ServerName = dataSources.Rows[i]["ServerName"] + @"\" + dataSources.Rows[i]["InstanceName"];
                    if (cmbSQLServer.FindStringExact(ServerName) < 0)
                    {
                        cmbSQLServer.Items.Add(ServerName);
                    }
                }
            }

            Cursor.Current = Cursors.Default;
        }
        #endregion
    }
}
