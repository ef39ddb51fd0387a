/*
 * Holds one GTalk chat in a tab of a tab strip. The constructor takes the first received message
 * and the XMPP connection, builds a UsCtrTabpage control, and registers MessageCallback with the
 * connection's MesagageGrabber for the sender. Incoming messages pass through MessageCallback to
 * the UI thread. There incomingMessage shows and logs them, and incomingOfflineMessage does the
 * same for delayed messages under a one-time header. The Enter key and the Send button both call
 * sendMessage, which addresses a chat Message to the sender's JID. Dispose removes the grabber
 * entry so the connection stops routing this contact's messages here.
 */
using System;
using System.Windows.Forms;
using FarsiLibrary.Win;

using XMPP;
using XMPP.protocol.client;
using XMPP.protocol.extensions.chatstates;
using Message = XMPP.protocol.client.Message;

/*
 * this code for send message gtalk protocol*/

namespace GARVAVIK
{
    public class TabPageGTalk : FATabStripItem
    {
        /// <summary>
        /// this var for message which recieved
        /// </summary>
        private Message conversation=null;

        /// <summary>
        /// this var for messenger Account which shown tabitem
        /// </summary>
        private XmppClientConnection gtalkConnection=null;
        /// <summary>
        /// Null until the constructor creates it. Every handler below reaches the chat UI through
        /// this control.
        /// </summary>
        public UsCtrTabpage tabPageGTalk;

        public AccountInfo ai; // for accessing Account info in GARVAVIK Program
        public ContactInfo ci; // for accessing Contact info in GARVAVIK Program

        /// <summary>
        /// Lets MessageCallback queue incomingMessage onto the UI thread with BeginInvoke.
        /// </summary>
        private delegate void incomingMessageDelegate(Message msg);

        /// <summary>
        /// The base disposal runs first. Then the MesagageGrabber entry added in the constructor,
        /// keyed on conversation.From, is removed, so later messages from this contact no longer
        /// reach MessageCallback.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
            gtalkConnection.MesagageGrabber.Remove(conversation.From);
            gtalkConnection = null;
        }

