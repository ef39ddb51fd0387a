/*
 * Hosts one AIM conversation as a tab: the constructor builds a UsCtrTabpage chat control, looks
 * up the local account and the buddy's ContactInfo in Program's shared tables, and wires the send
 * button and input box to SendMessage. Outgoing text goes through SendMessage to
 * ServiceAIM.sendMessAIM, and incoming text arrives through AddMessage; both are shown in the
 * control and written to its log. A five-second timer works with the Stop flag to send a follow-up
 * typing notification once the user pauses. A known contact's blocked flag is read from its
 * AccCoreLib.IAccUser tag and applied through SetBlock, which locks or unlocks the input.
 */
using System;
using System.Windows.Forms;
using FarsiLibrary.Win;
using GARVAVIK;
using GARVAVIK.Services;
using System.Drawing;

namespace GARVAVIK.Controls
{
    public class TabPageAIM : FATabStripItem
    {
        /// <summary>
        /// Property read from a contact's IAccUser tag and cast to bool as its blocked flag.
        /// </summary>
        private const AccCoreLib.AccUserProp IsBlockedProperty = (AccCoreLib.AccUserProp)5;

        /// <summary>
        /// screenNameBuddy is the remote side and the target of sendMessAIM and typing
        /// notifications. screenName is the local account: it is the sender in echoes and logs and
        /// the key into Program.account.
        /// </summary>
        private string screenNameBuddy; 
        private string screenName;      
        public ServiceAIM iSessAIM;
        public UsCtrTabpage tabPageAIM;
        private FrmMain mainForm;
        public string Mail;
        public AccountInfo ai; // AccountInfo of self
        public ContactInfo ci;
        private string DisplayName;
        private System.Windows.Forms.Timer timer;
        /// <summary>
        /// True while a value-2 typing notification is outstanding; timer_Tick acts only when it is
        /// set, and SendMessage and each typing keystroke clear it.
        /// </summary>
        private bool Stop = false;
        /// <summary>
        /// Result of Action_Click at construction: true when ci isn't among the account's contacts.
        /// With the new-contact typing option off, keystrokes then send no typing notification.
        /// </summary>
        public bool NotExistContact = true;
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Builds the tab for a buddy. A buddy not in the account's contact list gets a bare
        /// ContactInfo holding only the name; otherwise the stored contact is used and its blocked
        /// flag applied. Any exception is shown and logged, and the tab is left partly set up.
        /// </summary>
        public TabPageAIM(ServiceAIM _iSessAIM, FrmMain frm, string screenName, string buddyName, string strDisplayName)
        {
            try
            {
                InitializeComponent();
                // SetupTimer runs before any field is set, so the timer is already ticking, but
                // its ticks do nothing while Stop is false.
                SetupTimer();
                this.mainForm = frm;
                this.iSessAIM = _iSessAIM;
                this.screenName = screenName;
                this.screenNameBuddy = buddyName;
                this.DisplayName = strDisplayName;
                this.ForeColor = SystemColors.MenuHighlight;
                // Buddy name followed by local name, e.g. buddy "bob" and account "me" give
                // "bobme".
                this.Name = buddyName + screenName;
                this.tabPageAIM = new UsCtrTabpage("AIM", screenName, buddyName, DisplayName);
                this.Controls.Add(this.tabPageAIM);
                this.tabPageAIM.btSend.Click += new System.EventHandler(this.btSend_Click);
                this.tabPageAIM.btSend.Enabled = true;
                // Indexed by screen name and service; the account found here scopes both contact
                // lookups below.
                this.ai = Program.account[screenName, Service.AIM];
                if (Program.contact.Contains(buddyName, this.ai) == false)
                    this.ci = new ContactInfo(this.ai, buddyName, null, null, null, null, null, null, null);
                else
                {
                    this.ci = Program.contact[buddyName, this.ai];
                    // Tag is cast to IAccUser only in this branch, for a stored contact. The bare
                    // ContactInfo made above is not read this way here, and rtbInput_KeyDown
                    // checks Tag for null before casting.
                    this.SetBlock((bool)((AccCoreLib.IAccUser)this.ci.Tag).get_Property(IsBlockedProperty));
                }
                this.tabPageAIM.ci = this.ci;

                this.tabPageAIM.rtbInput.KeyDown += new System.Windows.Forms.KeyEventHandler(this.rtbInput_KeyDown);
                this.tabPageAIM.ImageSetFriend(ci.Avatar);
                // Runs last, once ci holds its final value, because Action_Click searches the
                // account's contacts for this ci.
                this.NotExistContact = this.Action_Click();
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERR contructor tabPageAIM" + ex.Message, "Tab AIM");
                Program.SaveExceptionError("Contructor TabPageAIM(1)", "TabPageAIM", ex.ToString());
            }
        }
        /// <summary>
        /// Same setup as the other constructor, except that a buddy not in the contact list takes
        /// the caller's _ci instead of a bare new ContactInfo.
        /// </summary>
        public TabPageAIM(ServiceAIM _iSessAIM, FrmMain frm, string screenName, string buddyName, string strDisplayName, ContactInfo _ci)
        {
            try
            {
                InitializeComponent();
                SetupTimer();
                this.mainForm = frm;
                this.iSessAIM = _iSessAIM;
                this.screenName = screenName;
                this.screenNameBuddy = buddyName;
                this.DisplayName = strDisplayName;
                this.ForeColor = SystemColors.MenuHighlight;
                this.Name = buddyName + screenName;
                this.tabPageAIM = new UsCtrTabpage("AIM", screenName, buddyName, DisplayName);
                this.Controls.Add(this.tabPageAIM);
                this.tabPageAIM.btSend.Click += new System.EventHandler(this.btSend_Click);
                this.tabPageAIM.btSend.Enabled = true;
                this.ai = Program.account[screenName, Service.AIM];
                if (Program.contact.Contains(this.screenNameBuddy, this.ai) == false)
                    this.ci = _ci;
                else
                {
                    this.ci = Program.contact[this.screenNameBuddy, this.ai];
                    this.SetBlock((bool)((AccCoreLib.IAccUser)this.ci.Tag).get_Property(IsBlockedProperty));
                }
                this.tabPageAIM.ci = this.ci;

                this.tabPageAIM.rtbInput.KeyDown += new System.Windows.Forms.KeyEventHandler(this.rtbInput_KeyDown);
                this.tabPageAIM.ImageSetFriend(ci.Avatar);
                this.NotExistContact = Action_Click();
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERR contructor tabPageAIM" + ex.Message, "Tab AIM");
                Program.SaveExceptionError("Contructor TabPageAIM(2)", "TabPageAIM", ex.ToString());
            }
        }
        #region SetupTimer
        /// <summary>
        /// Creates and starts a 5000 ms Windows Forms timer and hooks Disposed to stop it, so ticks
        /// end when the tab is disposed.
        /// </summary>
        private void SetupTimer()
        {
            this.timer = new System.Windows.Forms.Timer();
            this.timer.Interval = 5000;
            this.timer.Tick += new EventHandler(timer_Tick);
            this.timer.Start();

            this.Disposed += new EventHandler(_Disposed);
        }

