/*
 * Implements a tab in a FarsiLibrary tab strip that holds a one-to-one Skype chat with a single
 * contact. The constructor embeds a UsCtrTabpage control, looks up the account and contact records
 * in Program's registries, and subscribes to the account's libSkype chat-message event. Incoming
 * messages pass through MessageCallback, which filters by loading mode, sender and read status,
 * and then reach incomingMessage, which displays and logs them and marks them read. Outgoing text
 * goes from Enter or the send button to sendMessage, which echoes and logs it locally before
 * sending. The contact record ci carries the block state that both sending and SetBlock depend on.
 */
using System;
using FarsiLibrary.Win;
using System.Windows.Forms;
using libSkype;

namespace GARVAVIK
{
    #region class TabPageSkypes
    public class TabPageSkype : FATabStripItem
    {
        #region Members
        /// <summary>
        /// Read only in MessageCallback, for its loadContactIsFinish and SilentMode flags.
        /// </summary>
        private ServiceSkype skypeService;
        private Access skypeChat;
        /// <summary>
        /// Name shown on this user's own messages: the profile full name, or the account handle
        /// when that name is null or empty.
        /// </summary>
        private string skypeUser;
        /// <summary>
        /// The peer's display name, with everything from the first '-' removed in the constructor.
        /// </summary>
        private string userFriend;
        /// <summary>
        /// Skype handle of the peer; it is the send target and the sender that incoming messages
        /// must match.
        /// </summary>
        private string friendHandle;
        /// <summary>
        /// When true, the next chat-message callback is dropped and the flag is cleared.
        /// </summary>
        public bool firstMessage;
        public UsCtrTabpage tabpageSkype;
        public string Mail;
        public AccountInfo ai;
        /// <summary>
        /// Taken from the contact list when the contact is known; otherwise built fresh with only
        /// the account and handle.
        /// </summary>
        public ContactInfo ci;
        #endregion

        #region Methods
        #region Constructors
        public TabPageSkype(string _userFriend, string _friendHandle, Access _skypeChat, ServiceSkype _skypeService)
        {
            try
            {
                userFriend = _userFriend;
                friendHandle = _friendHandle;
                skypeChat = _skypeChat;
                skypeService = _skypeService;
                InitializeComponent();
                // For a name such as "abc-xyz", the branch below cuts it to "abc", so both the
                // inner control and the title show "abc (Skype)".
                this.Title = userFriend + " (Skype)";
                if (userFriend.Contains("-"))
                {
                    tabpageSkype = new UsCtrTabpage("Skype", skypeChat.CurrentUserHandle, userFriend.Substring(0, userFriend.IndexOf('-')));
                    userFriend = userFriend.Substring(0, userFriend.IndexOf('-'));
                    this.Title = userFriend + " (Skype)";
                }
                else
                    tabpageSkype = new UsCtrTabpage("Skype", skypeChat.CurrentUserHandle, userFriend);
                tabpageSkype.btSend.Click += new EventHandler(btSend_Click);
                this.Controls.Add(tabpageSkype);
                // The send button starts disabled, but pressing Enter in the input box still sends
                // through rtbInput_KeyDown.
                tabpageSkype.btSend.Enabled = false;
                tabpageSkype.btFont.Visible = false;
                
                ai = Program.account[skypeChat.CurrentUserHandle, Service.Skype];
                // Only contacts already in the list get their block state applied; a block is
                // detected by the status text containing "Block".
                if (!Program.contact.Contains(friendHandle,ai))
                {
                    ci = new ContactInfo(ai, friendHandle, null, null, null, null, null, null, null);
                }
                else
                {              
                    ci = Program.contact[friendHandle, ai];
                    SetBlock(ci.Status.ToString().Contains("Block"));
                }

                tabpageSkype.ci = ci;
                
                tabpageSkype.rtbInput.KeyDown += new KeyEventHandler(rtbInput_KeyDown);
                // The handler receives every chat message of the account; MessageCallback does the
                // per-contact filtering.
                skypeChat.ChatMessageReceived += MessageCallback;

                skypeUser = skypeChat.Profile.FullName;
                
                if (skypeUser == null || skypeUser == "")
                {
                    skypeUser = skypeChat.CurrentUserHandle;
                }
            }
            catch (Exception ex)
            {
                // On failure the tab is left partly set up; the error is both shown and logged.
                MessageBox.Show("ERR contructor tabpageSkype" + ex.Message, "Tab Skype");
                Program.SaveExceptionError("TabPageSkype2", "TabPageSkype", ex.ToString());
            }
        }
        #endregion

