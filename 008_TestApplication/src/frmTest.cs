/*
 * This form gathers connection settings for a source database and a target SQL Server database,
 * then runs a data conversion. A group of radio buttons picks the source version. Their shared
 * CheckedChanged handler relabels the three source text boxes (txtAOServer, txtEngName, txtPortNo)
 * and switches their use between engine host, name and port on one side and SQL login, password
 * and database name on the other. Start builds a log path and dispatches to one of two conversion
 * methods. Each method checks the source for a fully privileged user, creates the target database
 * through AONewDB, and hands the settings and the open log writer to
 * AOConvertMain.StartConversion.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Data.Sql;

namespace Test_Application
{
    /// <summary>
    /// Holds no data model of its own. All conversion settings are read straight from the controls
    /// when Start is pressed, so the text boxes and combo boxes are the only state between events.
    /// </summary>
    public class frmTest : System.Windows.Forms.Form
    {
        
        #region Class Level Variable(s)

        private System.Windows.Forms.Button btExit;
        private System.Windows.Forms.Button btnSendToAO;
        private System.Windows.Forms.Label lblAOEng;
        private System.Windows.Forms.Label lblAOPort;
        private System.Windows.Forms.TextBox txtEngName;
        private System.Windows.Forms.TextBox txtPortNo;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblLogin;
        private System.Windows.Forms.Label lblPasword;
        private System.Windows.Forms.TextBox txtDatabase;
        private System.Windows.Forms.TextBox txtPassword;
        /// <summary>
        /// The designer fills this with two items and sets Sorted, so index 0 is SQL Server
        /// authentication and index 1 is Windows authentication. Both conversion methods test for
        /// index 1 to set the target's Windows-auth flag.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbAuthentication;
        private System.Windows.Forms.Label lblAODatabaseName;
        private System.Windows.Forms.TextBox txtLogin;
        private System.Windows.Forms.GroupBox grpConvertFrom;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.TextBox txtAOServer;
        private System.Windows.Forms.Label lblAOServername;
        private System.Windows.Forms.Label lblProgress;
        /// <summary>
        /// Set to true in frmTest_Load only when the marker file exists next to the executable. It
        /// is passed to the AOConvertMain constructor in both conversion paths.
        /// </summary>
        private bool EngOffice;
        private System.Windows.Forms.CheckBox chkUserMacPath;
        internal System.Windows.Forms.Label lblRefreshServerList;
        private System.Windows.Forms.ComboBox txtServer;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.TextBox txtDocTemplate;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtProjContactDoc;
        private System.Windows.Forms.Label label8;
        /// <summary>
        /// Replaced at load from resources and used in captions, labels and message box titles. It
        /// is also substituted into the radio button texts.
        /// </summary>
        public string gs_ProductName = "";
        public string gs_ShortProductName = "";
        /// <summary>
        /// Rebuilt on every Start click, before either conversion method opens it for appending.
        /// </summary>
        public string gs_LogFile;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.RadioButton rb2012;
        private System.Windows.Forms.RadioButton rb2011;
        internal System.Windows.Forms.Label lblRefServer;
        private System.Windows.Forms.Label lblSQLServer;
        private System.Windows.Forms.ComboBox cmbSQLServer;
        private System.Windows.Forms.ComboBox cmbSQLAuth;
        private System.Windows.Forms.Label lblSQLAuth;
        /// <summary>
        /// Starts at 1. rb2012_CheckedChanged sets it to 2, 3 or 4 for the SQL-based sources.
        /// </summary>
        public int g_ConvertFrom = 1;
        private System.Windows.Forms.RadioButton rb2013;
        private System.Windows.Forms.RadioButton rb2014;
        #endregion

        #region Controls
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        #endregion

        #region Windows Form Designer generated code
        #region Constructor(s)
        /// <summary>
        /// Only builds the controls. Captions and field defaults are applied later by frmTest_Load.
        /// </summary>
        public frmTest()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }
        #endregion
        #region Form Events
        /// <summary>
        /// To load set default and load all controls.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void frmTest_Load(object sender, System.EventArgs e)
        {
            txtDocTemplate.Text = "";
            txtProjContactDoc.Text = "";
            // Setting the index raises SelectedIndexChanged, so index 0 runs
            // cmbAuthentication_SelectedIndexChanged and enables the login and password fields.
            cmbAuthentication.SelectedIndex = 0;
            cmbSQLAuth.SelectedIndex = 0;
            // Default naming comes first; the marker-file check below overrides both names when
            // the file is present.
            gs_ProductName = AOConvertLaunchApp.Properties.Resources.ProductNameFullAO;
            gs_ShortProductName = AOConvertLaunchApp.Properties.Resources.ProductCodeAO;

            // The marker file decides the product variant. Its content is never read; only its
            // presence matters.
            if (File.Exists(Application.StartupPath + "\\engineeroffice.txt"))
            {
                EngOffice = true;
                gs_ProductName = AOConvertLaunchApp.Properties.Resources.ProductNameFullEO;
                gs_ShortProductName = AOConvertLaunchApp.Properties.Resources.ProductCodeEO;
            }

            this.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " Conversion Tool";
            
            // With the designer's defaults rb2014 is checked, so at load the else branch runs
            // unless the checked state was changed elsewhere first.
            if (rb2011.Checked)
            {
                grpConvertFrom.Text = gs_ProductName + " 2010 or 2011 :";
                lblAODatabaseName.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " Database:";
                lblAOEng.Text = gs_ProductName + " Engine:";
                lblAOPort.Text = gs_ProductName + " Port:";
                lblAOServername.Text = gs_ProductName + " Server Name:";
                rb2011.Text = rb2011.Text.Replace("ArchiOffice",gs_ProductName);
                rb2012.Text = rb2012.Text.Replace("ArchiOffice", gs_ProductName);
            }
            else
            {
                grpConvertFrom.Text = gs_ProductName + " 2012 :";
                lblAODatabaseName.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " Database:";
            }
            // Replace returns the text unchanged when the token is absent, so replacing again
            // after the rb2011 branch has done so does nothing further.
            rb2011.Text = rb2011.Text.Replace("ArchiOffice", gs_ProductName);
            rb2012.Text = rb2012.Text.Replace("ArchiOffice", gs_ProductName);
            rb2013.Text = rb2013.Text.Replace("ArchiOffice", gs_ProductName);
            rb2014.Text = rb2014.Text.Replace("ArchiOffice", gs_ProductName);
            groupBox1.Text = gs_ProductName + " " + AOConvertLaunchApp.Properties.Resources.Year + " :";
            // The handler ignores e, so passing null is allowed. With rb2011 unchecked and rb2014
            // as sender it takes the final else and sets g_ConvertFrom to 4. This makes the
            // fields, labels and visibility match the default selection before the user acts.
            this.rb2012_CheckedChanged(rb2014, null);
        }
        #endregion
        #endregion
        #region Button Events
        private void btnSendToAO_Click(object sender, System.EventArgs e)
        {
            // Month, day and year are appended without padding or separators. The file is opened
            // in append mode later, so runs that produce the same name share one log.
            this.gs_LogFile = Application.StartupPath + "\\AOCoverterLog_" + DateTime.Now.Month.ToString() + DateTime.Now.Day.ToString() + DateTime.Now.Year.ToString() + ".txt";
            // rb2011 selects the OLE DB source path. Every other radio button goes through the SQL
            // Server source path.
            if(rb2011.Checked)
            {
                this.fp_ConvertFromSybase();
            }
            else
            {
                this.fp_ConvertFromNet();
            }
        }

        /// <summary>
        /// btExit is also the form's CancelButton, so Escape reaches the same close.
        /// </summary>
        private void btExit_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void cmbAuthentication_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Index 1 is Windows authentication, which needs no SQL login. The fields are disabled
            // but their text is kept and still passed on by the conversion methods. The designer
            // also wires txtServer's SelectedIndexChanged here, so picking a target server
            // re-applies this state.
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

        #endregion

        /// <summary>
        /// Fills the target server combo with instances found by SqlDataSourceEnumerator. The
        /// enumeration is a network broadcast and can take several seconds, hence the wait cursor.
        /// </summary>
        private void lblRefreshServerList_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            //Retrieve the enumerator instance and then the data.
            DataTable dtServers = SqlDataSourceEnumerator.Instance.GetDataSources();

            string serverName = null;
            // Items already present are skipped through FindStringExact, so repeated clicks add
            // only newly found names and never duplicates.
            if (dtServers != null)
            {
                for (int x = 0; x <= dtServers.Rows.Count - 1; x++)
                {
                    //Display the name of the instance if any
                    serverName = dtServers.Rows[x]["ServerName"] + @"\" + dtServers.Rows[x]["InstanceName"];
                    if (txtServer.FindStringExact(serverName) < 0)
                    {
                        txtServer.Items.Add(serverName);
                    }
                }
            }
            // Restored only on normal completion. The handler has no try block, so an exception
            // from GetDataSources would leave the wait cursor set.
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Shared by all four radio buttons. CheckedChanged fires for the button being unchecked as
        /// well as the one being checked, so one switch can run this twice. The branch depends on
        /// rb2011.Checked, not on whether the sender is checked.
        /// </summary>
        private void rb2012_CheckedChanged(object sender, System.EventArgs e)
        {
            if (rb2011.Checked)
            {
                // These defaults fill the engine host, engine name and port that
                // fp_ConvertFromSybase requires to be non-empty.
                this.txtAOServer.Text = "localhost";
                this.txtEngName.Text = "archioffice2011";
                this.txtPortNo.Text = "5555";
                this.txtEngName.UseSystemPasswordChar = false;
                this.lblAOEng.Text = this.gs_ProductName + " Engine:";
                this.lblAOPort.Text = this.gs_ProductName + " Port: ";
                this.lblAOServername.Text = this.gs_ProductName + " Server Name:";
                this.grpConvertFrom.Text = this.gs_ProductName + " 2010 or 2011";
                this.cmbSQLServer.Visible = false;
                this.cmbSQLAuth.Visible = false;
                this.lblSQLAuth.Visible = false;
                this.lblSQLServer.Visible = false;
                this.lblRefServer.Visible = false;
            }
            else
            {
                // The same three text boxes now hold a SQL login, password and database name.
                // txtEngName is masked because it carries the password that fp_ConvertFromNet puts
                // into its connection string.
                this.txtAOServer.Text = "";
                this.txtEngName.Text = "";
                this.txtEngName.UseSystemPasswordChar = true;
                this.txtPortNo.Text = "";
                this.lblAOEng.Text = "SQL Server Password:";
                this.lblAOPort.Text = "Database Name: ";
                this.lblAOServername.Text = "SQL Server Login:";
                this.cmbSQLServer.Visible = true;
                this.cmbSQLAuth.Visible = true;
                this.lblSQLAuth.Visible = true;
                this.lblSQLServer.Visible = true;
                this.lblRefServer.Visible = true;

                // The sender must be a RadioButton or the cast throws. Its Name picks the code:
                // rb2012 gives 2, rb2013 gives 3, and any other name, including rb2014, gives 4.
                if (((System.Windows.Forms.RadioButton)(sender)).Name == "rb2012")
                {
                    g_ConvertFrom = 2;
                    grpConvertFrom.Text = this.gs_ProductName + " 2012";
                }
                else if (((System.Windows.Forms.RadioButton)(sender)).Name == "rb2013")
                {
                    g_ConvertFrom = 3;
                    grpConvertFrom.Text = this.gs_ProductName + " 2013";
                }
                else
                {
                    g_ConvertFrom = 4;
                    grpConvertFrom.Text = this.gs_ProductName + " 2014";
                }
            }
        }

        private void fp_ConvertFromSybase()
        {
            try
            {
                // Login and password are not required because Windows authentication on the target
                // disables them. All five fields checked here are needed for the source connection
                // and the target server and database.
                if (txtDatabase.Text == "" || txtEngName.Text == "" || txtPortNo.Text == "" || txtServer.Text == "" || txtAOServer.Text == "")
                {
                    System.Windows.Forms.MessageBox.Show("Please enter required data. All fields are required", gs_ProductName + " Conversion",
                                        System.Windows.Forms.MessageBoxButtons.OK,
                                        System.Windows.Forms.MessageBoxIcon.Asterisk);
                    return;
                }
                // Built from the engine name, host and port on the form. The remaining values in
                // the string are fixed.
                string connectionString = "Provider=SAOLEDB.11;UID=dba;PWD=sql;ENG=" + txtEngName.Text.Trim() + ";" +
                        "DBN=archioffice;" +
                        "LINKS=tcpip(host=" + txtAOServer.Text.Trim() + ";Port=" + txtPortNo.Text.Trim() + ";DoBroadcast=Direct;Verify=Yes)";


                //check if A user exist with alll the privileges
                OleDbConnection cnn = null;

                // Groups the privilege rows per user and keeps users where every is_allowed is 1
                // (null counts as 0), none is deleted, status is Active and the user is licensed.
                // TOP 1 returns one such id.
                string commandString = "SELECT TOP 1 U.USER_ID FROM [user] U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                commandString += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1;";

                string adminUser;
                try
                {
                    cnn = new OleDbConnection(connectionString);

                    // A failed open shows the driver's message and returns before any log file or
                    // target database exists.
                    try
                    {
                        cnn.Open();
                    }
                    catch (Exception ax)
                    {
                        MessageBox.Show(ax.Message);
                        return;
                    }

                    OleDbCommand myCommand = new OleDbCommand(commandString);
                    myCommand.Connection = cnn;

                    // ExecuteScalar returns null when the query finds no row. ToString then
                    // throws, and the catch below maps that to an empty adminUser.
                    adminUser = myCommand.ExecuteScalar().ToString();
                    cnn.Close();
                }
                catch (Exception)
                {
                    adminUser = "";
                }
                // An empty result, whether from no qualifying user or from any query error, stops
                // the conversion before anything is created.
                if (adminUser == "")
                {
                    System.Windows.Forms.MessageBox.Show(gs_ShortProductName + " Converter utility has detected that there is no user with all privileges. " +
                        "\r\n Please add atleast one user with all privileges and try again.", gs_ShortProductName + " Converter");
                    return;
                }
                
                bool lbWinAuth = false;
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                if (cmbAuthentication.SelectedIndex == 1)
                {
                    lbWinAuth = true;
                }

                // Opened with append set to true, so a second run writing to the same file adds to
                // it instead of overwriting it.
                StreamWriter FrLogFile = new StreamWriter(gs_LogFile, true);
                FrLogFile.WriteLine("Conversion started on " + DateTime.Now.ToString());

                Cursor.Current = Cursors.WaitCursor;
                lblProgress.Text = "Starting .... ";
                lblProgress.Visible = true;
                // Processes pending messages so the label repaints, since the whole conversion
                // runs on the UI thread.
                Application.DoEvents();
                AONewDB objNewDB = new AONewDB();
                //Set values in new database object
                objNewDB.gb_WindowsAuthentication = lbWinAuth;
                objNewDB.gs_DatabaseName = this.txtDatabase.Text.Trim();
                objNewDB.gs_ServerName = this.txtServer.Text.Trim();
                objNewDB.gs_UserName = this.txtLogin.Text.Trim();
                objNewDB.gs_Password = this.txtPassword.Text.Trim();
                // The create-tables script name contains the Year resource, so it must match a
                // file shipped under the Script folder.
                objNewDB.gs_ScriptPath = Application.StartupPath + "\\Script\\AO" + AOConvertLaunchApp.Properties.Resources.Year + "_CreateTables.sql";
                objNewDB.gs_MasterDBPath = Application.StartupPath + "\\Script\\MasterDB.cdb";
                objNewDB.gb_FromConversion = true;

                lblProgress.Text = "Creating Database. Please wait .... ";
                lblProgress.Visible = true;
                Application.DoEvents();
                FrLogFile.WriteLine("Creating datbase on SQL Server");
                string lsMessage = "";
                // Returns true on success. On failure the message left in lsMessage by ref is
                // shown in the else branch.
                if (objNewDB.gf_CreateDatabase(ref lsMessage))
                {
                    FrLogFile.WriteLine("Database Created sucessfully");
                    Cursor.Current = Cursors.Default;
                    lblProgress.Text = "Database created successfully.";
                    lblProgress.Visible = true;
                    Application.DoEvents();
                    // Holds the UI thread for three seconds so the success text stays visible
                    // before the converter takes over.
                    System.Threading.Thread.Sleep(3000);
                    // Source settings come from the engine fields with g_ConvertFrom fixed at 1.
                    // The converter gets the open log writer, which is closed here only after
                    // StartConversion returns.
                    AOConvert.AOConvertMain objAOConvert = new AOConvert.AOConvertMain(EngOffice);
                    objAOConvert.g_ConvertFrom = 1;
                    objAOConvert.gs_ArchiOfficeServer = txtAOServer.Text.Trim();
                    objAOConvert.gs_ArchiOfficePort = txtPortNo.Text.Trim();
                    objAOConvert.gs_ArchiOfficwENG = txtEngName.Text.Trim();
                    objAOConvert.gs_SQLDB = txtDatabase.Text.Trim();
                    objAOConvert.gs_ServerName = txtServer.Text.Trim();
                    objAOConvert.gs_LoginName = txtLogin.Text;
                    objAOConvert.gs_Password = txtPassword.Text;
                    objAOConvert.gs_isWinAuth = lbWinAuth;
                    objAOConvert.Errfile = FrLogFile;
                    if (chkUserMacPath.Checked == true)
                    {
                        objAOConvert.gb_UseMacPath = true;
                    }

                    lblProgress.Visible = false;
                    Application.DoEvents();
                    // On success the form closes. On failure the converter's progress window is
                    // closed if it was created, and the form stays open for another try.
                    if (objAOConvert.StartConversion() == true)
                    {

                        FrLogFile.WriteLine("Conversion Ends on " + DateTime.Now.ToString());
                        MessageBox.Show("Data converted successfully.");
                        this.Close();
                        Cursor.Current = Cursors.Default;
                    }
                    else
                    {
                        Cursor.Current = Cursors.Default;
                        if (objAOConvert.objProgress != null)
                        {
                            objAOConvert.objProgress.Close();
                        }
                    }

                    FrLogFile.Close();
                }
                else
                {
                    FrLogFile.Close();
                    lblProgress.Visible = false;
                    Application.DoEvents();
                    System.Windows.Forms.MessageBox.Show(lsMessage, gs_ProductName + " Conversion",
                        System.Windows.Forms.MessageBoxButtons.OK,
                        System.Windows.Forms.MessageBoxIcon.Asterisk);
                    Cursor.Current = Cursors.Default;

                }
            }
            catch (Exception exx)
            {
                // Any unexpected exception shows only its stack trace and resets the cursor.
                System.Windows.Forms.MessageBox.Show(exx.StackTrace);
                Cursor.Current = Cursors.Default;
            }
        }

        private void fp_ConvertFromNet()
        {
            try
            {
                string connectionString ;

                // Index 0 is SQL authentication using the repurposed boxes: txtAOServer is the
                // login, txtEngName the password and txtPortNo the database name. Index 1 uses
                // integrated security with only the server and database.
                if (cmbSQLAuth.SelectedIndex == 0)
                {
                    connectionString = "User ID=" + this.txtAOServer.Text + ";Pwd=" + this.txtEngName.Text + ";Data Source="
                        + this.cmbSQLServer.Text + ";database=" + this.txtPortNo.Text + ";Persist Security Info=False;";
                }
                else
                {
                    connectionString = "Server=" + this.cmbSQLServer.Text + ";DataBase=" + this.txtPortNo.Text + ";Integrated Security=SSPI;";
                }

                //check if A user exist with alll the privileges
                System.Data.SqlClient.SqlConnection cnn = null;

                // Same privilege check as the other path, run against the user_table table of the
                // SQL Server source.
                string commandString = "SELECT TOP 1 U.USER_ID FROM [user_table] U INNER JOIN user_security_privilege USP ON U.user_id = USP.user_id group by ";
                commandString += "U.user_id HAVING MIN(ISNULL(is_allowed, 0))=1  AND MAX(ISNULL(is_deleted, 0)) = 0  AND MAX(Status)='Active' And MAX(is_licensed)=1;";

                string adminUser;
                try
                {
                    cnn = new System.Data.SqlClient.SqlConnection(connectionString);

                    try
                    {
                        cnn.Open();
                    }
                    catch(Exception ex)
                    {
                        MessageBox.Show(ex.Message);
                        return;
                    }
                    

                    System.Data.SqlClient.SqlCommand myCommand = new System.Data.SqlClient.SqlCommand(commandString);
                    myCommand.Connection = cnn;

                    // As in the other path, a missing row gives null, and ToString throws into the
                    // catch that sets an empty adminUser.
                    adminUser = myCommand.ExecuteScalar().ToString();
                    cnn.Close();
                }
                catch (Exception)
                {
                    adminUser = "";
                }
                if (adminUser == "")
                {
                    System.Windows.Forms.MessageBox.Show(gs_ShortProductName + " Converter utility has detected that there is no user with all privileges. " +
                        "\r\n Please add atleast one user with all privileges and try again.", gs_ShortProductName + " Converter");
                    return;
                }
                
                bool lbWinAuth = false;
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // This flag describes the target connection from cmbAuthentication. The source
                // connection's authentication comes separately from cmbSQLAuth below.
                if (cmbAuthentication.SelectedIndex == 1)
                {
                    lbWinAuth = true;
                }

                StreamWriter FrLogFile = new StreamWriter(gs_LogFile, true);
                FrLogFile.WriteLine("Conversion started on " + DateTime.Now.ToString());

                Cursor.Current = Cursors.WaitCursor;
                lblProgress.Text = "Starting .... ";
                lblProgress.Visible = true;
                Application.DoEvents();
                AONewDB objNewDB = new AONewDB();
                //Set values in new database object
                objNewDB.gb_WindowsAuthentication = lbWinAuth;
                objNewDB.gs_DatabaseName = this.txtDatabase.Text.Trim();
                objNewDB.gs_ServerName = this.txtServer.Text.Trim();
                objNewDB.gs_UserName = this.txtLogin.Text.Trim();
                objNewDB.gs_Password = this.txtPassword.Text.Trim();
                objNewDB.gs_ScriptPath = Application.StartupPath + "\\Script\\AO" + AOConvertLaunchApp.Properties.Resources.Year + "_CreateTables.sql";
                objNewDB.gs_MasterDBPath = Application.StartupPath + "\\Script\\MasterDB.cdb";
                objNewDB.gb_FromConversion = true;

                lblProgress.Text = "Creating Database. Please wait .... ";
                lblProgress.Visible = true;
                Application.DoEvents();
                FrLogFile.WriteLine("Creating datbase on SQL Server");
                string lsMessage = "";
                if (objNewDB.gf_CreateDatabase(ref lsMessage))
                {
                    FrLogFile.WriteLine("Database Created sucessfully");
                    Cursor.Current = Cursors.Default;
                    lblProgress.Text = "Database created successfully.";
                    lblProgress.Visible = true;
                    Application.DoEvents();
                    System.Threading.Thread.Sleep(3000);
                    AOConvert.AOConvertMain objAOConvert = new AOConvert.AOConvertMain(this.EngOffice);
                    // Resets the labels to their SQL source meanings while the converter's
                    // progress UI is shown.
                    this.lblAOEng.Text = "SQL Server Password:";
                    this.lblAOPort.Text = "Database Name: ";
                    this.lblAOServername.Text = "SQL Server Login:";
                    // Only this path passes the privileged user id found above to the converter.
                    objAOConvert.g_AdminUser = adminUser;
                    // rb2012 sends 2. Every other non-rb2011 selection, including rb2013 and
                    // rb2014, sends 3, independent of the form's g_ConvertFrom.
                    if (this.rb2012.Checked)
                    {
                        objAOConvert.g_ConvertFrom = 2;
                    }
                    else
                    {
                        objAOConvert.g_ConvertFrom = 3;
                    }
                    // Source settings go into the Net-prefixed fields, read from the same
                    // repurposed boxes as the connection string above.
                    objAOConvert.gs_NetSQLDB = this.txtPortNo.Text.Trim();
                    objAOConvert.gs_NetServerName = this.cmbSQLServer.Text;
                    objAOConvert.gs_NetLoginName = this.txtAOServer.Text.Trim();
                    objAOConvert.gs_NetPassword = this.txtEngName.Text;
                    if (cmbSQLAuth.SelectedIndex == 1)
                    {
                        objAOConvert.gs_NetisWinAuth = true;
                    }
                    else
                    {
                        objAOConvert.gs_NetisWinAuth = false;
                    }
                    // Target settings match those given to AONewDB, apart from login and password,
                    // which are passed untrimmed here.
                    objAOConvert.gs_SQLDB = txtDatabase.Text.Trim();
                    objAOConvert.gs_ServerName = txtServer.Text.Trim();
                    objAOConvert.gs_LoginName = txtLogin.Text;
                    objAOConvert.gs_Password = txtPassword.Text;
                    objAOConvert.gs_isWinAuth = lbWinAuth;
                    objAOConvert.Errfile = FrLogFile;
                    if (chkUserMacPath.Checked == true)
                    {
                        objAOConvert.gb_UseMacPath = true;
                    }

                    lblProgress.Visible = false;
                    Application.DoEvents();
                    if (objAOConvert.StartConversion() == true)
                    {

                        FrLogFile.WriteLine("Conversion Ends on " + DateTime.Now.ToString());
                        MessageBox.Show("Data converted successfully.");
                        this.Close();
                        Cursor.Current = Cursors.Default;
                    }
                    else
                    {
                        Cursor.Current = Cursors.Default;
                        if (objAOConvert.objProgress != null)
                        {
                            objAOConvert.objProgress.Close();
                        }
                    }

                    // Closes the log after either result so the file is flushed and released.
                    FrLogFile.Close();
                }
                else
                {
                    FrLogFile.Close();
                    lblProgress.Visible = false;
                    Application.DoEvents();
                    System.Windows.Forms.MessageBox.Show(lsMessage, gs_ProductName + " Conversion",
                        System.Windows.Forms.MessageBoxButtons.OK,
                        System.Windows.Forms.MessageBoxIcon.Asterisk);
                    Cursor.Current = Cursors.Default;

                }
            }
            catch (Exception exx)
            {
                System.Windows.Forms.MessageBox.Show(exx.StackTrace);
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Same enumeration as lblRefreshServerList_Click, but it fills cmbSQLServer, the source
        /// server list shown only for SQL-based sources.
        /// </summary>
        private void lblRefServer_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            //Retrieve the enumerator instance and then the data.
            DataTable dtServers = SqlDataSourceEnumerator.Instance.GetDataSources();

            string serverName = null;
            if (dtServers != null)
            {
                for (int x = 0; x <= dtServers.Rows.Count - 1; x++)
                {
                    //Display the name of the instance if any
                    serverName = dtServers.Rows[x]["ServerName"] + @"\" + dtServers.Rows[x]["InstanceName"];
                    if (this.cmbSQLServer.FindStringExact(serverName) < 0)
                    {
                        this.cmbSQLServer.Items.Add(serverName);
                    }
                }
            }
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose, not during
            // finalization.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Builds the controls and sets their layout and default texts. Default texts include
        /// "localhost" and a port in the source fields, with rb2014 checked. It wires all four
        /// radio buttons to rb2012_CheckedChanged and sets Start and Exit as the accept and cancel
        /// buttons. The form's captions are rewritten in frmTest_Load after this runs.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmTest));
            this.btExit = new System.Windows.Forms.Button();
            this.btnSendToAO = new System.Windows.Forms.Button();
            this.lblAOEng = new System.Windows.Forms.Label();
            this.lblAOPort = new System.Windows.Forms.Label();
            this.txtEngName = new System.Windows.Forms.TextBox();
            this.txtPortNo = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.lblLogin = new System.Windows.Forms.Label();
            this.lblPasword = new System.Windows.Forms.Label();
            this.txtDatabase = new System.Windows.Forms.TextBox();
            this.txtPassword = new System.Windows.Forms.TextBox();
            this.cmbAuthentication = new System.Windows.Forms.ComboBox();
            this.lblAODatabaseName = new System.Windows.Forms.Label();
            this.txtLogin = new System.Windows.Forms.TextBox();
            this.grpConvertFrom = new System.Windows.Forms.GroupBox();
            this.lblRefServer = new System.Windows.Forms.Label();
            this.lblSQLServer = new System.Windows.Forms.Label();
            this.cmbSQLServer = new System.Windows.Forms.ComboBox();
            this.cmbSQLAuth = new System.Windows.Forms.ComboBox();
            this.lblSQLAuth = new System.Windows.Forms.Label();
            this.txtAOServer = new System.Windows.Forms.TextBox();
            this.lblAOServername = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lblRefreshServerList = new System.Windows.Forms.Label();
            this.txtServer = new System.Windows.Forms.ComboBox();
            this.lblProgress = new System.Windows.Forms.Label();
            this.chkUserMacPath = new System.Windows.Forms.CheckBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.txtDocTemplate = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.txtProjContactDoc = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.rb2013 = new System.Windows.Forms.RadioButton();
            this.rb2014 = new System.Windows.Forms.RadioButton();
            this.rb2012 = new System.Windows.Forms.RadioButton();
            this.rb2011 = new System.Windows.Forms.RadioButton();
            this.grpConvertFrom.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.SuspendLayout();
            // 
            // btExit
            // 
            this.btExit.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btExit.Location = new System.Drawing.Point(363, 420);
            this.btExit.Name = "btExit";
            this.btExit.Size = new System.Drawing.Size(86, 28);
            this.btExit.TabIndex = 16;
            this.btExit.Text = "Exit";
            this.btExit.UseVisualStyleBackColor = true;
            this.btExit.Click += new System.EventHandler(this.btExit_Click);
            // 
            // btnSendToAO
            // 
            this.btnSendToAO.Location = new System.Drawing.Point(455, 420);
            this.btnSendToAO.Name = "btnSendToAO";
            this.btnSendToAO.Size = new System.Drawing.Size(86, 28);
            this.btnSendToAO.TabIndex = 15;
            this.btnSendToAO.Text = "Start";
            this.btnSendToAO.UseVisualStyleBackColor = true;
            this.btnSendToAO.Click += new System.EventHandler(this.btnSendToAO_Click);
            // 
            // lblAOEng
            // 
            this.lblAOEng.Location = new System.Drawing.Point(27, 101);
            this.lblAOEng.Name = "lblAOEng";
            this.lblAOEng.Size = new System.Drawing.Size(160, 13);
            this.lblAOEng.TabIndex = 20;
            this.lblAOEng.Text = "ArchiOffice Engine:";
            this.lblAOEng.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblAOPort
            // 
            this.lblAOPort.Location = new System.Drawing.Point(27, 125);
            this.lblAOPort.Name = "lblAOPort";
            this.lblAOPort.Size = new System.Drawing.Size(160, 13);
            this.lblAOPort.TabIndex = 20;
            this.lblAOPort.Text = "ArchiOffice Port:";
            this.lblAOPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtEngName
            // 
            this.txtEngName.Location = new System.Drawing.Point(194, 97);
            this.txtEngName.Name = "txtEngName";
            this.txtEngName.Size = new System.Drawing.Size(296, 20);
            this.txtEngName.TabIndex = 7;
            this.txtEngName.Text = "archioffice2011";
            // 
            // txtPortNo
            // 
            this.txtPortNo.Location = new System.Drawing.Point(194, 121);
            this.txtPortNo.Name = "txtPortNo";
            this.txtPortNo.Size = new System.Drawing.Size(296, 20);
            this.txtPortNo.TabIndex = 8;
            this.txtPortNo.Text = "5555";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(26, 43);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(163, 13);
            this.label3.TabIndex = 20;
            this.label3.Text = "SQL Server Authentication:";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(26, 17);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(163, 13);
            this.label4.TabIndex = 20;
            this.label4.Text = "SQL Server Name:";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblLogin
            // 
            this.lblLogin.Location = new System.Drawing.Point(26, 69);
            this.lblLogin.Name = "lblLogin";
            this.lblLogin.Size = new System.Drawing.Size(163, 13);
            this.lblLogin.TabIndex = 20;
            this.lblLogin.Text = "SQL Server Login:";
            this.lblLogin.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblPasword
            // 
            this.lblPasword.Location = new System.Drawing.Point(26, 96);
            this.lblPasword.Name = "lblPasword";
            this.lblPasword.Size = new System.Drawing.Size(163, 13);
            this.lblPasword.TabIndex = 20;
            this.lblPasword.Text = "SQL Server Password:";
            this.lblPasword.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtDatabase
            // 
            this.txtDatabase.Location = new System.Drawing.Point(196, 117);
            this.txtDatabase.Name = "txtDatabase";
            this.txtDatabase.Size = new System.Drawing.Size(296, 20);
            this.txtDatabase.TabIndex = 13;
            // 
            // txtPassword
            // 
            this.txtPassword.Location = new System.Drawing.Point(196, 92);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.Size = new System.Drawing.Size(296, 20);
            this.txtPassword.TabIndex = 12;
            this.txtPassword.UseSystemPasswordChar = true;
            // 
            // cmbAuthentication
            // 
            this.cmbAuthentication.FormattingEnabled = true;
            this.cmbAuthentication.Items.AddRange(new object[] {
            "SQL Server Authentication",
            "Windows Authentication"});
            this.cmbAuthentication.Location = new System.Drawing.Point(196, 39);
            this.cmbAuthentication.Name = "cmbAuthentication";
            this.cmbAuthentication.Size = new System.Drawing.Size(296, 21);
            this.cmbAuthentication.Sorted = true;
            this.cmbAuthentication.TabIndex = 10;
            this.cmbAuthentication.SelectedIndexChanged += new System.EventHandler(this.cmbAuthentication_SelectedIndexChanged);
            // 
            // lblAODatabaseName
            // 
            this.lblAODatabaseName.Location = new System.Drawing.Point(26, 119);
            this.lblAODatabaseName.Name = "lblAODatabaseName";
            this.lblAODatabaseName.Size = new System.Drawing.Size(163, 16);
            this.lblAODatabaseName.TabIndex = 20;
            this.lblAODatabaseName.Text = "ArchiOffice 2015 Database:";
            this.lblAODatabaseName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtLogin
            // 
            this.txtLogin.Location = new System.Drawing.Point(196, 65);
            this.txtLogin.Name = "txtLogin";
            this.txtLogin.Size = new System.Drawing.Size(296, 20);
            this.txtLogin.TabIndex = 11;
            // 
            // grpConvertFrom
            // 
            this.grpConvertFrom.Controls.Add(this.lblRefServer);
            this.grpConvertFrom.Controls.Add(this.lblSQLServer);
            this.grpConvertFrom.Controls.Add(this.cmbSQLServer);
            this.grpConvertFrom.Controls.Add(this.cmbSQLAuth);
            this.grpConvertFrom.Controls.Add(this.lblSQLAuth);
            this.grpConvertFrom.Controls.Add(this.txtAOServer);
            this.grpConvertFrom.Controls.Add(this.lblAOServername);
            this.grpConvertFrom.Controls.Add(this.txtEngName);
            this.grpConvertFrom.Controls.Add(this.lblAOEng);
            this.grpConvertFrom.Controls.Add(this.lblAOPort);
            this.grpConvertFrom.Controls.Add(this.txtPortNo);
            this.grpConvertFrom.Location = new System.Drawing.Point(12, 97);
            this.grpConvertFrom.Name = "grpConvertFrom";
            this.grpConvertFrom.Size = new System.Drawing.Size(529, 152);
            this.grpConvertFrom.TabIndex = 2;
            this.grpConvertFrom.TabStop = false;
            this.grpConvertFrom.Text = "ArchiOffice 2010 or 2011 or 2012:";
            // 
            // lblRefServer
            // 
            this.lblRefServer.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblRefServer.Image = ((System.Drawing.Image)(resources.GetObject("lblRefServer.Image")));
            this.lblRefServer.Location = new System.Drawing.Point(496, 20);
            this.lblRefServer.Name = "lblRefServer";
            this.lblRefServer.Size = new System.Drawing.Size(22, 16);
            this.lblRefServer.TabIndex = 4;
            this.lblRefServer.Click += new System.EventHandler(this.lblRefServer_Click);
            // 
            // lblSQLServer
            // 
            this.lblSQLServer.Location = new System.Drawing.Point(24, 22);
            this.lblSQLServer.Name = "lblSQLServer";
            this.lblSQLServer.Size = new System.Drawing.Size(163, 13);
            this.lblSQLServer.TabIndex = 28;
            this.lblSQLServer.Text = "SQL Server Name:";
            this.lblSQLServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cmbSQLServer
            // 
            this.cmbSQLServer.FormattingEnabled = true;
            this.cmbSQLServer.Location = new System.Drawing.Point(194, 18);
            this.cmbSQLServer.Name = "cmbSQLServer";
            this.cmbSQLServer.Size = new System.Drawing.Size(296, 21);
            this.cmbSQLServer.Sorted = true;
            this.cmbSQLServer.TabIndex = 3;
            // 
            // cmbSQLAuth
            // 
            this.cmbSQLAuth.FormattingEnabled = true;
            this.cmbSQLAuth.Items.AddRange(new object[] {
            "SQL Server Authentication",
            "Windows Authentication"});
            this.cmbSQLAuth.Location = new System.Drawing.Point(194, 44);
            this.cmbSQLAuth.Name = "cmbSQLAuth";
            this.cmbSQLAuth.Size = new System.Drawing.Size(296, 21);
            this.cmbSQLAuth.Sorted = true;
            this.cmbSQLAuth.TabIndex = 5;
            // 
            // lblSQLAuth
            // 
            this.lblSQLAuth.Location = new System.Drawing.Point(24, 48);
            this.lblSQLAuth.Name = "lblSQLAuth";
            this.lblSQLAuth.Size = new System.Drawing.Size(163, 13);
            this.lblSQLAuth.TabIndex = 27;
            this.lblSQLAuth.Text = "SQL Server Authentication:";
            this.lblSQLAuth.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtAOServer
            // 
            this.txtAOServer.Location = new System.Drawing.Point(194, 71);
            this.txtAOServer.Name = "txtAOServer";
            this.txtAOServer.Size = new System.Drawing.Size(296, 20);
            this.txtAOServer.TabIndex = 6;
            this.txtAOServer.Text = "localhost";
            // 
            // lblAOServername
            // 
            this.lblAOServername.Location = new System.Drawing.Point(27, 75);
            this.lblAOServername.Name = "lblAOServername";
            this.lblAOServername.Size = new System.Drawing.Size(160, 13);
            this.lblAOServername.TabIndex = 22;
            this.lblAOServername.Text = "ArchiOffice Server Name:";
            this.lblAOServername.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lblRefreshServerList);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.lblLogin);
            this.groupBox1.Controls.Add(this.txtServer);
            this.groupBox1.Controls.Add(this.cmbAuthentication);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.txtLogin);
            this.groupBox1.Controls.Add(this.txtPassword);
            this.groupBox1.Controls.Add(this.lblPasword);
            this.groupBox1.Controls.Add(this.lblAODatabaseName);
            this.groupBox1.Controls.Add(this.txtDatabase);
            this.groupBox1.Location = new System.Drawing.Point(11, 255);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(529, 152);
            this.groupBox1.TabIndex = 9;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "ArchiOffice 2015 :";
            // 
            // lblRefreshServerList
            // 
            this.lblRefreshServerList.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblRefreshServerList.Image = ((System.Drawing.Image)(resources.GetObject("lblRefreshServerList.Image")));
            this.lblRefreshServerList.Location = new System.Drawing.Point(498, 15);
            this.lblRefreshServerList.Name = "lblRefreshServerList";
            this.lblRefreshServerList.Size = new System.Drawing.Size(22, 16);
            this.lblRefreshServerList.TabIndex = 24;
            this.lblRefreshServerList.Click += new System.EventHandler(this.lblRefreshServerList_Click);
            // 
            // txtServer
            // 
            this.txtServer.FormattingEnabled = true;
            this.txtServer.Location = new System.Drawing.Point(196, 13);
            this.txtServer.Name = "txtServer";
            this.txtServer.Size = new System.Drawing.Size(296, 21);
            this.txtServer.Sorted = true;
            this.txtServer.TabIndex = 9;
            this.txtServer.SelectedIndexChanged += new System.EventHandler(this.cmbAuthentication_SelectedIndexChanged);
            // 
            // lblProgress
            // 
            this.lblProgress.AutoSize = true;
            this.lblProgress.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblProgress.ForeColor = System.Drawing.Color.Blue;
            this.lblProgress.Location = new System.Drawing.Point(14, 397);
            this.lblProgress.MinimumSize = new System.Drawing.Size(250, 0);
            this.lblProgress.Name = "lblProgress";
            this.lblProgress.Size = new System.Drawing.Size(250, 13);
            this.lblProgress.TabIndex = 23;
            // 
            // chkUserMacPath
            // 
            this.chkUserMacPath.AutoSize = true;
            this.chkUserMacPath.Location = new System.Drawing.Point(11, 413);
            this.chkUserMacPath.Name = "chkUserMacPath";
            this.chkUserMacPath.Size = new System.Drawing.Size(158, 17);
            this.chkUserMacPath.TabIndex = 14;
            this.chkUserMacPath.Text = "Documents are on Mac OS.";
            this.chkUserMacPath.UseVisualStyleBackColor = true;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.txtDocTemplate);
            this.groupBox2.Controls.Add(this.label6);
            this.groupBox2.Controls.Add(this.txtProjContactDoc);
            this.groupBox2.Controls.Add(this.label8);
            this.groupBox2.Location = new System.Drawing.Point(15, 460);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(529, 90);
            this.groupBox2.TabIndex = 21;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "ArchiOffice Document Paths :";
            this.groupBox2.Visible = false;
            // 
            // txtDocTemplate
            // 
            this.txtDocTemplate.Location = new System.Drawing.Point(195, 28);
            this.txtDocTemplate.Name = "txtDocTemplate";
            this.txtDocTemplate.Size = new System.Drawing.Size(296, 20);
            this.txtDocTemplate.TabIndex = 21;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(29, 32);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(160, 13);
            this.label6.TabIndex = 22;
            this.label6.Text = "Document Templates Location:";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtProjContactDoc
            // 
            this.txtProjContactDoc.Location = new System.Drawing.Point(195, 56);
            this.txtProjContactDoc.Name = "txtProjContactDoc";
            this.txtProjContactDoc.Size = new System.Drawing.Size(296, 20);
            this.txtProjContactDoc.TabIndex = 0;
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(6, 55);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(183, 16);
            this.label8.TabIndex = 20;
            this.label8.Text = "Project/Contact Document Location:";
            this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.rb2013);
            this.groupBox3.Controls.Add(this.rb2014);
            this.groupBox3.Controls.Add(this.rb2012);
            this.groupBox3.Controls.Add(this.rb2011);
            this.groupBox3.Location = new System.Drawing.Point(12, 6);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(528, 85);
            this.groupBox3.TabIndex = 1;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Conversion from:";
            // 
            // rb2013
            // 
            this.rb2013.Location = new System.Drawing.Point(27, 47);
            this.rb2013.Name = "rb2013";
            this.rb2013.Size = new System.Drawing.Size(153, 24);
            this.rb2013.TabIndex = 2;
            this.rb2013.Text = "ArchiOffice 2013";
            this.rb2013.UseVisualStyleBackColor = true;
            this.rb2013.CheckedChanged += new System.EventHandler(this.rb2012_CheckedChanged);
            // 
            // rb2014
            // 
            this.rb2014.Checked = true;
            this.rb2014.Location = new System.Drawing.Point(219, 47);
            this.rb2014.Name = "rb2014";
            this.rb2014.Size = new System.Drawing.Size(153, 24);
            this.rb2014.TabIndex = 2;
            this.rb2014.TabStop = true;
            this.rb2014.Text = "ArchiOffice 2014";
            this.rb2014.UseVisualStyleBackColor = true;
            this.rb2014.CheckedChanged += new System.EventHandler(this.rb2012_CheckedChanged);
            // 
            // rb2012
            // 
            this.rb2012.Location = new System.Drawing.Point(219, 17);
            this.rb2012.Name = "rb2012";
            this.rb2012.Size = new System.Drawing.Size(153, 24);
            this.rb2012.TabIndex = 2;
            this.rb2012.Text = "ArchiOffice 2012";
            this.rb2012.UseVisualStyleBackColor = true;
            this.rb2012.CheckedChanged += new System.EventHandler(this.rb2012_CheckedChanged);
            // 
            // rb2011
            // 
            this.rb2011.Location = new System.Drawing.Point(27, 17);
            this.rb2011.Name = "rb2011";
            this.rb2011.Size = new System.Drawing.Size(178, 24);
            this.rb2011.TabIndex = 1;
            this.rb2011.Text = "ArchiOffice 2010/ 2011";
            this.rb2011.UseVisualStyleBackColor = true;
            this.rb2011.CheckedChanged += new System.EventHandler(this.rb2012_CheckedChanged);
            // 
            // frmTest
            // 
            this.AcceptButton = this.btnSendToAO;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Linen;
            this.CancelButton = this.btExit;
            this.ClientSize = new System.Drawing.Size(544, 456);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.chkUserMacPath);
            this.Controls.Add(this.lblProgress);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.grpConvertFrom);
            this.Controls.Add(this.btExit);
            this.Controls.Add(this.btnSendToAO);
            this.Controls.Add(this.groupBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmTest";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ArchiOffice Conversion Tool";
            this.Load += new System.EventHandler(this.frmTest_Load);
            this.grpConvertFrom.ResumeLayout(false);
            this.grpConvertFrom.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

    
    }
}