        private void _Disposed(object sender, EventArgs e)
        {
            this.timer.Stop();
        }

        /// <summary>
        /// Sends the value-0 typing notification once, five seconds after the last keystroke that
        /// sent value 2, then clears Stop and halts the timer until the next such keystroke.
        /// Example: keys at 0 s and 3 s each restart the timer, so this fires at 8 s.
        /// </summary>
        private void timer_Tick(object sender, EventArgs e)
        {
            try
            {
                if (Stop == true)
                {
                    iSessAIM.SendTypingNotify(screenNameBuddy, 0);
                    Stop = false;
                    timer.Stop();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("timer_Tick", "TabPageAIM", ex.ToString());
            }
        }
        #endregion
        public void SendFile_Click()
        {
            try
            {
                OpenFileDialog ofd = new OpenFileDialog();
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                }
            }
            catch (Exception e)
            {
                MessageBox.Show("Err senfile_Click " + e.Message, "Tab AIM");
                Program.SaveExceptionError("SendFile_Click()", "TabPageAIM", e.ToString());
            }
        }
        #region Event

        /// <summary>
        /// Removes this tab when the parent strip holds others; on the last tab it closes the whole
        /// top-level form instead. Parent must be a FATabStrip, else the cast throws and is only
        /// logged.
        /// </summary>
        private void colse_click(object sender, EventArgs e)
        {
            try
            {
                if (((FATabStrip)this.Parent).Items.Count > 1)
                    ((FATabStrip)this.Parent).RemoveTab(this);
                else
                    ((Form)this.TopLevelControl).Close();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("colse_click(object sender, EventArgs e)", "TabPageAIM", ex.ToString());
            }
        }
        private void rtbInput_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                tabPageAIM.rtbInput.Tag = tabPageAIM.rtbInput.ImeMode;

