namespace GARVAVIK
{
    partial class FrmPrivacy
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmPrivacy));
            this.lblInfor = new System.Windows.Forms.Label();
            this.lblSelectUser = new System.Windows.Forms.Label();
            this.btSelectUser = new System.Windows.Forms.Button();
            this.lblPrivacyOption = new System.Windows.Forms.Label();
            this.btPrivacyOption = new System.Windows.Forms.Button();
            this.btClose = new System.Windows.Forms.Button();
            this.ctmPrivacyOption = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.miAllowAll = new System.Windows.Forms.ToolStripMenuItem();
            this.miAllowBelow = new System.Windows.Forms.ToolStripMenuItem();
            this.miBlockAllUsers = new System.Windows.Forms.ToolStripMenuItem();
            this.miblockBelow = new System.Windows.Forms.ToolStripMenuItem();
            this.ctmUser = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.btOK = new System.Windows.Forms.Button();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.ctmPrivacyOption.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblInfor
            // 
            this.lblInfor.AutoSize = true;
            this.lblInfor.Location = new System.Drawing.Point(26, 24);
            this.lblInfor.Name = "lblInfor";
            this.lblInfor.Size = new System.Drawing.Size(303, 13);
            this.lblInfor.TabIndex = 0;
            this.lblInfor.Text = "Changes to privacy settings take effect  immediately";
            // 
            // lblSelectUser
            // 
            this.lblSelectUser.AutoSize = true;
            this.lblSelectUser.Location = new System.Drawing.Point(23, 69);
            this.lblSelectUser.Name = "lblSelectUser";
            this.lblSelectUser.Size = new System.Drawing.Size(101, 13);
            this.lblSelectUser.TabIndex = 1;
            this.lblSelectUser.Text = "Set privacy for : ";
            // 
            // btSelectUser
            // 
            this.btSelectUser.Image = global::GARVAVIK.Properties.Resources.downarrow;
            this.btSelectUser.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btSelectUser.Location = new System.Drawing.Point(171, 62);
            this.btSelectUser.Name = "btSelectUser";
            this.btSelectUser.Size = new System.Drawing.Size(266, 28);
            this.btSelectUser.TabIndex = 2;
            this.btSelectUser.UseVisualStyleBackColor = true;
            this.btSelectUser.Click += new System.EventHandler(this.btSelectUser_Click);
            // 
            // lblPrivacyOption
            // 
            this.lblPrivacyOption.AutoSize = true;
            this.lblPrivacyOption.Location = new System.Drawing.Point(22, 101);
            this.lblPrivacyOption.Name = "lblPrivacyOption";
            this.lblPrivacyOption.Size = new System.Drawing.Size(89, 13);
            this.lblPrivacyOption.TabIndex = 3;
            this.lblPrivacyOption.Text = "Privacy Option";
            // 
            // btPrivacyOption
            // 
            this.btPrivacyOption.Image = global::GARVAVIK.Properties.Resources.downarrow;
            this.btPrivacyOption.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btPrivacyOption.Location = new System.Drawing.Point(171, 96);
            this.btPrivacyOption.Name = "btPrivacyOption";
            this.btPrivacyOption.Size = new System.Drawing.Size(266, 28);
            this.btPrivacyOption.TabIndex = 4;
            this.btPrivacyOption.UseVisualStyleBackColor = true;
            this.btPrivacyOption.Click += new System.EventHandler(this.btPrivacyOption_Click);
            // 
            // btClose
            // 
            this.btClose.Location = new System.Drawing.Point(350, 153);
            this.btClose.Name = "btClose";
            this.btClose.Size = new System.Drawing.Size(87, 23);
            this.btClose.TabIndex = 5;
            this.btClose.Text = "&Close";
            this.btClose.UseVisualStyleBackColor = true;
            this.btClose.Click += new System.EventHandler(this.btClose_Click);
            // 
            // ctmPrivacyOption
            // 
            this.ctmPrivacyOption.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miAllowAll,
            this.miAllowBelow,
            this.miBlockAllUsers,
            this.miblockBelow});
            this.ctmPrivacyOption.Name = "ctmUser";
            this.ctmPrivacyOption.Size = new System.Drawing.Size(222, 92);
            // 
            // miAllowAll
            // 
            this.miAllowAll.Name = "miAllowAll";
            this.miAllowAll.Size = new System.Drawing.Size(221, 22);
            this.miAllowAll.Text = "Allow all users to contact me";
            this.miAllowAll.Click += new System.EventHandler(this.miAllowAll_Click);
            // 
            // miAllowBelow
            // 
            this.miAllowBelow.Name = "miAllowBelow";
            this.miAllowBelow.Size = new System.Drawing.Size(221, 22);
            this.miAllowBelow.Text = "Allow only the users below";
            this.miAllowBelow.Click += new System.EventHandler(this.miAllowBelow_Click);
            // 
            // miBlockAllUsers
            // 
            this.miBlockAllUsers.Name = "miBlockAllUsers";
            this.miBlockAllUsers.Size = new System.Drawing.Size(221, 22);
            this.miBlockAllUsers.Text = "Block all users";
            this.miBlockAllUsers.Click += new System.EventHandler(this.miBlockAllUsers_Click);
            // 
            // miblockBelow
            // 
            this.miblockBelow.Name = "miblockBelow";
            this.miblockBelow.Size = new System.Drawing.Size(221, 22);
            this.miblockBelow.Text = "Block only the users below";
            this.miblockBelow.Click += new System.EventHandler(this.miblockBelow_Click);
            // 
            // ctmUser
            // 
            this.ctmUser.Name = "ctmPrivacyOption";
            this.ctmUser.Size = new System.Drawing.Size(61, 4);
            // 
            // btOK
            // 
            this.btOK.Location = new System.Drawing.Point(231, 153);
            this.btOK.Name = "btOK";
            this.btOK.Size = new System.Drawing.Size(87, 23);
            this.btOK.TabIndex = 5;
            this.btOK.Text = "OK";
            this.btOK.UseVisualStyleBackColor = true;
            this.btOK.Click += new System.EventHandler(this.btOK_Click);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "aim.png");
            this.imageList1.Images.SetKeyName(1, "MSN1.gif");
            this.imageList1.Images.SetKeyName(2, "Skype1.gif");
            // 
            // FrmPrivacy
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(468, 214);
            this.Controls.Add(this.btPrivacyOption);
            this.Controls.Add(this.btSelectUser);
            this.Controls.Add(this.lblSelectUser);
            this.Controls.Add(this.lblPrivacyOption);
            this.Controls.Add(this.lblInfor);
            this.Controls.Add(this.btClose);
            this.Controls.Add(this.btOK);
            this.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmPrivacy";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Privacy";
            this.Move += new System.EventHandler(this.FrmPrivacy_Move);
            this.ctmPrivacyOption.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblInfor;
        private System.Windows.Forms.Label lblSelectUser;
        private System.Windows.Forms.Button btSelectUser;
        private System.Windows.Forms.Label lblPrivacyOption;
        private System.Windows.Forms.Button btPrivacyOption;
        private System.Windows.Forms.Button btClose;
        private System.Windows.Forms.ContextMenuStrip ctmPrivacyOption;
        private System.Windows.Forms.ContextMenuStrip ctmUser;
        private System.Windows.Forms.ToolStripMenuItem miAllowAll;
        private System.Windows.Forms.ToolStripMenuItem miAllowBelow;
        private System.Windows.Forms.ToolStripMenuItem miBlockAllUsers;
        private System.Windows.Forms.ToolStripMenuItem miblockBelow;
        private System.Windows.Forms.Button btOK;
        private System.Windows.Forms.ImageList imageList1;
    }
}
