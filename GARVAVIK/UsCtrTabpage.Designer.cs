namespace GARVAVIK
{
    partial class UsCtrTabpage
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

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblInfor = new System.Windows.Forms.Label();
            this.rtbHistory = new System.Windows.Forms.RichTextBox();
            this.vScrollBar1 = new System.Windows.Forms.VScrollBar();
            this.pnAvatar = new System.Windows.Forms.Panel();
            this.pbFriend = new System.Windows.Forms.PictureBox();
            this.pbMine = new System.Windows.Forms.PictureBox();
            this.pnInput = new System.Windows.Forms.Panel();
            this.rtbInput = new System.Windows.Forms.RichTextBox();
            this.btSend = new System.Windows.Forms.Button();
            this.btFont = new System.Windows.Forms.Button();
            this.lblStatus = new System.Windows.Forms.Label();
            this.pnAvatar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbFriend)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbMine)).BeginInit();
            this.pnInput.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblInfor
            // 
            this.lblInfor.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblInfor.Name = "lblInfor";
            this.lblInfor.Size = new System.Drawing.Size(420, 20);
            this.lblInfor.TabIndex = 0;
            this.lblInfor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // rtbHistory
            // 
            this.rtbHistory.BackColor = System.Drawing.Color.White;
            this.rtbHistory.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbHistory.Name = "rtbHistory";
            this.rtbHistory.ReadOnly = true;
            this.rtbHistory.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None;
            this.rtbHistory.TabIndex = 1;
            this.rtbHistory.TabStop = false;
            this.rtbHistory.Text = "";
            // 
            // vScrollBar1
            // 
            this.vScrollBar1.Dock = System.Windows.Forms.DockStyle.Right;
            this.vScrollBar1.LargeChange = 1;
            this.vScrollBar1.Maximum = 0;
            this.vScrollBar1.Name = "vScrollBar1";
            this.vScrollBar1.Size = new System.Drawing.Size(17, 200);
            this.vScrollBar1.Scroll += new System.Windows.Forms.ScrollEventHandler(this.vScrollBar1_Scroll);
            // 
            // pnAvatar
            // 
            this.pnAvatar.Controls.Add(this.pbMine);
            this.pnAvatar.Controls.Add(this.pbFriend);
            this.pnAvatar.Dock = System.Windows.Forms.DockStyle.Right;
            this.pnAvatar.Name = "pnAvatar";
            this.pnAvatar.Size = new System.Drawing.Size(100, 200);
            // 
            // pbFriend
            // 
            this.pbFriend.Dock = System.Windows.Forms.DockStyle.Top;
            this.pbFriend.Name = "pbFriend";
            this.pbFriend.Size = new System.Drawing.Size(100, 96);
            this.pbFriend.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pbFriend.TabStop = false;
            // 
            // pbMine
            // 
            this.pbMine.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pbMine.Name = "pbMine";
            this.pbMine.Size = new System.Drawing.Size(100, 96);
            this.pbMine.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pbMine.TabStop = false;
            // 
            // pnInput
            // 
            this.pnInput.Controls.Add(this.rtbInput);
            this.pnInput.Controls.Add(this.btSend);
            this.pnInput.Controls.Add(this.btFont);
            this.pnInput.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnInput.Name = "pnInput";
            this.pnInput.Size = new System.Drawing.Size(420, 70);
            // 
            // rtbInput
            // 
            this.rtbInput.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbInput.Name = "rtbInput";
            this.rtbInput.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
            this.rtbInput.TabIndex = 2;
            this.rtbInput.Text = "";
            this.rtbInput.KeyDown += new System.Windows.Forms.KeyEventHandler(this.rtbInput_KeyDown);
            this.rtbInput.TextChanged += new System.EventHandler(this.rtbInput_TextChanged);
            // 
            // btSend
            // 
            this.btSend.Dock = System.Windows.Forms.DockStyle.Right;
            this.btSend.Name = "btSend";
            this.btSend.Size = new System.Drawing.Size(70, 70);
            this.btSend.TabIndex = 3;
            this.btSend.Text = "Send";
            this.btSend.UseVisualStyleBackColor = true;
            // 
            // btFont
            // 
            this.btFont.Dock = System.Windows.Forms.DockStyle.Left;
            this.btFont.Name = "btFont";
            this.btFont.Size = new System.Drawing.Size(40, 70);
            this.btFont.TabIndex = 4;
            this.btFont.Text = "Font";
            this.btFont.UseVisualStyleBackColor = true;
            this.btFont.Click += new System.EventHandler(this.btFont_Click);
            // 
            // lblStatus
            // 
            this.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(420, 18);
            this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // UsCtrTabpage
            // 
            this.Controls.Add(this.rtbHistory);
            this.Controls.Add(this.vScrollBar1);
            this.Controls.Add(this.pnAvatar);
            this.Controls.Add(this.lblInfor);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.pnInput);
            this.Font = new System.Drawing.Font("MS UI Gothic",
                                                9.75F,
                                                System.Drawing.FontStyle.Regular,
                                                System.Drawing.GraphicsUnit.Point,
                                                ((byte)(0)));
            this.Name = "UsCtrTabpage";
            this.Size = new System.Drawing.Size(420, 320);
            this.pnAvatar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbFriend)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbMine)).EndInit();
            this.pnInput.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        public System.Windows.Forms.Label lblInfor;
        private System.Windows.Forms.RichTextBox rtbHistory;
        public System.Windows.Forms.VScrollBar vScrollBar1;
        private System.Windows.Forms.Panel pnAvatar;
        private System.Windows.Forms.PictureBox pbFriend;
        private System.Windows.Forms.PictureBox pbMine;
        private System.Windows.Forms.Panel pnInput;
        public System.Windows.Forms.RichTextBox rtbInput;
        public System.Windows.Forms.Button btSend;
        public System.Windows.Forms.Button btFont;
        internal System.Windows.Forms.Label lblStatus;
    }
}