                // Enter without Ctrl sends. Ctrl+Enter matches none of the key ranges below, so it
                // triggers nothing here.
                if (e.KeyValue == 13 && e.Control == false)   // Key Enter
                {
                    this.SendMessage();
                    // After sending, the contact's blocked flag is read again and the input locked
                    // or unlocked to match, so a change since construction takes effect.
                    if (this.ci != null && this.ci.Tag != null)
                    {
                        if ((bool)((AccCoreLib.IAccUser)this.ci.Tag).get_Property(IsBlockedProperty) == true)
                        {
                            this.SetBlock(true);
                            return;
                        }
                        else
                            this.SetBlock(false);
                    }
                }
                else if ((e.KeyValue >= 48 && e.KeyValue <= 57)
                    || (e.KeyValue >= 65 && e.KeyValue <= 90)
                    || (e.KeyValue >= 96 && e.KeyValue <= 111)
                    || (e.KeyData == Keys.ProcessKey))
                {
                    // Stopping here and starting again after the send restarts the five-second
                    // countdown on every keystroke.
                    this.Stop = false;
                    this.timer.Stop();
                    // With the new-contact option off, a buddy outside the contact list gets no
                    // notification. The timer then stays stopped and Stop stays false, so no value
                    // 0 follows either.
                    if (!Program.configInfo.TypingNotify.NewContact)
                        if (this.NotExistContact)
                            return;
                    iSessAIM.SendTypingNotify(this.screenNameBuddy, 2);
                    this.Stop = true;
                    this.timer.Start();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("rtbInput_KeyDown(object sender, KeyEventArgs e)", "TabPageAIM", ex.ToString());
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
                Program.SaveExceptionError("btSend_Click(object sender, EventArgs e)", "TabPageAIM", ex.ToString());
            }
        }
        #endregion
        #region
        /// <summary>
        /// True locks the chat and false unlocks it: the whole control and the input are disabled
        /// and the scroll bar is hidden.
        /// </summary>
        public void SetBlock(bool Block_True)
        {
            try
            {
                this.tabPageAIM.Enabled = !Block_True;
                this.tabPageAIM.vScrollBar1.Visible = !Block_True;
                this.tabPageAIM.rtbInput.Enabled = !Block_True;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SetBlock(bool Block_True)", "TabPageAIM", ex.ToString());
            }
        }
        /// <summary>
        /// Whitespace-only input is cleared and nothing is sent. Otherwise the message is echoed
        /// and logged as sent by screenName, converted to text with the font prefix, and sent to
        /// screenNameBuddy after the input is cleared.
        /// </summary>
        public void SendMessage()
        {
            try
            {
                if (this.tabPageAIM.rtbInput.Text.Trim() == "")
                {
                    this.tabPageAIM.rtbInput.Text = "";
                    return;
                }
                tabPageAIM.setFont();
                this.tabPageAIM.AddSendMessage(screenName, tabPageAIM.BodyHtmlInput);
                this.tabPageAIM.SaveLogLine(screenName, tabPageAIM.BodyHtmlInput, true, screenName, screenNameBuddy);
                // Built from BodyHtmlInput before Clear runs, with FontHTML in front and &nbsp;
                // turned back into plain spaces.
                string textMessage = tabPageAIM.FontHTML
                    + tabPageAIM.GetTextBody("AIM", "" + tabPageAIM.BodyHtmlInput,false).Replace("&nbsp;", " ");
                this.tabPageAIM.Clear();
                tabPageAIM.setFont();
                iSessAIM.sendMessAIM(screenNameBuddy, textMessage);
                // Sending implies typing has ended. Resetting the notification, Stop and the timer
                // here keeps timer_Tick from sending a second value 0.
                iSessAIM.SendTypingNotify(this.screenNameBuddy, 0);
                Stop = false;
                timer.Stop();               
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SendMessage()","TabPageAIM",ex.ToString());
            }
        }

        /// <summary>
        /// Shows an incoming message and logs it as received (false) between the same two names,
        /// then calls SetStatusOnline(false).
        /// </summary>
        public void AddMessage(string from, string message)
        {
            try
            {
                this.tabPageAIM.AddReceivedMessage(from,message);
                this.tabPageAIM.SaveLogLine(from, message, false, screenName, screenNameBuddy);
                this.tabPageAIM.SetStatusOnline(false);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("AddMessage(string from, string message)","TabPageAIM",ex.ToString());
            }
        }
       
        /// <summary>
        /// Status text is shown through AddSendMessage wrapped in a red font tag, and unlike a
        /// message it isn't logged.
        /// </summary>
        public void AddMessStatus(string from, string message)
        {
            try
            {
                this.tabPageAIM.AddSendMessage(from, "<font color =red>"+message+"</font>");
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("AddMessStatus(string from, string message)","TabPageAIM",ex.ToString());
            }
        }
        #region Event resize
        /// <summary>
        /// Keeps the chat control the same size as the tab; InitializeComponent wires it to
        /// SizeChanged.
        /// </summary>
        private void TabPageAIM_SizeChanged(object sender, EventArgs e)
        {
            try
            {
                this.tabPageAIM.Height = this.Height;
                this.tabPageAIM.Width = this.Width;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TabPageAIM_SizeChanged(object sender, EventArgs e)","TabPageAIM",ex.ToString());
            }
        }
        #endregion
        /// <summary>
        /// Returns false when ci is among the account's contacts (compared with ==) and true
        /// otherwise; an exception while listing is logged and also yields true. Example: a buddy
        /// found on the list gives false, which the constructors store in NotExistContact.
        /// </summary>
        public bool Action_Click()
        {
            bool notExistContact = true;
            try
            {
                foreach (ContactInfo cont in Program.contact.ContactOfAccount(this.ai))
                {
                    if (cont == this.ci)
                        return !notExistContact;
                }
            }
            catch(Exception ex)
            {
                Program.SaveExceptionError("Action_Click()","TabPageAIM",ex.ToString());
            }
            return notExistContact;
        }
        #endregion

        /// <summary>
        /// base.Dispose raises Disposed, which runs _Disposed to stop the typing timer.
        /// </summary>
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
            this.SuspendLayout();
            this.SizeChanged += new System.EventHandler(this.TabPageAIM_SizeChanged);
            this.ResumeLayout(false);
        }
    }
}
