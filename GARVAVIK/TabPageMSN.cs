/*
 * Holds one MSN chat in a tab, driven by a conversation's switchboard events. CreateSession
 * subscribes the handlers. Incoming text is marshalled to TextReceived, which either hands the
 * conversation to another tab with the same owner-plus-sender key (then disposes itself) or places
 * this tab in the visible strip, and then resolves the contact, builds font HTML, shows and logs
 * the text. sendMessage refuses offline or blocked cases, shows and logs the text, reconnects a
 * dropped switchboard, sends, and restarts a 60-second timeout that disconnects it. Typing notices
 * go out on key presses, and incoming ones light an indicator that a 500 ms timer clears five
 * seconds after the last notice.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using FarsiLibrary.Win;

/*
 * this code for send message MSN  protocol
 * see Conversation.cs MSNLibrary for more information*/

namespace GARVAVIK
{
    public class TabPageMSN : FATabStripItem
    {
        /// <summary>
        /// this var for converstion tabitem
        /// </summary>
        private MSNLibrary.Conversation conversation = null;

        /// <summary>
        /// Display name of the last sender, empty until the first text arrives. While empty,
        /// Switchboard_UserTyping falls back to the tab Title.
        /// </summary>
        public string contact = "";

        /// <summary>
        /// Owns tabItemCollection and tabConversation, whose items are keyed by owner mail followed
        /// by sender mail. TextReceived moves tabs from the first into the second.
        /// </summary>
        private FrmConversation formConversation;

        public UsCtrTabpage tabPageMSN;
        /// <summary>
        /// 60000 ms with AutoReset. sendMessage restarts it after each send, and on elapse the
        /// switchboard is disconnected; the next send reconnects it.
        /// </summary>
        System.Timers.Timer timeOut = new System.Timers.Timer(60000);
        /// <summary>
        /// Buffers log lines while the account or contact name is empty; they are written out ahead
        /// of the next complete log line.
        /// </summary>
        private string txt = "";
        /// <summary>
        /// Holds the event args only when a text event arrives on the UI thread, in which case
        /// TextReceived is not called. It is cleared after an invoked TextReceived.
        /// </summary>
        public MSNLibrary.TextMessageEventArgs firstText;
        /// <summary>
        /// Set when this tab hands its conversation to another tab, so that Dispose does not close
        /// the switchboard the other tab now uses.
        /// </summary>
        private bool preventDispose = false;

        /// <summary>
        /// The sender's mail, set in TextReceived. The log contact name is its part before '@'.
        /// </summary>
        public string Mail;
        /// <summary>
        /// The owner's mail up to '@', used as the account name in log calls.
        /// </summary>
        private string IDUser;
        private string UserName;
        /// <summary>
        /// True while the typing indicator is armed. timer_Tick acts only when it is set.
        /// </summary>
        private bool Start = false;

        public AccountInfo ai;
        public ContactInfo ci;
        System.Windows.Forms.Timer timer;
        /// <summary>
        /// Five seconds after the most recent incoming typing notice.
        /// </summary>
        private DateTime endReceiveTyping;
        /// <summary>
        /// The result of Action_Click, true when ci is not in the account's contact list. With
        /// TypingNotify.NewContact off, it suppresses outgoing typing notices.
        /// </summary>
        public bool NotExistContact = true;

        public TabPageMSN(MSNLibrary.Conversation _conversation, FrmConversation _formConversation)
        {
            try
            {
                formConversation = _formConversation;
                // Must come first because it sets this.conversation, which the rest of the
                // constructor reads.
                CreateSession(_conversation);
                InitializeComponent();
                
                // The timer is configured but not started here; sendMessage starts it by toggling
                // Enabled.
                timeOut.AutoReset = true;
                timeOut.Elapsed += new System.Timers.ElapsedEventHandler(timeOut_Elapsed);

                // contact is still empty at this point, so the control starts without a friend
                // name.
                tabPageMSN = new UsCtrTabpage(
                    "MSN",
                    this.conversation.Messenger.Owner.Name,
                    contact);
                // Takes the owner's mail up to '@'. A mail whose '@' sits at index 4 yields its
                // first four characters.
                this.IDUser = ((MSNLibrary.Contact)conversation.Messenger.Owner).Mail.Substring(0, ((MSNLibrary.Contact)conversation.Messenger.Owner).Mail.IndexOf('@'));
                this.UserName = conversation.Messenger.Owner.Name;
                // The account is found by the owner's full mail together with Service.MSN.
                this.ai = Program.account[((MSNLibrary.Contact)conversation.Messenger.Owner).Mail, Service.MSN];
                tabPageMSN.rtbInput.KeyDown += new KeyEventHandler(rtbInput_KeyDown);
                this.Controls.Add(tabPageMSN);
                tabPageMSN.btSend.Click += new EventHandler(btSend_Click);
                SetupTimer();
                // Send starts disabled, and btSend_Click disables it again after each send.
                tabPageMSN.btSend.Enabled = false;
                this.NotExistContact = Action_Click();
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message, "Tab MSN");
                Program.SaveExceptionError("TabPageMSN", "TabPageMSN", ex.ToString());
            }
        }
        