        #region Event
        private void MessageCallback(ChatMessage msg)
        {
            try
            {
                // Messages are handled only while contact loading is unfinished or SilentMode is
                // on; with loading finished and SilentMode off, every message is ignored.
                if ( skypeService.loadContactIsFinish && !skypeService.SilentMode){
                    return;
                }
                if (firstMessage)
                {
                    firstMessage = false;
                    return;
                }
                // Off the UI thread the message is posted asynchronously to incomingMessage, which
                // repeats the read check; the sender comparison below is made only on the direct
                // path.
                if (this.InvokeRequired)
                {
                    incomingMessageDelegate d = new incomingMessageDelegate(incomingMessage);
                    this.BeginInvoke(d, new object[] { msg });
                }
                else if (msg != null)
                {
                    if (msg.Status == SkypeChatMessageStatus.cmsRead)
                        return;
                    if (friendHandle == msg.MessageFrom.Handle)
                        incomingMessage(msg);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("MessageCallback", "TabPageSkype", ex.ToString());
            }
        }
        #region button
        void btSend_Click(object sender, EventArgs e)
        {
            try
            {
                sendMessage();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btSend_Click", "TabPageSkype", ex.ToString());
            }
        }
        #endregion
        #endregion

        #region Method
        /// <summary>
        /// Refuses to send to a blocked contact, and clears whitespace-only input without sending
        /// it.
        /// </summary>
        private void sendMessage()
        {
            try
            {
                if (ci.Status.ToString().Contains("Block"))
                {
                    return;
                }
                if (tabpageSkype.rtbInput.Text.Trim() == "")
                {
                    tabpageSkype.rtbInput.Text = "";
                    return;
                }
                string msg = tabpageSkype.rtbInput.Text;
                tabpageSkype.setFont();
                // The message is echoed and logged before SendMessageA, so if the send throws, the
                // text still appears in the window and in the log, and the exception is logged.
                tabpageSkype.AddSendMessage(skypeUser, msg);
                tabpageSkype.SaveLogLine(skypeUser, tabpageSkype.GetTextBody("Skype", msg, true), true, skypeChat.CurrentUserHandle, friendHandle);
                tabpageSkype.Clear();
                tabpageSkype.setFont();

                skypeChat.SendMessageA(friendHandle, msg);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("sendMessage", "TabPageSkype", ex.ToString());
            }
        }
        private void rtbInput_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                tabpageSkype.rtbInput.Tag = tabpageSkype.rtbInput.ImeMode;
                // KeyData includes any modifier keys, so only a bare Enter sends; Ctrl+Enter and
                // Shift+Enter do not match Keys.Return.
                if (!e.Control && e.KeyData == Keys.Return)
                    this.sendMessage();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("rtbInput_KeyDown", "TabPageSkype", ex.ToString());
            }
        }

        public void incomingMessage(ChatMessage msg)
        {
            //write each response to the window.
            try
            {
                // Messages already marked read are skipped, so the same message is never shown
                // twice.
                if (msg.Status == SkypeChatMessageStatus.cmsRead)
                    return;
                string body = msg.Body;
                body.Trim();
                // The length test uses the body exactly as received, because the result of Trim is
                // not stored.
                if (body.Length > 0)
                {
                    tabpageSkype.AddReceivedMessage(userFriend, body);
                    tabpageSkype.SaveLogLine(userFriend, tabpageSkype.GetTextBody("Skype", body, true), false, skypeChat.CurrentUserHandle, friendHandle);
                    // Marked read only after it has been displayed and logged.
                    msg.Status = SkypeChatMessageStatus.cmsRead;
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("AddReceive Message error: " + ex.Message);
                Program.SaveExceptionError("incomingMessage", "TabPageSkype", ex.ToString());
            }
        }
        /// <summary>
        /// Displays a message body without logging it and without touching any read status.
        /// </summary>
        public void FirstMessage(string messBody)
        {
            //write each response to the window.
            try
            {
                messBody.Trim();
                if (messBody.Length > 0)
                {
                    tabpageSkype.AddReceivedMessage(userFriend, messBody);
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("AddReceive Message error: " + ex.Message);
                Program.SaveExceptionError("FirstMessage", "TabPageSkype", ex.ToString());
            }
        }
       
        #endregion
        #endregion

        #region check
        private void colse_click(object sender, EventArgs e)
        {
            try
            {
                // Removes only this tab while other tabs remain; when it is the last one, the
                // hosting form is closed.
                if (((FATabStrip)this.Parent).Items.Count > 1)
                    ((FATabStrip)this.Parent).RemoveTab(this);
                else ((Form)this.TopLevelControl).Close();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("colse_click", "TabPageSkype", ex.ToString());
            }
        }
        #endregion

        #region Dispose

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Component Designer generated code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.Name = "TabPageGTalk";
            this.SizeChanged += new System.EventHandler(this.TabPageSkype_Resize);
            this.ResumeLayout(false);

        }
        /// <summary>
        /// Passing true disables both the input box and the whole chat control; passing false
        /// enables them again.
        /// </summary>
        public void SetBlock(bool Block_True)
        {
            try
            {
                tabpageSkype.rtbInput.Enabled = !Block_True;
                tabpageSkype.Enabled = !Block_True;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SetBlock", "TabPageSkype", ex.ToString());
            }
        }
        /// <summary>
        /// Used by MessageCallback to marshal incomingMessage onto the UI thread.
        /// </summary>
        public delegate void
            incomingMessageDelegate(ChatMessage msg);


        #endregion

        /// <summary>
        /// Keeps the embedded chat control the same size as the tab.
        /// </summary>
        private void TabPageSkype_Resize(object sender, EventArgs e)
        {
            try
            {
                tabpageSkype.Height = this.Height;
                tabpageSkype.Width = this.Width;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TabPageSkype_Resize", "TabPageSkype", ex.ToString());
            }
        }
        /// <summary>
        /// Returns false when ci is found with == among the account's current contacts; returns
        /// true when it is absent or when the lookup throws.
        /// </summary>
        public bool Action_Click()
        {
            bool CloseTabPage = true;
            try
            {
                foreach (ContactInfo cont in Program.contact.ContactOfAccount(ai)) // Kiểm tra xem user còn trong contact list
                {
                    if (cont == ci)
                    {
                        return !CloseTabPage;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERROR: " + ex.Message, "Tab Skype");
                Program.SaveExceptionError("Action_Click", "TabPageSkype", ex.ToString());
            }
            return CloseTabPage;
        }
    }
    #endregion
}
