/*
 * Shows a small borderless, half-transparent, topmost "Loading" alert whose label animates its
 * trailing dots once per second. The timer starts enabled as the form is built, and each tick
 * rewrites the label through NewText and CountDotLine. When typeLoad is non-zero, each tick also
 * checks Program.account and stops the timer and hides the form once the connection counters
 * allow.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using GARVAVIK;

namespace GARVAVIK
{
    public class FrmLoginAlert : Form
    {
        private PictureBox pbConnecting;
        public Timer tmConnecting;
        public Label lbLoad;
        private IContainer components = null;

        /// <summary>
        /// Zero keeps the alert showing until something else hides it; any other value lets the
        /// tick hide it. The constructor sets zero, so callers change this public field afterward.
        /// </summary>
        public byte typeLoad;
        public FrmLoginAlert()
        {
            InitializeComponent();
            typeLoad = 0;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            this.pbConnecting = new PictureBox();
            this.tmConnecting = new Timer(this.components);
            this.lbLoad = new Label();
            ((ISupportInitialize)(this.pbConnecting)).BeginInit();
            this.SuspendLayout();
            // 
            // pbConnecting
            // 
            this.pbConnecting.BackColor = Color.Transparent;
            this.pbConnecting.Image = GARVAVIK.Properties.Resources.Default;
            this.pbConnecting.Location = new Point(7, 24);
            this.pbConnecting.Name = "pbConnecting";
            this.pbConnecting.Size = new Size(100, 100);
            this.pbConnecting.SizeMode = PictureBoxSizeMode.AutoSize;
            this.pbConnecting.TabIndex = 0;
            this.pbConnecting.TabStop = false;
            // 
            // tmConnecting
            // 
            this.tmConnecting.Enabled = true;
            this.tmConnecting.Interval = 1000;
            this.tmConnecting.Tick += new EventHandler(this.tmConnecting_Tick);
            // 
            // lbLoad
            // 
            this.lbLoad.AutoSize = true;
            this.lbLoad.Font = new Font("Tahoma", 9.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lbLoad.ForeColor = Color.Blue;
            this.lbLoad.Location = new Point(12, 3);
            this.lbLoad.Name = "lbLoad";
            this.lbLoad.Size = new Size(70, 16);
            this.lbLoad.TabIndex = 1;
            this.lbLoad.Text = "Loading...";
            // 
            // FrmLoginAlert
            // 
            this.AutoScaleDimensions = new SizeF(6F, 12F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.White;
            this.ClientSize = new Size(93, 21);
            this.Controls.Add(this.lbLoad);
            this.Controls.Add(this.pbConnecting);
            this.FormBorderStyle = FormBorderStyle.None;
            this.Name = "FrmLoginAlert";
            this.Opacity = 0.5;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.Manual;
            this.TopMost = true;
            this.TransparencyKey = Color.White;
            ((ISupportInitialize)(this.pbConnecting)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void tmConnecting_Tick(object sender, EventArgs e)
        {
            lbLoad.Text = NewText(lbLoad.Text);
            if (typeLoad == 0)
            {
                
            }
            else
            {
                // The alert stays up only while nothing is connected and at least one account is
                // still connecting.
                if (Program.account.NumberAccountConnected > 0 || Program.account.NumberAccountOnConnecting == 0)
                {
                    tmConnecting.Stop();
                    this.Visible = false;
                }
            }
        }
        /// <summary>
        /// Đếm các dấu chấm xuất hiện trênj lbloading
        /// </summary>
        /// <param name="strValue">string chứa lbloading</param>
        /// <returns>trả về số dấu chấm</returns>
        private int CountDotLine(string strValue)
        {
            int count = 0;
            for (int i = 0; i < strValue.Length; i++)
            {
                if (strValue[i] == '.')
                {
                    count++;
                }
            }
            return count;
        }
        /// <summary>
        /// Tăng thêm 1 dấu chấm trên lbLoading
        /// </summary>
        /// <param name="strText">nội dung label lbLoading</param>
        /// <returns>trả về chuỗi mới</returns>
        private string NewText(string strText)
        {
            string str = strText;
            int indexDot = strText.IndexOf(".");
            str = str.Remove(indexDot);
            // The dot count picks the next ending, cycling one, two, three, then back to one:
            // "Loading..." is cut to "Loading" and becomes "Loading.".
            switch (CountDotLine(strText))
            {
                case 1:
                    str += "..";
                    break;
                case 2:
                    str += "...";
                    break;
                case 3:
                    str += ".";
                    break;
            }
            return str;
        }
    }
}
