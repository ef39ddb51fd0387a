/*
 * A custom dialog form stands in for the system message box. The overloads that take only text,
 * caption or owner pass the call to MessageBox.Show and store the answer in this form's
 * DialogResult. The overloads that take a MessageBoxButtons value do the work themselves: they set
 * the message and title, fit the width to the message, show and place the matching buttons in one
 * row, then block in ShowDialog. Each button's click handler sets DialogResult, which closes the
 * modal form and becomes the return value. Localized button captions and the skin are applied in
 * the Load handler, which runs inside ShowDialog after the layout is done.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace GARVAVIK
{
    public class OMMessageBox : Form
    {
        /// <summary>
        /// The label sizes itself to its text, so its Width after a new message is assigned sets
        /// the starting form width.
        /// </summary>
        private Label lblMessage;
        /// <summary>
        /// The layout code uses btOk as the reference button: its Width sets the minimum form width
        /// and the button spacing, and its Location.Y gives the row for every button, even when
        /// btOk stays hidden.
        /// </summary>
        private Button btOk;
        private Button btCancel;
        private Button btYes;
        private Button btNo;
        private Button btRetry;
        private Button btAbort;
        private Button btIgnore;
        /// <summary>
        /// Disposed in Dispose when it is not null; InitializeComponent does not assign it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Constructors
        /// <summary>
        /// Only the controls are built here; the captions are swapped for localized text later,
        /// when Load fires.
        /// </summary>
        public OMMessageBox() 
        {
            InitializeComponent();
        }

        #endregion

        #region Public Methods
        /// <summary>
        /// Load runs on the first showing, inside ShowDialog, so these captions replace the
        /// designer texts after Show has placed the buttons and before the user sees them; the skin
        /// is applied last so it covers the final captions.
        /// </summary>
        private void MessageBox_Load(object sender, EventArgs e)
        {
            this.btCancel.Text = Program.Language["Cancel"];
            this.btNo.Text = Program.Language["No"];
            this.btYes.Text = Program.Language["Yes"];
            this.btAbort.Text = Program.Language["Abort"];
            this.btIgnore.Text = Program.Language["Ignore"];
            this.btRetry.Text = Program.Language["Retry"];

            Program.skinCrafter.ApplySkin();
        }
        /// <summary>
        /// This form is not displayed here; the system box does the work and its result is only
        /// kept in DialogResult for the caller to read.
        /// </summary>
        public void Show(string text) 
        {
            this.DialogResult = MessageBox.Show(text);
        }
        /// <summary>
        /// Same as the single-text overload, with the caption passed on as the title.
        /// </summary>
        public void Show(string text,string caption) 
        {
            this.DialogResult = MessageBox.Show(text,caption);
        }
        /// <summary>
        /// The owner goes to the system box, which is displayed relative to that window.
        /// </summary>
        public void Show(IWin32Window owner, string text, string caption) 
        {
            this.DialogResult = MessageBox.Show(owner, text, caption);
        }
        /// <summary>
        /// The message and caption are set before any measuring, because the width math reads the
        /// label's size after the new text. Then only the buttons that match the requested set are
        /// shown and placed, and the call blocks until a button closes the dialog.
        /// </summary>
        public DialogResult Show(string text, string caption, MessageBoxButtons buttons)
        {
            this.lblMessage.Text = text;
            this.Text = caption;
            // The label starts at x = 20, so adding 40 gives about 20 px of margin on each side.
            // For example, a 200 px message gives a 240 px form.
            this.Width = lblMessage.Width + 40;
            switch (buttons)
            {
                case MessageBoxButtons.AbortRetryIgnore:
                    // Three buttons need at least four button widths, which is 280 px with 70 px
                    // buttons. The label is centred again only when the form is widened, because
                    // otherwise its x = 20 already matches the 40 px margin.
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                        this.lblMessage.Location = 
                            new Point((this.Width - this.lblMessage.Width)/2, this.lblMessage.Location.Y);
                    }
                    btAbort.Visible = true;
                    // The three buttons sit around the centre with 10 px gaps. At a width of 280:
                    // left = (280-70)/2-70-10 = 25, middle = 105, right = (280+70)/2+10 = 185.
                    btAbort.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btRetry.Visible = true;
                    // All buttons are 70 wide, so btNo.Width here gives the same centre as
                    // btOk.Width.
                    btRetry.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);            
                    btIgnore.Visible = true;
                    btIgnore.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OK:
                    btOk.Visible = true;
                    // A single button has no minimum width; it is only centred, so with a 240 px
                    // form it lands at (240-70)/2 = 85.
                    btOk.Location = new Point((this.Width - btOk.Width) / 2, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OKCancel:
                    // Two buttons need at least three button widths, which is 210 px.
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location = 
                            new Point((this.Width - this.lblMessage.Width)/2,this.lblMessage.Location.Y);
                    }
                    btOk.Visible = true;
                    // The pair sits 5 px on each side of the centre line. At a width of 210: OK at
                    // 210/2-70-5 = 30 and Cancel at 105+5 = 110, which leaves a 10 px gap.
                    btOk.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.RetryCancel:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btRetry.Visible = true;
                    btRetry.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNo:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNoCancel:
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
            }
            // ShowDialog returns once a click handler has set DialogResult or the user closes the
            // window, and that property is then returned.
            this.ShowDialog();
            return DialogResult;
        }
        /// <summary>
        /// The layout is the same as the overload without an owner. ShowDialog(owner) makes the
        /// CenterParent start position centre the dialog on the given window.
        /// </summary>
        public DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons) 
        {
            this.lblMessage.Text = text;
            this.Text = caption;
            this.Width = lblMessage.Width + 40;
            switch (buttons)
            {
                case MessageBoxButtons.AbortRetryIgnore:
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btAbort.Visible = true;
                    btAbort.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btRetry.Visible = true;
                    btRetry.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);
                    btIgnore.Visible = true;
                    btIgnore.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OK:
                    btOk.Visible = true;
                    btOk.Location = new Point((this.Width - btOk.Width) / 2, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OKCancel:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btOk.Visible = true;
                    btOk.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.RetryCancel:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btRetry.Visible = true;
                    btRetry.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNo:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNoCancel:
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
            }
            // The owner is passed here so the dialog is modal to that window.
            this.ShowDialog(owner);
            return DialogResult;
        }

        /// <summary>
        /// The layout and display are exactly as in the three-argument overload without an owner.
        /// </summary>
        public DialogResult Show(string text, string caption, MessageBoxButtons buttons,MessageBoxIcon icons)
        {
            this.lblMessage.Text = text;
            this.Text = caption;
            this.Width = lblMessage.Width + 40;
            switch (buttons)
            {
                case MessageBoxButtons.AbortRetryIgnore:
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btAbort.Visible = true;
                    btAbort.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btRetry.Visible = true;
                    btRetry.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);
                    btIgnore.Visible = true;
                    btIgnore.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OK:
                    btOk.Visible = true;
                    btOk.Location = new Point((this.Width - btOk.Width) / 2, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OKCancel:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btOk.Visible = true;
                    btOk.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.RetryCancel:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btRetry.Visible = true;
                    btRetry.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNo:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNoCancel:
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                        this.lblMessage.Location =
                            new Point((this.Width - this.lblMessage.Width) / 2, this.lblMessage.Location.Y);
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
            }
            this.ShowDialog();
            return DialogResult;
        }
        /// <summary>
        /// Unlike the other custom overloads, widening the form here does not move the label, so
        /// the message keeps its designer position at x = 20 while the buttons are centred on the
        /// new width.
        /// </summary>
        public DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icons) 
        {
            this.lblMessage.Text = text;
            this.Text = caption;
            this.Width = lblMessage.Width + 40;
            switch (buttons)
            {
                case MessageBoxButtons.AbortRetryIgnore:
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                    }
                    btAbort.Visible = true;
                    btAbort.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btRetry.Visible = true;
                    btRetry.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);
                    btIgnore.Visible = true;
                    btIgnore.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OK:
                    btOk.Visible = true;
                    btOk.Location = new Point((this.Width - btOk.Width) / 2, btOk.Location.Y);
                    break;
                case MessageBoxButtons.OKCancel:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                    }
                    btOk.Visible = true;
                    btOk.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.RetryCancel:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                    }
                    btRetry.Visible = true;
                    btRetry.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNo:
                    if (this.Width < btOk.Width * 3)
                    {
                        this.Width = btOk.Width * 3;
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point(this.Width / 2 - btOk.Width - 5, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point(this.Width / 2 + 5, btOk.Location.Y);
                    break;
                case MessageBoxButtons.YesNoCancel:
                    if (this.Width < btOk.Width * 4)
                    {
                        this.Width = btOk.Width * 4;
                    }
                    btYes.Visible = true;
                    btYes.Location = new Point((this.Width - btOk.Width) / 2 - btOk.Width - 10, btOk.Location.Y);
                    btNo.Visible = true;
                    btNo.Location = new Point((this.Width - btNo.Width) / 2, btOk.Location.Y);
                    btCancel.Visible = true;
                    btCancel.Location = new Point((this.Width + btOk.Width) / 2 + 10, btOk.Location.Y);
                    break;
            }
            // This blocks until a button or the window's close box sets DialogResult.
            this.ShowDialog(owner);
            return DialogResult;
        }

        #endregion

        #region Private Events
        /// <summary>
        /// Because the form is shown modally, assigning DialogResult closes it and ends the pending
        /// ShowDialog call; each handler below works the same way with its own result.
        /// </summary>
        private void btOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
        }

        private void btYes_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Yes;
        }

        private void btNo_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.No;
        }

        private void btCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void btRetry_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Retry;
        }

        private void btAbort_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Abort;
        }

        private void btIgnore_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Ignore;
        }

        
        #endregion

        #region Private Methods
        /// <summary>
        /// Releases the container only on an explicit dispose; the base class then disposes the
        /// child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// All seven buttons start hidden at the same size (70 x 25) on the row y = 49, so the Show
        /// overloads only have to reveal and move the needed ones. The label auto-sizes from (20,
        /// 16). The form has a fixed dialog border, no minimize or maximize box, stays on top and
        /// centres on its parent. Each button's Click event and the form's Load event are wired to
        /// the handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OMMessageBox));
            this.lblMessage = new System.Windows.Forms.Label();
            this.btOk = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.btYes = new System.Windows.Forms.Button();
            this.btNo = new System.Windows.Forms.Button();
            this.btRetry = new System.Windows.Forms.Button();
            this.btAbort = new System.Windows.Forms.Button();
            this.btIgnore = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lblMessage.AutoSize = true;
            this.lblMessage.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.lblMessage.Location = new System.Drawing.Point(20, 16);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(39, 13);
            this.lblMessage.TabIndex = 0;
            this.lblMessage.Text = "label1";
            this.btOk.Location = new System.Drawing.Point(1, 49);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(70, 25);
            this.btOk.TabIndex = 1;
            this.btOk.Text = "&Ok";
            this.btOk.UseVisualStyleBackColor = true;
            this.btOk.Visible = false;
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            this.btCancel.Location = new System.Drawing.Point(225, 49);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(70, 25);
            this.btCancel.TabIndex = 2;
            this.btCancel.Text = "&Cancel";
            this.btCancel.UseVisualStyleBackColor = true;
            this.btCancel.Visible = false;
            this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
            this.btYes.Location = new System.Drawing.Point(75, 49);
            this.btYes.Name = "btYes";
            this.btYes.Size = new System.Drawing.Size(70, 25);
            this.btYes.TabIndex = 3;
            this.btYes.Text = "&Yes";
            this.btYes.UseVisualStyleBackColor = true;
            this.btYes.Visible = false;
            this.btYes.Click += new System.EventHandler(this.btYes_Click);
            this.btNo.Location = new System.Drawing.Point(150, 49);
            this.btNo.Name = "btNo";
            this.btNo.Size = new System.Drawing.Size(70, 25);
            this.btNo.TabIndex = 4;
            this.btNo.Text = "&No";
            this.btNo.UseVisualStyleBackColor = true;
            this.btNo.Visible = false;
            this.btNo.Click += new System.EventHandler(this.btNo_Click);
            this.btRetry.Location = new System.Drawing.Point(300, 49);
            this.btRetry.Name = "btRetry";
            this.btRetry.Size = new System.Drawing.Size(70, 25);
            this.btRetry.TabIndex = 5;
            this.btRetry.Text = "&Retry";
            this.btRetry.UseVisualStyleBackColor = true;
            this.btRetry.Visible = false;
            this.btRetry.Click += new System.EventHandler(this.btRetry_Click);
            this.btAbort.Location = new System.Drawing.Point(375, 49);
            this.btAbort.Name = "btAbort";
            this.btAbort.Size = new System.Drawing.Size(70, 25);
            this.btAbort.TabIndex = 6;
            this.btAbort.Text = "&Abort";
            this.btAbort.UseVisualStyleBackColor = true;
            this.btAbort.Visible = false;
            this.btAbort.Click += new System.EventHandler(this.btAbort_Click);
            this.btIgnore.Location = new System.Drawing.Point(450, 49);
            this.btIgnore.Name = "btIgnore";
            this.btIgnore.Size = new System.Drawing.Size(70, 25);
            this.btIgnore.TabIndex = 7;
            this.btIgnore.Text = "&Ignore";
            this.btIgnore.UseVisualStyleBackColor = true;
            this.btIgnore.Visible = false;
            this.btIgnore.Click += new System.EventHandler(this.btIgnore_Click);
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(519, 72);
            this.Controls.Add(this.btIgnore);
            this.Controls.Add(this.btAbort);
            this.Controls.Add(this.btRetry);
            this.Controls.Add(this.btNo);
            this.Controls.Add(this.btYes);
            this.Controls.Add(this.btCancel);
            this.Controls.Add(this.btOk);
            this.Controls.Add(this.lblMessage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "OMMessageBox";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "ALVELIO Messenger Message !";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.MessageBox_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

    }
}
