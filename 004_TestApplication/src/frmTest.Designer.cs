namespace Test_Application
{
    partial class frmTest
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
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
            this.rb2015 = new System.Windows.Forms.RadioButton();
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
            this.groupBox3.Controls.Add(this.rb2015);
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
            this.rb2013.Location = new System.Drawing.Point(358, 17);
            this.rb2013.Name = "rb2013";
            this.rb2013.Size = new System.Drawing.Size(153, 24);
            this.rb2013.TabIndex = 2;
            this.rb2013.Text = "ArchiOffice 2013";
            this.rb2013.UseVisualStyleBackColor = true;
            this.rb2013.CheckedChanged += new System.EventHandler(this.rb2012_CheckedChanged);
            // 
            // rb2014
            // 
            this.rb2014.Location = new System.Drawing.Point(27, 47);
            this.rb2014.Name = "rb2014";
            this.rb2014.Size = new System.Drawing.Size(153, 24);
            this.rb2014.TabIndex = 2;
            this.rb2014.Text = "ArchiOffice 2014";
            this.rb2014.UseVisualStyleBackColor = true;
            this.rb2014.CheckedChanged += new System.EventHandler(this.rb2012_CheckedChanged);
            // 
            // rb2012
            // 
            this.rb2012.Location = new System.Drawing.Point(205, 17);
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
            // rb2015
            // 
            this.rb2015.Checked = true;
            this.rb2015.Location = new System.Drawing.Point(205, 47);
            this.rb2015.Name = "rb2015";
            this.rb2015.Size = new System.Drawing.Size(153, 24);
            this.rb2015.TabIndex = 3;
            this.rb2015.Text = "ArchiOffice 2015";
            this.rb2015.UseVisualStyleBackColor = true;
            this.rb2015.CheckedChanged += new System.EventHandler(this.rb2012_CheckedChanged);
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

        #endregion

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
        private System.Windows.Forms.ComboBox cmbAuthentication;
        private System.Windows.Forms.Label lblAODatabaseName;
        private System.Windows.Forms.TextBox txtLogin;        
        private System.Windows.Forms.GroupBox grpConvertFrom;
        private System.Windows.Forms.GroupBox groupBox1;      
        private System.Windows.Forms.TextBox txtAOServer;
        private System.Windows.Forms.Label lblAOServername;
        private System.Windows.Forms.Label lblProgress;
        private System.Windows.Forms.CheckBox chkUserMacPath;
        internal System.Windows.Forms.Label lblRefreshServerList;
        private System.Windows.Forms.ComboBox txtServer;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.TextBox txtDocTemplate;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtProjContactDoc;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.RadioButton rb2012;
        private System.Windows.Forms.RadioButton rb2011;
        internal System.Windows.Forms.Label lblRefServer;
        private System.Windows.Forms.Label lblSQLServer;
        private System.Windows.Forms.ComboBox cmbSQLServer;
        private System.Windows.Forms.ComboBox cmbSQLAuth;
        private System.Windows.Forms.Label lblSQLAuth;
        private System.Windows.Forms.RadioButton rb2013;
        private System.Windows.Forms.RadioButton rb2014;
        private System.Windows.Forms.RadioButton rb2015;

    }
}
