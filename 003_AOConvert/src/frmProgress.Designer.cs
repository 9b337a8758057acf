namespace AOConvert
{
    partial class frmProgress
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
            this.lblTableName = new System.Windows.Forms.Label();
            this.progTables = new System.Windows.Forms.ProgressBar();
            this.txtProg = new System.Windows.Forms.Label();
            this.progRecords = new System.Windows.Forms.ProgressBar();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblTableName
            // 
            this.lblTableName.AutoSize = true;
            this.lblTableName.Location = new System.Drawing.Point(12, 9);
            this.lblTableName.Name = "lblTableName";
            this.lblTableName.Size = new System.Drawing.Size(0, 13);
            this.lblTableName.TabIndex = 0;
            // 
            // progTables
            // 
            this.progTables.Location = new System.Drawing.Point(12, 29);
            this.progTables.Name = "progTables";
            this.progTables.Size = new System.Drawing.Size(400, 20);
            this.progTables.TabIndex = 1;
            // 
            // txtProg
            // 
            this.txtProg.AutoSize = true;
            this.txtProg.Location = new System.Drawing.Point(12, 58);
            this.txtProg.Name = "txtProg";
            this.txtProg.Size = new System.Drawing.Size(0, 13);
            this.txtProg.TabIndex = 2;
            // 
            // progRecords
            // 
            this.progRecords.Location = new System.Drawing.Point(12, 78);
            this.progRecords.Name = "progRecords";
            this.progRecords.Size = new System.Drawing.Size(400, 20);
            this.progRecords.TabIndex = 3;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(337, 110);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // frmProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 145);
            this.ControlBox = false;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.progRecords);
            this.Controls.Add(this.txtProg);
            this.Controls.Add(this.progTables);
            this.Controls.Add(this.lblTableName);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmProgress";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.Label lblTableName;
        public System.Windows.Forms.ProgressBar progTables;
        public System.Windows.Forms.Label txtProg;
        public System.Windows.Forms.ProgressBar progRecords;
        private System.Windows.Forms.Button btnCancel;
    }
}
