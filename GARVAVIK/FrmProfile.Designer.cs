namespace GARVAVIK
{
    partial class FrmProfile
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
            this.components = new System.ComponentModel.Container();
            this.btTitle = new System.Windows.Forms.Button();
            this.pbAvatar = new System.Windows.Forms.PictureBox();
            this.lbContactID = new System.Windows.Forms.Label();
            this.lbStatus = new System.Windows.Forms.Label();
            this.lbAccount = new System.Windows.Forms.Label();
            this.lbAccountID = new System.Windows.Forms.Label();
            this.liveTime = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.pbAvatar)).BeginInit();
            this.SuspendLayout();
            // 
            // btTitle
            // 
            this.btTitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.btTitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btTitle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btTitle.Name = "btTitle";
            this.btTitle.Size = new System.Drawing.Size(230, 24);
            this.btTitle.TabIndex = 0;
            this.btTitle.TabStop = false;
            this.btTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btTitle.UseVisualStyleBackColor = true;
            // 
            // pbAvatar
            // 
            this.pbAvatar.Location = new System.Drawing.Point(6, 30);
            this.pbAvatar.Name = "pbAvatar";
            this.pbAvatar.Size = new System.Drawing.Size(64, 64);
            this.pbAvatar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pbAvatar.TabStop = false;
            // 
            // lbContactID
            // 
            this.lbContactID.AutoEllipsis = true;
            this.lbContactID.Location = new System.Drawing.Point(76, 30);
            this.lbContactID.Name = "lbContactID";
            this.lbContactID.Size = new System.Drawing.Size(148, 16);
            // 
            // lbStatus
            // 
            this.lbStatus.AutoEllipsis = true;
            this.lbStatus.Location = new System.Drawing.Point(76, 48);
            this.lbStatus.Name = "lbStatus";
            this.lbStatus.Size = new System.Drawing.Size(148, 16);
            // 
            // lbAccount
            // 
            this.lbAccount.AutoSize = true;
            this.lbAccount.Location = new System.Drawing.Point(76, 70);
            this.lbAccount.Name = "lbAccount";
            this.lbAccount.Text = "Account:";
            // 
            // lbAccountID
            // 
            this.lbAccountID.AutoEllipsis = true;
            this.lbAccountID.Location = new System.Drawing.Point(76, 86);
            this.lbAccountID.Name = "lbAccountID";
            this.lbAccountID.Size = new System.Drawing.Size(148, 16);
            // 
            // liveTime
            // 
            this.liveTime.Interval = 5000;
            this.liveTime.Tick += new System.EventHandler(this.liveTime_Tick);
            // 
            // FrmProfile
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Info;
            this.ClientSize = new System.Drawing.Size(230, 108);
            this.Controls.Add(this.lbAccountID);
            this.Controls.Add(this.lbAccount);
            this.Controls.Add(this.lbStatus);
            this.Controls.Add(this.lbContactID);
            this.Controls.Add(this.pbAvatar);
            this.Controls.Add(this.btTitle);
            this.Font = new System.Drawing.Font("MS UI Gothic",
                                                9.75F,
                                                System.Drawing.FontStyle.Regular,
                                                System.Drawing.GraphicsUnit.Point,
                                                ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.ControlBox = false;
            this.Name = "FrmProfile";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmProfile_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.pbAvatar)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.Button btTitle;
        public System.Windows.Forms.PictureBox pbAvatar;
        public System.Windows.Forms.Label lbContactID;
        public System.Windows.Forms.Label lbStatus;
        public System.Windows.Forms.Label lbAccount;
        public System.Windows.Forms.Label lbAccountID;
        public System.Windows.Forms.Timer liveTime;
    }
}
