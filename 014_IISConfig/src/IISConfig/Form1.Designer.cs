namespace IISConfig
{
    partial class Form1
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
            this.lblIISWebSite = new System.Windows.Forms.Label();
            this.cbIISWebSite = new System.Windows.Forms.ComboBox();
            this.btnConfigure = new System.Windows.Forms.Button();
            this.lblVirtualDir = new System.Windows.Forms.Label();
            this.txbVirtualDir = new System.Windows.Forms.TextBox();
            this.lblWebSiteDir = new System.Windows.Forms.Label();
            this.txbWebSiteDir = new System.Windows.Forms.TextBox();
            this.btnWebSiteBrowse = new System.Windows.Forms.Button();
            this.txbMessages = new System.Windows.Forms.TextBox();
            this.btnConfigureWebSite = new System.Windows.Forms.Button();
            this.pbProgress = new System.Windows.Forms.ProgressBar();
            this.lblIISStatus = new System.Windows.Forms.Label();
            this.lblAuthentication = new System.Windows.Forms.Label();
            this.cbAuthentication = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // lblIISWebSite
            // 
            this.lblIISWebSite.AutoSize = true;
            this.lblIISWebSite.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIISWebSite.Location = new System.Drawing.Point(94, 18);
            this.lblIISWebSite.Name = "lblIISWebSite";
            this.lblIISWebSite.Size = new System.Drawing.Size(63, 16);
            this.lblIISWebSite.TabIndex = 0;
            this.lblIISWebSite.Text = "Web Site";
            // 
            // cbIISWebSite
            // 
            this.cbIISWebSite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbIISWebSite.FormattingEnabled = true;
            this.cbIISWebSite.Location = new System.Drawing.Point(172, 13);
            this.cbIISWebSite.Name = "cbIISWebSite";
            this.cbIISWebSite.Size = new System.Drawing.Size(203, 21);
            this.cbIISWebSite.TabIndex = 2;
            // 
            // btnConfigure
            // 
            this.btnConfigure.Location = new System.Drawing.Point(180, 343);
            this.btnConfigure.Name = "btnConfigure";
            this.btnConfigure.Size = new System.Drawing.Size(92, 23);
            this.btnConfigure.TabIndex = 3;
            this.btnConfigure.Text = "Configure IIS";
            this.btnConfigure.UseVisualStyleBackColor = true;
            this.btnConfigure.Click += new System.EventHandler(this.btnConfigure_Click);
            // 
            // lblVirtualDir
            // 
            this.lblVirtualDir.AutoSize = true;
            this.lblVirtualDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVirtualDir.Location = new System.Drawing.Point(55, 53);
            this.lblVirtualDir.Name = "lblVirtualDir";
            this.lblVirtualDir.Size = new System.Drawing.Size(102, 16);
            this.lblVirtualDir.TabIndex = 4;
            this.lblVirtualDir.Text = "Virtual Directory";
            // 
            // txbVirtualDir
            // 
            this.txbVirtualDir.Location = new System.Drawing.Point(172, 53);
            this.txbVirtualDir.Name = "txbVirtualDir";
            this.txbVirtualDir.Size = new System.Drawing.Size(203, 20);
            this.txbVirtualDir.TabIndex = 5;
            // 
            // lblWebSiteDir
            // 
            this.lblWebSiteDir.AutoSize = true;
            this.lblWebSiteDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblWebSiteDir.Location = new System.Drawing.Point(37, 96);
            this.lblWebSiteDir.Name = "lblWebSiteDir";
            this.lblWebSiteDir.Size = new System.Drawing.Size(120, 16);
            this.lblWebSiteDir.TabIndex = 6;
            this.lblWebSiteDir.Text = "Web Site Directory";
            // 
            // txbWebSiteDir
            // 
            this.txbWebSiteDir.Location = new System.Drawing.Point(172, 96);
            this.txbWebSiteDir.Name = "txbWebSiteDir";
            this.txbWebSiteDir.Size = new System.Drawing.Size(311, 20);
            this.txbWebSiteDir.TabIndex = 7;
            // 
            // btnWebSiteBrowse
            // 
            this.btnWebSiteBrowse.Location = new System.Drawing.Point(490, 93);
            this.btnWebSiteBrowse.Name = "btnWebSiteBrowse";
            this.btnWebSiteBrowse.Size = new System.Drawing.Size(75, 23);
            this.btnWebSiteBrowse.TabIndex = 8;
            this.btnWebSiteBrowse.Text = "Browse...";
            this.btnWebSiteBrowse.UseVisualStyleBackColor = true;
            this.btnWebSiteBrowse.Click += new System.EventHandler(this.btnWebSiteBrowse_Click);
            // 
            // txbMessages
            // 
            this.txbMessages.AcceptsReturn = true;
            this.txbMessages.Location = new System.Drawing.Point(40, 237);
            this.txbMessages.Multiline = true;
            this.txbMessages.Name = "txbMessages";
            this.txbMessages.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txbMessages.Size = new System.Drawing.Size(525, 100);
            this.txbMessages.TabIndex = 9;
            // 
            // btnConfigureWebSite
            // 
            this.btnConfigureWebSite.Location = new System.Drawing.Point(323, 342);
            this.btnConfigureWebSite.Name = "btnConfigureWebSite";
            this.btnConfigureWebSite.Size = new System.Drawing.Size(116, 23);
            this.btnConfigureWebSite.TabIndex = 10;
            this.btnConfigureWebSite.Text = "Configure Web Site";
            this.btnConfigureWebSite.UseVisualStyleBackColor = true;
            this.btnConfigureWebSite.Click += new System.EventHandler(this.btnConfigureWebSite_Click);
            // 
            // pbProgress
            // 
            this.pbProgress.Location = new System.Drawing.Point(40, 207);
            this.pbProgress.Name = "pbProgress";
            this.pbProgress.Size = new System.Drawing.Size(525, 23);
            this.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.pbProgress.TabIndex = 11;
            // 
            // lblIISStatus
            // 
            this.lblIISStatus.AutoSize = true;
            this.lblIISStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIISStatus.Location = new System.Drawing.Point(40, 182);
            this.lblIISStatus.Name = "lblIISStatus";
            this.lblIISStatus.Size = new System.Drawing.Size(0, 20);
            this.lblIISStatus.TabIndex = 12;
            // 
            // lblAuthentication
            // 
            this.lblAuthentication.AutoSize = true;
            this.lblAuthentication.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAuthentication.Location = new System.Drawing.Point(66, 132);
            this.lblAuthentication.Name = "lblAuthentication";
            this.lblAuthentication.Size = new System.Drawing.Size(91, 16);
            this.lblAuthentication.TabIndex = 13;
            this.lblAuthentication.Text = "Authentication";
            // 
            // cbAuthentication
            // 
            this.cbAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbAuthentication.FormattingEnabled = true;
            this.cbAuthentication.Location = new System.Drawing.Point(172, 132);
            this.cbAuthentication.Name = "cbAuthentication";
            this.cbAuthentication.Size = new System.Drawing.Size(203, 21);
            this.cbAuthentication.TabIndex = 14;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(580, 375);
            this.Controls.Add(this.cbAuthentication);
            this.Controls.Add(this.lblAuthentication);
            this.Controls.Add(this.lblIISStatus);
            this.Controls.Add(this.pbProgress);
            this.Controls.Add(this.btnConfigureWebSite);
            this.Controls.Add(this.txbMessages);
            this.Controls.Add(this.btnWebSiteBrowse);
            this.Controls.Add(this.txbWebSiteDir);
            this.Controls.Add(this.lblWebSiteDir);
            this.Controls.Add(this.txbVirtualDir);
            this.Controls.Add(this.lblVirtualDir);
            this.Controls.Add(this.btnConfigure);
            this.Controls.Add(this.cbIISWebSite);
            this.Controls.Add(this.lblIISWebSite);
            this.Name = "Form1";
            this.Text = "Configure Web Site";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblIISWebSite;
        private System.Windows.Forms.ComboBox cbIISWebSite;
        private System.Windows.Forms.Button btnConfigure;
        private System.Windows.Forms.Label lblVirtualDir;
        private System.Windows.Forms.TextBox txbVirtualDir;
        private System.Windows.Forms.Label lblWebSiteDir;
        private System.Windows.Forms.TextBox txbWebSiteDir;
        private System.Windows.Forms.Button btnWebSiteBrowse;
        private System.Windows.Forms.TextBox txbMessages;
        private System.Windows.Forms.Button btnConfigureWebSite;
        private System.Windows.Forms.ProgressBar pbProgress;
        private System.Windows.Forms.Label lblIISStatus;
        private System.Windows.Forms.Label lblAuthentication;
        private System.Windows.Forms.ComboBox cbAuthentication;
    }
}