        /// <summary>
        /// Hooks SizeChanged so the embedded chat control keeps filling the tab.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.Disposed += new EventHandler(TabPageGTalk_Disposed);
            this.SizeChanged += new EventHandler(TabPageGTalk_SizeChanged);
            this.ResumeLayout(false);

        }

        private void TabPageGTalk_Disposed(object sender, EventArgs e)
        {

        }
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Each flag lets a notice appear once per tab. firstOfflineChat covers the "contact is
        /// offline" warning on a send. firstOfflineMessage covers the header before the first
        /// delayed message.
        /// </summary>
        private bool firstOfflineChat = true, firstOfflineMessage = true;

        /// <summary>
        /// contructor class
        /// </summary>
        /// <param name="_conversation">this var for message which recieved</param>
        /// <param name="_gtalkConnection">this var for messenger Account which shown tabitem</param>
        public TabPageGTalk(Message _conversation, XmppClientConnection _gtalkConnection)
        {
            try
            {
                this.conversation = _conversation;
                this.gtalkConnection = _gtalkConnection;

                InitializeComponent();

                // The control gets the service label, the local user name (To.User) and the
                // contact name (From.User).
                tabPageGTalk = new UsCtrTabpage(
                    "Google",
                    conversation.To.User,
                    conversation.From.User);
                this.Controls.Add(tabPageGTalk);

                tabPageGTalk.btSend.Click += new EventHandler(btSend_Click);
                tabPageGTalk.btSend.Enabled = false;
                tabPageGTalk.rtbInput.KeyDown += new KeyEventHandler(rtbInput_KeyDown);

                this.Title = conversation.From.User + " (GTalk)";

                // BareJidComparer compares bare JIDs, so messages from any resource of the contact
                // match this callback.
                _gtalkConnection.MesagageGrabber.Add(_conversation.From, new XMPP.Collections.BareJidComparer(), new MessageCB(MessageCallback), null);
                // The account is found by the connection's own user name together with
                // Service.GTalk.
                this.ai = Program.account[_gtalkConnection.MyJID.User, Service.GTalk];

                // An unknown sender gets a new ContactInfo. Its user name fills the name fields,
                // its group is "Others", and it is marked Online because it has just sent a
                // message.
                if (!Program.contact.Contains(conversation.From.User, ai))
                {
                    this.ci = new ContactInfo(
                                this.ai,
                                conversation.From.User,
                                conversation.From.Bare,
                                conversation.From.User,
                                conversation.From.User,
                                conversation.From.User,
                                conversation.From.User,
                                "Others",
                                conversation.From);

                    this.ci.Status = ContactStatus.Online;
                }
                else
                    this.ci = Program.contact[conversation.From.User, ai];

                // The resolved contact and its avatar are handed to the chat control.
                tabPageGTalk.ImageSetFriend(this.ci.Avatar);
                tabPageGTalk.ci = this.ci;
            }
            catch (Exception ex)
            {
                // Any failure above is shown and logged, and the tab stays only partly set up.
                MessageBox.Show("ERR contructor tabPageGTalk" + ex.Message, "Tab Gtalk");
                Program.SaveExceptionError("TabPageGTalk(XMPP.protocol.client.Message _conversation, XMPP.XmppClientConnection _gtalkConnection)", "TabPageGTalk", ex.ToString());
            }

        }
        void rtbInput_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Stores the input box's current ImeMode in its Tag on every key press.
                tabPageGTalk.rtbInput.Tag = tabPageGTalk.rtbInput.ImeMode;

                // KeyValue 13 is Enter. Ctrl+Enter is excluded, so it does not send.
                if (e.KeyValue == 13 && !e.Control)
                    this.sendMessage();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("rtbInput_KeyDown(object sender, KeyEventArgs e)", "TabPageGTalk", ex.ToString());
            }
        }

        /// <summary>
        /// true disables input, hides the scrollbar and disables the whole control; false undoes
        /// all three.
        /// </summary>
        public void SetBlock(bool Block_True)
        {
            try
            {
                tabPageGTalk.rtbInput.Enabled = !Block_True;
                tabPageGTalk.vScrollBar1.Visible = !Block_True;
                tabPageGTalk.Enabled = !Block_True;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SetBlock(bool Block_True)", "TabPageGTalk", ex.ToString());
            }
        }

        /// <summary>
        /// With more than one tab in the parent FATabStrip only this tab is removed; with one tab
        /// left the whole form closes.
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
                Program.SaveExceptionError("colse_click(object sender, EventArgs e)", "TabPageGTalk", ex.ToString());
            }
        }
        /// <summary>
        /// Called by the connection for this contact's messages. When off the UI thread,
        /// BeginInvoke queues incomingMessage without waiting. The Body check here applies only on
        /// the same-thread path, and incomingMessage repeats it anyway.
        /// </summary>
        private void MessageCallback(object sender, Message msg, object data)
        {
            try
            {
                if (this.InvokeRequired)
                {
                    incomingMessageDelegate deg = new incomingMessageDelegate(incomingMessage);
                    this.BeginInvoke(deg, new object[] { msg });
                }
                else if (msg.Body != null)
                    this.incomingMessage(msg);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("MessageCallback(object sender, XMPP.protocol.client.Message msg, object data)", "TabPageGTalk", ex.ToString());
            }
        }
        /// <summary>
        /// this event for sending message
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btSend_Click(object sender, EventArgs e)
        {
            try
            {

                sendMessage();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError(" btSend_Click(object sender, EventArgs e)", "TabPageGTalk", ex.ToString());
            }

        }

        /// <summary>
        /// sendMessage via gtalk protocol
        /// </summary>
        private void sendMessage()
        {


            try
            {
                // The offline warning is shown once, before the empty-input check, so even an
                // empty send can trigger it.
                if (ci.Status == ContactStatus.Offline && firstOfflineChat)
                {
                    tabPageGTalk.AddReceivedMessage("", conversation.From.Bare + " is offline. You can still send this person messages and they will receive them the next time they are online.");
                    firstOfflineChat = false;
                }

                // Whitespace-only input is cleared and nothing is sent.
                if (this.tabPageGTalk.rtbInput.Text.Trim() == "")
                {
                    this.tabPageGTalk.rtbInput.Text = "";
                    return;
                }

                Message msg = new Message();
                string body = this.tabPageGTalk.rtbInput.Text;
                this.tabPageGTalk.setFont();

                msg.Type = MessageType.chat;
                // The reply goes to the full JID the first message came from.
                msg.To = conversation.From;
                msg.Body = body;

                // The plain text is sent, while BodyHtmlInput (the formatted input) is what gets
                // displayed and logged afterwards.
                gtalkConnection.Send(msg);

                this.tabPageGTalk.AddSendMessage(conversation.To.User, this.tabPageGTalk.BodyHtmlInput);
                // true marks the line as outgoing; incoming lines pass false.
                this.tabPageGTalk.SaveLogLine(conversation.To.User, this.tabPageGTalk.BodyHtmlInput, true, conversation.To.User, conversation.From.User);
                this.tabPageGTalk.Clear();
                this.tabPageGTalk.setFont();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                Program.SaveExceptionError(" sendMessage()", "TabPageGTalk", ex.ToString());
            }

        }

        /// <summary>
        /// shows a message that was received while offline
        /// </summary>
        /// <param name="msg"></param>
        public  void incomingOfflineMessage(Message msg)
        {
            try
            {
                if (firstOfflineMessage)
                {
                    // The header carries the delay stamp formatted as full month name, day, year
                    // and 12-hour time with AM/PM.
                    tabPageGTalk.AddReceivedMessage("", "Messages received while you were offline at " + msg.XDelay.Stamp.ToString("MMMM dd, yyyy h:mm tt"));
                    firstOfflineMessage = false;
                }

                // The body is HTML-encoded so its markup shows literally, and FontHTML is prefixed
                // for display only. The log line gets the encoded body without the font prefix.
                tabPageGTalk.AddReceivedMessage(conversation.From.User, tabPageGTalk.FontHTML + System.Net.WebUtility.HtmlEncode(msg.Body.ToString()));
                tabPageGTalk.SaveLogLine(conversation.From.User, System.Net.WebUtility.HtmlEncode(msg.Body.ToString()), false, conversation.To.User, conversation.From.User);
            }

            catch (Exception ex)
            {
                MessageBox.Show("ERR Offline Message: " + ex.Message, "Tab Gtalk");
                Program.SaveExceptionError("incomingOfflineMessage", "TabPageGTalk", ex.ToString());
            }
        }

        public  void incomingMessage(Message msg)
        {
            // Error messages, chat-state "gone" notices and body-less messages such as typing
            // notices are dropped before anything is shown.
            if (msg.Type == MessageType.error || msg.Chatstate == Chatstate.gone || msg.Body == null)
                return;

            try
            {
                tabPageGTalk.AddReceivedMessage(conversation.From.User, tabPageGTalk.FontHTML + System.Net.WebUtility.HtmlEncode(msg.Body.ToString()));
                tabPageGTalk.SaveLogLine(conversation.From.User, System.Net.WebUtility.HtmlEncode(msg.Body.ToString()), false, conversation.To.User, conversation.From.User);
                tabPageGTalk.SetStatusOnline(false);
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERR Incoming Message: " + ex.Message, "Tab Gtalk");
                Program.SaveExceptionError("incomingMessage(XMPP.protocol.client.Message msg)", "TabPageGTalk", ex.ToString());
            }

        }

        private void TabPageGTalk_SizeChanged(object sender, EventArgs e)
        {
            try
            {

                // Keeps the embedded control the same size as the tab.
                tabPageGTalk.Height = this.Height;
                tabPageGTalk.Width = this.Width;

            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TabPageGTalk_SizeChanged(object sender, EventArgs e)", "TabPageGTalk", ex.ToString());
            }
        }

        /// <summary>
        /// Looks the account and contact up again by name instead of using ai and ci, then removes
        /// that contact from Program.contact.
        /// </summary>
        public void Remove()
        {
            try
            {
                AccountInfo ai = Program.account[conversation.To.User, Service.GTalk];
                ContactInfo ci = Program.contact[conversation.From.User, ai];
                Program.contact.Remove(ci);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Err Remove" + ex.Message, "Tab Gtalk");
                Program.SaveExceptionError("Remove()", "TabPageGTalk", ex.ToString());
            }
        }

        /// <summary>
        /// Returns false when this.ci is, by reference, one of the account's contacts. Otherwise it
        /// returns true, including when the lookup throws. For example, a new ContactInfo built in
        /// the constructor for an unknown sender is not in the list, so the result is true.
        /// </summary>
        public bool Action_Click()
        {
            bool value = true;
            try
            {
                tabPageGTalk.ci = ci;
                foreach (ContactInfo contact in Program.contact.ContactOfAccount(ai))
                    if ((object)contact == (object)this.ci)
                    {
                        value = !value;
                        return value;
                    }
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERROR: " + ex.Message, "Tab MSN");
                Program.SaveExceptionError("Action_Click()", "TabPageGTalk", ex.ToString());
            }

            return value;
        }
    }

}
