namespace GARVAVIK
{
    partial class FrmAvailableMessage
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmAvailableMessage));
            this.txtAvaMess = new System.Windows.Forms.TextBox();
            this.btOKAvaMess = new System.Windows.Forms.Button();
            this.btCancelAvaMess = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // txtAvaMess
            // 
            this.txtAvaMess.Location = new System.Drawing.Point(9, 8);
            this.txtAvaMess.MaxLength = 100;
            this.txtAvaMess.Multiline = true;
            this.txtAvaMess.Name = "txtAvaMess";
            this.txtAvaMess.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtAvaMess.Size = new System.Drawing.Size(280, 82);
            this.txtAvaMess.TabIndex = 1;
            this.txtAvaMess.TextChanged += new System.EventHandler(this.txtAvaMess_TextChanged);
            // 
            // btOKAvaMess
            // 
            this.btOKAvaMess.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btOKAvaMess.Enabled = false;
            this.btOKAvaMess.Location = new System.Drawing.Point(65, 104);
            this.btOKAvaMess.Name = "btOKAvaMess";
            this.btOKAvaMess.Size = new System.Drawing.Size(76, 23);
            this.btOKAvaMess.TabIndex = 2;
            this.btOKAvaMess.Text = "OK";
            this.btOKAvaMess.UseVisualStyleBackColor = true;
            // 
            // btCancelAvaMess
            // 
            this.btCancelAvaMess.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancelAvaMess.Location = new System.Drawing.Point(159, 104);
            this.btCancelAvaMess.Name = "btCancelAvaMess";
            this.btCancelAvaMess.Size = new System.Drawing.Size(75, 23);
            this.btCancelAvaMess.TabIndex = 3;
            this.btCancelAvaMess.Text = "Cancel";
            this.btCancelAvaMess.UseVisualStyleBackColor = true;
            // 
            // FrmAvailableMessage
            //
            this.AcceptButton = this.btOKAvaMess;
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btCancelAvaMess;
            this.ClientSize = new System.Drawing.Size(299, 135);
            this.Controls.Add(this.btCancelAvaMess);
            this.Controls.Add(this.btOKAvaMess);
            this.Controls.Add(this.txtAvaMess);
            this.Font = new System.Drawing.Font("MS UI Gothic",
                                                9.75F,
                                                System.Drawing.FontStyle.Regular,
                                                System.Drawing.GraphicsUnit.Point,
                                                ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmAvailableMessage";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Available Message";
            this.Move += new System.EventHandler(this.FrmAvailableMessage_Move);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.TextBox txtAvaMess;
        private System.Windows.Forms.Button btOKAvaMess;
        private System.Windows.Forms.Button btCancelAvaMess;

    }
}
