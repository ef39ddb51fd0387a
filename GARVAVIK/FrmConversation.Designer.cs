namespace GARVAVIK
{
    partial class FrmConversation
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
            this.tabConversation = new FarsiLibrary.Win.FATabStrip();
            this.tabItemCollection = new GARVAVIK.TabItemHolder();
            this.SuspendLayout();
            // 
            // tabConversation
            // 
            this.tabConversation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabConversation.Name = "tabConversation";
            this.tabConversation.TabIndex = 0;
            this.tabConversation.TabStripItemClosing += new FarsiLibrary.Win.TabStripItemClosingHandler(this.tabConversation_TabStripItemClosing);
            this.tabConversation.TabStripItemSelectionChanged += new FarsiLibrary.Win.TabStripItemChangedHandler(this.tabConversation_TabStripItemSelectionChanged);
            this.tabConversation.ControlAdded += new System.Windows.Forms.ControlEventHandler(this.tabConversation_ControlAdded);
            // 
            // FrmConversation
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(540, 420);
            this.Controls.Add(this.tabConversation);
            this.Font = new System.Drawing.Font("MS UI Gothic",
                                                9.75F,
                                                System.Drawing.FontStyle.Regular,
                                                System.Drawing.GraphicsUnit.Point,
                                                ((byte)(0)));
            this.MinimumSize = new System.Drawing.Size(360, 300);
            this.Name = "FrmConversation";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Conversation";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmConversation_FormClosing);
            this.Move += new System.EventHandler(this.FrmConversation_Move);
            this.ResumeLayout(false);

        }

        #endregion

        public FarsiLibrary.Win.FATabStrip tabConversation;
        public GARVAVIK.TabItemHolder tabItemCollection;
    }
}