        void rtbInput_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                tabPageMSN.rtbInput.Tag = tabPageMSN.rtbInput.ImeMode;

                // KeyValue 13 is Enter, and Ctrl+Enter does not send. The other ranges are digits
                // 48–57, letters 65–90, numeric keypad 96–111, or an IME ProcessKey, and each of
                // these sends a typing notice.
                if (e.KeyValue == 13 && !e.Control)
                    this.sendMessage();
                else
                    if ((e.KeyValue >= 48 && e.KeyValue <= 57) || (e.KeyValue >= 65 && e.KeyValue <= 90) || (e.KeyValue >= 96 && e.KeyValue <=111)  || e.KeyData == Keys.ProcessKey) /// if send any Keys
                    {
                        try
                        {
                            // A notice goes out only when the contact is not offline, the
                            // switchboard is connected and ShowNotify is on. Any exception is
                            // dropped by the inner catch, so a failed notice never disturbs
                            // typing.
                            if (ci.Status != ContactStatus.Offline && conversation.SwitchboardProcessor.Connected && Program.configInfo.TypingNotify.ShowNotify)
                            {
                                // Contacts that are not in the list get no notices unless the
                                // configuration allows new contacts.
                                if (!Program.configInfo.TypingNotify.NewContact && NotExistContact)
                                    return;

                                conversation.Switchboard.SendTypingMessage();
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TabPageMSN", "TabPageMSN", ex.ToString());
            }
        }

        /// <summary>
        /// Runs on a System.Timers thread-pool thread 60 seconds after the last send and drops the
        /// idle switchboard connection.
        /// </summary>
        void timeOut_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            try
            {
                conversation.SwitchboardProcessor.Disconnect();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("timeOut_Elapsed", "TabPageMSN", ex.ToString());
            }
        }

        #region Timer

        /// <summary>
        /// Set Time Timer
        /// </summary>
        private void SetupTimer()
        {
            // A Forms timer is used so that Tick runs on the UI thread and may touch the control
            // directly.
            timer = new System.Windows.Forms.Timer();

            // Tell the Timer to Tick every 500 milliseconds
            timer.Interval = 500;

            // Register an event handler.
            timer.Tick += new EventHandler(timer_Tick);

            // Finally, turn on the timer.
            timer.Start();

            // Ties the timer's lifetime to the tab's.
            this.Disposed += new EventHandler(_Disposed);
        }

        // This event is called when the tab is disposed; the timer is released with it.
        private void _Disposed(object sender, EventArgs e)
        {
            timer.Dispose();
        }

        /// <summary>
        /// Once the deadline has passed while Start is set, the typing indicator is reset. Start
        /// stays true here, so the reset repeats every 500 ms until TextReceived clears it.
        /// </summary>
        private void timer_Tick(object sender, EventArgs e)
        {
            try
            {
                if(Start)
                    if (endReceiveTyping < DateTime.Now)
                        tabPageMSN.SetStatusOnline();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("timer_Tick", "TabPageMSN", ex.ToString());
            }
        }
        #endregion

