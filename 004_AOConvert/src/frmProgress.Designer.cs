namespace AOConvert
{
    partial class frmProgress
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblTableName = new System.Windows.Forms.Label();
            this.progTables = new System.Windows.Forms.ProgressBar();
            this.txtProg = new System.Windows.Forms.TextBox();
            this.progRecords = new System.Windows.Forms.ProgressBar();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblTableName
            // 
            this.lblTableName.Location = new System.Drawing.Point(12, 12);
            this.lblTableName.Name = "lblTableName";
            this.lblTableName.Size = new System.Drawing.Size(400, 16);
            this.lblTableName.TabIndex = 0;
            // 
            // progTables
            // 
            this.progTables.Location = new System.Drawing.Point(12, 34);
            this.progTables.Name = "progTables";
            this.progTables.Size = new System.Drawing.Size(400, 20);
            this.progTables.TabIndex = 1;
            // 
            // txtProg
            // 
            this.txtProg.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtProg.Location = new System.Drawing.Point(12, 64);
            this.txtProg.Name = "txtProg";
            this.txtProg.ReadOnly = true;
            this.txtProg.Size = new System.Drawing.Size(400, 13);
            this.txtProg.TabIndex = 2;
            this.txtProg.TabStop = false;
            // 
            // progRecords
            // 
            this.progRecords.Location = new System.Drawing.Point(12, 84);
            this.progRecords.Name = "progRecords";
            this.progRecords.Size = new System.Drawing.Size(400, 20);
            this.progRecords.TabIndex = 3;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(326, 114);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(86, 28);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // frmProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 154);
            this.ControlBox = false;
            this.Controls.Add(this.lblTableName);
            this.Controls.Add(this.progTables);
            this.Controls.Add(this.txtProg);
            this.Controls.Add(this.progRecords);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmProgress";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        internal System.Windows.Forms.Label lblTableName;
        internal System.Windows.Forms.ProgressBar progTables;
        internal System.Windows.Forms.TextBox txtProg;
        internal System.Windows.Forms.ProgressBar progRecords;
        private System.Windows.Forms.Button btnCancel;
    }
}
