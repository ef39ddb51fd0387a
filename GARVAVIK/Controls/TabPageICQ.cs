/*
 * Shows a chat with one ICQ contact and sends what the user types. The constructor builds the
 * inner chat control, wires its send button and key handler, and looks up the account and, when it
 * exists, the contact. Key presses send a typing-started notice once per burst and restart a
 * five-second timer, whose tick sends the finished notice. Sending echoes the message, logs it,
 * clears the input and resets the typing state before passing the plain text to ServiceICQ. Every
 * handler catches its own exceptions and logs them through Program.SaveExceptionError.
 */
using System;
using System.Windows.Forms;
using FarsiLibrary.Win;
using GARVAVIK.Services;

namespace GARVAVIK.Controls
{
    /// <summary>
    /// One chat tab for a single ICQ contact. Messages and typing notices go out through the
    /// ServiceICQ of the account; ServiceICQ hands received messages to AddMessage.
    /// </summary>
    public class TabPageICQ : FATabStripItem
    {
        private ServiceICQ iSessICQ;
        private string displayName;     // own display name
        private string screenName;      // own ICQ number
        private string screenNameBuddy; // the contact's ICQ number
        public UsCtrTabpage tabPageICQ;
        public AccountInfo ai;
        public ContactInfo ci;
        private Timer timer;
        private bool typing = false;
        public bool NotExistContact = true;
        private System.ComponentModel.IContainer components = null;

        public TabPageICQ(ServiceICQ _iSessICQ, FrmMain frm, string strDisplayName, string _screenName, string buddyName, string buddyDisplayName)
        {
            try
            {
                // This must run first: it creates the timer that the key handler and SendMessage
                // use.
                InitializeComponent();
                this.iSessICQ = _iSessICQ;
                this.displayName = string.IsNullOrEmpty(strDisplayName) ? _screenName : strDisplayName;
                this.screenName = _screenName;
                this.screenNameBuddy = buddyName;
                // The name joins the two numbers with no separator; for example, "12345" and
                // "67890" give "1234567890".
                this.Name = _screenName + buddyName;
                this.Title = buddyDisplayName + " (ICQ)";

                this.tabPageICQ = new UsCtrTabpage("ICQ", _screenName, buddyName, buddyDisplayName);
                this.Controls.Add(this.tabPageICQ);
                this.tabPageICQ.btSend.Click += new EventHandler(this.btSend_Click);
                this.tabPageICQ.btSend.Enabled = false;
                this.tabPageICQ.rtbInput.KeyDown += new KeyEventHandler(this.rtbInput_KeyDown);

                // The account is found by the own ICQ number together with the service.
                this.ai = Program.account[_screenName, Service.ICQ];
                this.NotExistContact = !Program.contact.Contains(buddyName, this.ai);
                // A contact that is not in the list gets a new ContactInfo that is only held by
                // this tab; it is not added to Program.contact.
                if (this.NotExistContact)
                    this.ci = new ContactInfo(this.ai, buddyName, null, null, null, null, null, null, null);
                else
                    this.ci = Program.contact[buddyName, this.ai];
                this.tabPageICQ.ci = this.ci;
                this.tabPageICQ.ImageSetFriend(this.ci.Avatar);
                this.tabPageICQ.ImageSetMine(Program.imgCurrentAvatar);
            }
            catch (Exception ex)
            {
                // Any error is shown and logged, and construction still completes, so the tab is
                // created even if some fields were left unset.
                MessageBox.Show("ERR contructor tabPageICQ" + ex.Message, "Tab ICQ");
                Program.SaveExceptionError("TabPageICQ", "TabPageICQ", ex.ToString());
            }
        }

        #region Typing
        private void SetupTimer()
        {
            this.timer = new Timer();
            this.timer.Interval = 5000;
            this.timer.Tick += new EventHandler(this.timer_Tick);
            // Stopping the timer on Disposed keeps a tick from sending a notice after the tab has
            // gone.
            this.Disposed += new EventHandler(this._Disposed);
        }

        private void _Disposed(object sender, EventArgs e)
        {
            this.timer.Stop();
        }