        /// <summary>
        /// Subscribes the handlers to whatever switchboard this.conversation holds now. sendMessage
        /// calls it after replacing the conversation.
        /// </summary>
        public void CreateSession()
        {
            try
            {
                conversation.Switchboard.TextMessageReceived += new MSNLibrary.TextMessageReceivedEventHandler(Switchboard_TextMessageReceived);
                conversation.Switchboard.ContactLeft += new MSNLibrary.ContactChangedEventHandler(Switchboard_ContactLeft);
                conversation.Switchboard.ContactJoined += new MSNLibrary.ContactChangedEventHandler(Switchboard_ContactJoined);
                conversation.Switchboard.UserTyping += new MSNLibrary.UserTypingEventHandler(Switchboard_UserTyping);
                conversation.Switchboard.ExceptionOccurred += new MSNLibrary.Core.HandlerExceptionEventHandler(Switchboard_ExceptionOccurred);
                conversation.Switchboard.ServerErrorReceived += new MSNLibrary.Core.ErrorReceivedEventHandler(Switchboard_ServerErrorReceived);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("CreateSession", "TabPageMSN", ex.ToString());
            }
        }
        /// <summary>
        /// Adopts the given conversation and subscribes to its switchboard. It is called by the
        /// constructor and by another tab handing over a conversation in TextReceived.
        /// </summary>
        public void CreateSession(MSNLibrary.Conversation conver)
        {
            try
            {
                this.conversation = conver;
                conversation.Switchboard.TextMessageReceived += new MSNLibrary.TextMessageReceivedEventHandler(Switchboard_TextMessageReceived);
                conversation.Switchboard.ContactLeft += new MSNLibrary.ContactChangedEventHandler(Switchboard_ContactLeft);
                conversation.Switchboard.ContactJoined += new MSNLibrary.ContactChangedEventHandler(Switchboard_ContactJoined);
                conversation.Switchboard.UserTyping += new MSNLibrary.UserTypingEventHandler(Switchboard_UserTyping);
                conversation.Switchboard.ExceptionOccurred += new MSNLibrary.Core.HandlerExceptionEventHandler(Switchboard_ExceptionOccurred);
                conversation.Switchboard.ServerErrorReceived += new MSNLibrary.Core.ErrorReceivedEventHandler(Switchboard_ServerErrorReceived);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("CreateSession(Conversation conver)", "TabPageMSN", ex.ToString());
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
                tabPageMSN.vScrollBar1.Visible = !Block_True;
                tabPageMSN.rtbInput.Enabled = !Block_True;
                tabPageMSN.Enabled = !Block_True;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SetBlock(bool Block_True)", "TabPageMSN", ex.ToString());
            }
        }

        /// <summary>
        /// Sets the friend avatar on the control.
        /// </summary>
        public void SetAvata(System.Drawing.Image img)
        {
            try
            {
                this.tabPageMSN.ImageSetFriend(img);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SetAvata(Image img)", "TabPageMSN", ex.ToString());
            }
        }


        void Switchboard_ServerErrorReceived(object sender, MSNLibrary.MSNErrorEventArgs e)
        {
        }

        void Switchboard_ExceptionOccurred(object sender, MSNLibrary.ExceptionEventArgs e)
        {
        }

        private delegate void UserTypingDelegate();
        /// <summary>
        /// Runs on the UI thread. It shows the indicator, pushes the deadline five seconds ahead
        /// and arms Start, so repeated notices keep extending the deadline.
        /// </summary>
        private void UserTyping()
        {
            try
            {
                tabPageMSN.SetStatusOnline(true);
                endReceiveTyping = DateTime.Now.AddSeconds(5);
                Start = true;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("UserTyping()", "TabPageMSN", ex.ToString());
            }
        }
        /// <summary>
        /// Raised by the switchboard. Disposed tabs are skipped, and only unblocked contacts light
        /// the indicator. Invoke waits until UserTyping has run on the UI thread.
        /// </summary>
        void Switchboard_UserTyping(object sender, MSNLibrary.ContactEventArgs e)
        {
            try
            {
                if (tabPageMSN != null && !base.IsDisposed)
                {
                    if (contact == "")
                        tabPageMSN.Friend = this.Title;

                    if (ci != null)
                        if (!((MSNLibrary.Contact)ci.Tag).Blocked)
                            base.Invoke(new UserTypingDelegate(UserTyping));
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("Switchboard_UserTyping(object sender, ContactEventArgs e)", "TabPageMSN", ex.ToString());
            }
        }

        private void btSend_Click(object sender, EventArgs e)
        {
            try
            {

                sendMessage();
                // Disabled after every click, whether or not the send went through.
                tabPageMSN.btSend.Enabled = false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Tab MSN");
                Program.SaveExceptionError("btSend_Click(object sender, EventArgs e)", "TabPageMSN", ex.ToString());
            }
        }
        private void sendMessage()
        {
            try
            {
                if (this.tabPageMSN.rtbInput.Text.Trim() == "")
                {
                    this.tabPageMSN.rtbInput.Text = "";
                    return;
                }

                // The offline and blocked checks run only once a contact is known.
                if (this.ci != null)
                {
                    // If the list holds this contact and the current ci is not OnServer, the
                    // listed instance replaces it, so the status read next comes from the list.
                    if (Program.contact.Contains(ci.UserID, ai) && !ci.OnServer)
                        this.ci = Program.contact[ci.UserID, ai];

                    // Refused when the listed contact is offline or the owner is offline. The
                    // notice appears as a sent line and the input is cleared.
                    if ((this.ci.Status == ContactStatus.Offline && Program.contact.Contains(ci.UserID, ai)) ||
                        conversation.Messenger.Owner.Status == MSNLibrary.PresenceStatus.Offline)
                    {
                        this.tabPageMSN.AddSendMessage("", "This action was not allowed when Offline.");
                        this.tabPageMSN.Clear();
                        this.tabPageMSN.setFont();
                        return;
                    }

                    if (((MSNLibrary.Contact)this.ci.Tag).Blocked)
                    {
                        // The warning text comes from Program.Language lookups, and the input is
                        // left as typed.
                        this.tabPageMSN.AddReceivedMessage(Program.Language["YouCannotChatWithBlockedContact"], "MSN - " + Program.Language["Warning"]);
                        return;
                    }
                }

                if (this.tabPageMSN.rtbInput.Text.Trim() == "")
                    return;

                MSNLibrary.TextMessage message = new MSNLibrary.TextMessage(this.tabPageMSN.rtbInput.Text);
                     
                this.tabPageMSN.setFont();
                     
                // The message is displayed and logged before it is sent, so a failed send shows
                // the text followed by the "could not be sent" line.
                if (IDUser != null)
                {
                    this.tabPageMSN.AddSendMessage(UserName, message.Text);
                    this.SaveLogView(UsCtrTabpage.LogLine(IDUser, this.tabPageMSN.GetTextBody("MSN", " " + message.Text, true), true),
                        this.IDUser , this.Mail.Substring(0, this.Mail.IndexOf('@')));
                }

                // Colour, font and decorations are copied from the control's current input
                // settings.
                message.Color = tabPageMSN.color;
                message.Font = tabPageMSN.fontName;
                message.Decorations = tabPageMSN.fontStyle;
                
                if (message.Text.Length == 0) return;

                try
                {
                    // After the timeout or any drop, a new conversation is created, handlers are
                    // resubscribed, the contact is invited, and the UI thread waits 1.8 seconds
                    // before sending.
                    if (!conversation.SwitchboardProcessor.Connected)
                    {
                        conversation = conversation.Messenger.CreateConversation();
                        CreateSession();
                        conversation.Invite(ci.Email);
                        System.Threading.Thread.Sleep(1800);
                    }
                    conversation.Switchboard.SendTextMessage(message);
                }
                catch (Exception ex)
                {
                    this.tabPageMSN.AddSendMessage("", "The message above could not be sent.");
                    Program.SaveExceptionError("sendMessage()", "TabPageMSN", ex.ToString());
                    return;
                }

                // The input is cleared only after a successful send.
                tabPageMSN.Clear();
                tabPageMSN.setFont();

                // Switching Enabled off and on restarts the 60-second countdown from now.
                this.timeOut.Enabled = false;
                this.timeOut.Enabled = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERR sendMessage " + ex.Message, "Tab MSN");
                Program.SaveExceptionError("sendMessage()", "TabPageMSN", ex.ToString());
            }

        }

        
        private delegate void TextReceivedDelegate(MSNLibrary.Contact sender, MSNLibrary.TextMessage message);
        /// <summary>
        /// The key is the owner's mail followed by the sender's mail. If a hidden tab with that key
        /// exists, or a visible one does, a parentless tab hands the conversation and message to
        /// it, sets preventDispose and disposes itself. Otherwise this tab takes the key and title
        /// and moves into the visible strip.
        /// </summary>
        public void TextReceived(MSNLibrary.Contact sender, MSNLibrary.TextMessage message)
        {
            try
            {             

                if (this.formConversation.tabItemCollection.Items.ContainsKey(((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail) &&
                    !this.formConversation.tabConversation.Items.ContainsKey(((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail))
                {

                    if (base.Parent == null)
                    {
                        ((TabPageMSN)this.formConversation.tabItemCollection.Items[((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail]).CreateSession(conversation);
                        ((TabPageMSN)this.formConversation.tabItemCollection.Items[((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail]).TextReceived(sender, message);
                        preventDispose = true;
                        base.Dispose();
                        return;
                    }

                    // This tab has a parent, so the waiting tab is shown and dropped from the
                    // hidden collection, and this tab still shows the message below.
                    this.formConversation.tabConversation.AddTab(this.formConversation.tabItemCollection.Items[((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail]);
                    this.formConversation.tabItemCollection.Items.RemoveByKey(((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail);
                }

                else if (!this.formConversation.tabItemCollection.Items.ContainsKey(((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail) &&
                    this.formConversation.tabConversation.Items.ContainsKey(((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail))
                {

                    if (base.Parent == null)
                    {
                        ((TabPageMSN)this.formConversation.tabConversation.Items[((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail]).CreateSession(conversation);                        
                        ((TabPageMSN)this.formConversation.tabConversation.Items[((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail]).TextReceived(sender, message);
                        preventDispose = true;
                        base.Dispose();
                        return;
                    }
                    
                }

                else
                {
                    // No tab owns this key yet, so this tab takes it and is moved from the hidden
                    // collection into the strip.
                    this.Name = ((MSNLibrary.Contact)conversation.Messenger.Owner).Mail + sender.Mail;
                    this.Title = sender.Name + " (MSN)";
                    this.formConversation.tabItemCollection.Items.Remove(this);
                    this.formConversation.tabConversation.AddTab(this);
                }
                              
                    

                if(this.ai == null)
                     this.ai = Program.account[((MSNLibrary.Contact)conversation.Messenger.Owner).Mail, Service.MSN];
                
                // An unknown sender gets a new ContactInfo in the "Others" group. Its name fields
                // use the sender's name with the "@hotmail.com" text removed.
                if (sender.Mail != null)
                {
                    if (!Program.contact.Contains(sender.Mail, ai))
                        this.ci = new ContactInfo(this.ai,
                                  sender.Mail,
                                  sender.Mail,
                                  sender.Name.Replace("@hotmail.com", ""),
                                  sender.Name.Replace("@hotmail.com", ""),
                                  sender.Name.Replace("@hotmail.com", ""),
                                  sender.Name.Replace("@hotmail.com", ""),
                                  "Others",
                                  sender);
                    else
                        this.ci = Program.contact[sender.Mail, ai];
                }

                // Blocked senders stop here, after tab placement, so nothing is shown or logged.
                if (this.ci != null)
                    if (((MSNLibrary.Contact)this.ci.Tag).Blocked)
                        return;

                SetAvata(ci.Avatar);
                this.tabPageMSN.ci = this.ci;
                // ci is known only now, so whether the contact is in the list is decided here
                // (the constructor saw no ci).
                this.NotExistContact = Action_Click();
                this.Mail = sender.Mail;


                string font_Style;
                string fontFace = System.Net.WebUtility.HtmlEncode(message.Font);
                // Named colours are written by name. Otherwise Color.Name is eight ARGB hex
                // digits, and Substring(2, 6) drops the alpha, so "ff1a2b3c" becomes "#1a2b3c".
                if (message.Color.IsNamedColor)
                    font_Style = "<font face=\"" + fontFace + "\" color=" + message.Color.Name + " size =" + this.tabPageMSN.fontsize + "pt><SPAN style=font-size:\"" + this.tabPageMSN.fontsize + "pt\">";
                else
                    font_Style = "<font face=\"" + fontFace + "\" color=#" + message.Color.Name.Substring(2, 6) + " size =" + this.tabPageMSN.fontsize + "pt><SPAN style=font-size:\"" + this.tabPageMSN.fontsize + "pt\">";

                // Each decoration is found by searching the enum's text for the flag's name, so a
                // value whose text lists several names adds several tags.
                if (message.Decorations.ToString().Contains(MSNLibrary.TextDecorations.Bold.ToString()))
                    font_Style += "<B>";

                if (message.Decorations.ToString().Contains(MSNLibrary.TextDecorations.Italic.ToString()))
                    font_Style += "<I>";

                if (message.Decorations.ToString().Contains(MSNLibrary.TextDecorations.Underline.ToString()))
                    font_Style += "<U>";

                if (message.Decorations.ToString().Contains(MSNLibrary.TextDecorations.Strikethrough.ToString()))
                    font_Style += "<Strike>";

                tabPageMSN.lblInfor.Text = "To : " + sender.Name;
                this.contact = sender.Name;
                // The text is HTML-encoded after the font markup, so the sender's markup shows
                // literally.
                tabPageMSN.AddReceivedMessage(sender.Name, font_Style + System.Net.WebUtility.HtmlEncode(message.Text));

                // Written as an incoming log line (false) under the owner name and the sender's
                // mail up to '@'.
                if (IDUser != null)                
                    this.SaveLogView(UsCtrTabpage.LogLine(System.Net.WebUtility.HtmlEncode(this.contact), this.tabPageMSN.GetTextBody("MSN", " " + message.Text, true), false),
                       this.IDUser, this.Mail.Substring(0, this.Mail.IndexOf('@')));
                
                tabPageMSN.Friend = sender.Name;

                // The text ends any typing indicator, and clearing Start stops timer_Tick from
                // acting.
                tabPageMSN.SetStatusOnline(false);
                this.Start = false;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TextReceived", "TabPageMSN", ex.ToString());
            }
        }
        void Switchboard_TextMessageReceived(object sender, MSNLibrary.TextMessageEventArgs e)
        {
            try
            {
                // A tab that handed its conversation to another tab and was disposed stays
                // subscribed; the tab that took it over shows the text.
                if (base.IsDisposed)
                    return;
                // Off the UI thread, TextReceived runs synchronously through Invoke. On the UI
                // thread only firstText is stored, and nothing is displayed.
                if (base.InvokeRequired)
                {
                    base.Invoke(new TextReceivedDelegate(this.TextReceived), new object[] { e.Sender, e.Message});
                    this.firstText = null;
                }
                else
                    this.firstText = e;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Recieve Error" + ex.Message, "Tab MSN");
                Program.SaveExceptionError("Switchboard_TextMessageReceived", "TabPageMSN", ex.ToString());
            }
        }

        void Switchboard_ContactLeft(object sender, MSNLibrary.ContactEventArgs e)
        {
            try
            {
                if (e.Contact.Online)
                {

                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("Switchboard_ContactLeft", "TabPageMSN", ex.ToString());
            }
        }

        void Switchboard_ContactJoined(object sender, MSNLibrary.ContactEventArgs e)
        {
            try
            {
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("Switchboard_ContactJoined", "TabPageMSN", ex.ToString());
            }
        }

        private void TabPageMSN_SizeChanged(object sender, EventArgs e)
        {
            try
            {
                if (tabPageMSN != null)
                {
                    // Keeps the embedded control the same size as the tab once it exists.
                    tabPageMSN.Height = this.Height;
                    tabPageMSN.Width = this.Width;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TabPageMSN_SizeChanged", "TabPageMSN", ex.ToString());
            }
        }

        /// <summary>
        /// With an empty account or contact name the line is buffered in txt; otherwise the buffer
        /// and the line are written together and the buffer is emptied. For example, after "a\n" is
        /// buffered, a complete call with "b" writes "a\nb".
        /// </summary>
        private void SaveLogView(string text, string Account, string Contact)
        {
            try
            {
                if (Account.Length == 0 || Contact.Length == 0)
                {
                    txt = txt + text + "\n";
                    return;
                }

                tabPageMSN.SaveLogFile(txt + text, Account, Contact);
                txt = "";
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SaveLogView(string text, string Account, string Contact)", "TabPageMSN", ex.ToString());
            }
        }

        /// <summary>
        /// Returns false when this.ci is, by reference, one of the account's contacts. Otherwise it
        /// returns true, including when the lookup throws. It also pushes ci into the control
        /// first.
        /// </summary>
        public bool Action_Click()
        {
            bool value = true;
            try
            {
                tabPageMSN.ci = ci;
                foreach (ContactInfo contact in Program.contact.ContactOfAccount(ai))
                    if ((object)contact == (object)this.ci)
                    {
                        value = !value;
                        return value;
                    }
            }
            catch(Exception ex)
            {
                MessageBox.Show("ERROR: " + ex.Message, "Tab MSN");
                Program.SaveExceptionError("Action_Click", "TabPageMSN", ex.ToString());
            }

            return value;
        }

        /// <summary>
        /// Refreshes the control's contact each time the tab is entered.
        /// </summary>
        private void TabPageMSN_Enter(object sender, EventArgs e)
        {
            try
            {
                tabPageMSN.ci = ci;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TabPageMSN_Enter", "TabPageMSN", ex.ToString());
            }
        }

        #region IDisposable Members
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// After the base disposal, the switchboard is closed unless the conversation was handed to
        /// another tab. Errors from closing are ignored.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
            
            try
            {
                if (!preventDispose)
                    conversation.Switchboard.Close();
            }
            catch
            {
            }
        }

        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // TabPageMSN
            // 
            this.Enter += new System.EventHandler(this.TabPageMSN_Enter);
            this.SizeChanged += new System.EventHandler(this.TabPageMSN_SizeChanged);
            this.ResumeLayout(false);

        }

        #endregion

    }
}