        /// <summary>Five seconds without a key: the contact is told the typing has paused.</summary>
        private void timer_Tick(object sender, EventArgs e)
        {
            try
            {
                this.timer.Stop();
                // A finished notice goes out only if a started notice was sent for this burst.
                if (this.typing)
                    this.iSessICQ.sendTypingNotificationICQ_Finished(this.screenNameBuddy);
                this.typing = false;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("timer_Tick", "TabPageICQ", ex.ToString());
            }
        }
        #endregion

        #region Events
        private void rtbInput_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                tabPageICQ.rtbInput.Tag = tabPageICQ.rtbInput.ImeMode;

                // Enter without Ctrl sends the message. Ctrl+Enter falls through, and because 13
                // lies in none of the ranges below it counts neither as a send nor as typing.
                if (e.KeyValue == 13 && !e.Control)
                    this.SendMessage();
                else if ((e.KeyValue >= 48 && e.KeyValue <= 57)
                    || (e.KeyValue >= 65 && e.KeyValue <= 90)
                    || (e.KeyValue >= 96 && e.KeyValue <= 111)
                    || (e.KeyData == Keys.ProcessKey))
                {
                    // Typing notices to a contact missing from the list are sent only when the
                    // NewContact setting allows them.
                    if (!Program.configInfo.TypingNotify.NewContact && this.NotExistContact)
                        return;
                    // The started notice goes out once per burst, and each key restarts the five
                    // seconds.
                    if (!this.typing)
                        this.iSessICQ.sendTypingNotificationICQ_Started(this.screenNameBuddy);
                    this.typing = true;
                    this.timer.Stop();
                    this.timer.Start();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("rtbInput_KeyDown", "TabPageICQ", ex.ToString());
            }
        }

        private void btSend_Click(object sender, EventArgs e)
        {
            try
            {
                this.SendMessage();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btSend_Click", "TabPageICQ", ex.ToString());
            }
        }

        private void TabPageICQ_SizeChanged(object sender, EventArgs e)
        {
            if (this.tabPageICQ != null)
            {
                // The inner chat control is resized to fill the tab on every size change.
                this.tabPageICQ.Height = this.Height;
                this.tabPageICQ.Width = this.Width;
            }
        }
        #endregion

        public void SendMessage()
        {
            try
            {
                // Input made only of whitespace is cleared and not sent.
                if (this.tabPageICQ.rtbInput.Text.Trim() == "")
                {
                    this.tabPageICQ.rtbInput.Text = "";
                    return;
                }
                // The plain text is taken before Clear, while the echo and the log use the HTML
                // body of the input.
                string text = this.tabPageICQ.rtbInput.Text;
                this.tabPageICQ.setFont();
                this.tabPageICQ.AddSendMessage(this.displayName, this.tabPageICQ.BodyHtmlInput);
                this.tabPageICQ.SaveLogLine(this.displayName, this.tabPageICQ.BodyHtmlInput, true, this.screenName, this.screenNameBuddy);
                this.tabPageICQ.Clear();
                this.tabPageICQ.setFont();
                // The typing state is reset without sending a finished notice, so the next key
                // press sends a fresh started notice.
                this.timer.Stop();
                this.typing = false;
                // The network send comes last, after the local echo and the log line.
                this.iSessICQ.sendMessICQ(this.screenNameBuddy, text);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SendMessage", "TabPageICQ", ex.ToString());
            }
        }

        /// <summary>Shows a received message; the contact has stopped typing.</summary>
        public void AddMessage(string from, string message)
        {
            try
            {
                this.tabPageICQ.AddReceivedMessage(from, message);
                this.tabPageICQ.SaveLogLine(from, message, false, this.screenName, this.screenNameBuddy);
                this.tabPageICQ.SetStatusOnline(false);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("AddMessage", "TabPageICQ", ex.ToString());
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Besides calling SetupTimer, this wires the SizeChanged handler that keeps the chat
        /// control filling the tab.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            SetupTimer();
            this.SizeChanged += new EventHandler(this.TabPageICQ_SizeChanged);
            this.ResumeLayout(false);
        }
    }
}
