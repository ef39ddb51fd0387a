/*
 * Runs one MSN account session on an MSNLibrary Messenger and feeds its events into the shared
 * contact store and the main form. The constructor applies proxy settings, subscribes every
 * nameserver, connection, mail and conversation handler, then registers the session in the main
 * form's account map and connects. Library events update Program.contact, keyed by contact mail
 * plus this account, and pass UI work through formMain.Invoke. Sign-in builds the contact tree.
 * Synchronization completion sets the account Online and starts a 3-second timer, and online
 * alerts stay muted until it fires. The newmail counter and the firstChange and SyncComplete flags
 * are public state that other code can read.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Timers;
using MSNLibrary;
using MSNLibrary.Core;
using MSNLibrary.DataTransfer;

namespace GARVAVIK
{
    public class ServiceMSN
    {
        /// <summary>
        /// Group that Nameserver_ContactAdded gives to newly added forward-list contacts.
        /// AddContact overwrites it only with a non-empty group, so that group stays in force for
        /// later additions until another one is passed.
        /// </summary>
        string groupAddContact = "Others";
        FrmMain formMain;
        /// <summary>
        /// Unread mail count. It is replaced by each mailbox status report, incremented per new
        /// mail and decreased by MailboxChanged counts, so between status reports it is only a
        /// running estimate.
        /// </summary>
        public short newmail = 0;
        private string username, password;
        private MSNLibrary.Messenger messenger;
        /// <summary>
        /// Started in Nameserver_SynchronizationCompleted and disposed on sign-off. Its AutoReset
        /// defaults to true, so Elapsed repeats every 3000 ms, but each tick only sets firstChange
        /// to false again.
        /// </summary>
        System.Timers.Timer startTime = new System.Timers.Timer(3000);
        /// <summary>
        /// While true, ContactStatusChanged raises no "came online" alerts. This mutes the burst of
        /// presence updates that arrives right after synchronization, until the timer first fires.
        /// </summary>
        public bool firstChange = true;
        /// <summary>
        /// Set only by Nameserver_SynchronizationCompleted. Logout checks it, so a session that
        /// never synchronized is not disconnected through Logout.
        /// </summary>
        public bool SyncComplete = false;
        

        /// <summary>
        /// Proxy settings must be applied before login() because Connect uses ConnectivitySettings.
        /// Handlers are attached first so no early sign-in or error event is missed. The Elapsed
        /// handler is attached after login(), which is harmless because the timer starts only on
        /// synchronization completion.
        /// </summary>
        public ServiceMSN(FrmMain _frmMain, string _user, string _pass)
        {
            this.formMain = _frmMain;
            this.username = _user;
            this.password = _pass;
            this.messenger = new MSNLibrary.Messenger();

            //Set Proxy
            if (Program.configInfo.PageMSN.ProxyType.Equals("SOCKS4"))
            {
                // A ProxyType other than the three recognised strings leaves the messenger's proxy
                // settings untouched by this code. The global option applies only when NetProxy is
                // SOCKS4 or SOCKS5.
                setProxy("SOCKS4", false);
            }
            else if (Program.configInfo.PageMSN.ProxyType.Equals("SOCKS5"))
            {
                setProxy("SOCKS5", false);
            }
            else if (Program.configInfo.PageMSN.ProxyType.Equals("Use Global Proxy Settings"))
            {
                if (Program.configInfo.NetworkInfo.NetProxy.Equals("SOCKS4")) setProxy("SOCKS4", true);
                else if (Program.configInfo.NetworkInfo.NetProxy.Equals("SOCKS5")) setProxy("SOCKS5", true);
            }

            messenger.Credentials.ClientID = "YOUR_CLIENT_ID";
            messenger.Credentials.ClientCode = "YOUR_CLIENT_CODE";

            ((SocketMessageProcessor)messenger.NameserverProcessor).ConnectionEstablished +=
                new System.EventHandler(NameserverProcessor_ConnectionEstablished);
            // SignedIn fills the contact store and tree. SignedOff tears the service down in the
            // UI.
            messenger.Nameserver.SignedIn +=
                new System.EventHandler(Nameserver_SignedIn);
            messenger.Nameserver.SignedOff +=
                new MSNLibrary.SignedOffEventHandler(Nameserver_SignedOff);
            // Synchronization completion is what switches the account to Online, enables Logout
            // and starts the alert-mute timer.
            messenger.Nameserver.SynchronizationCompleted +=
                new System.EventHandler(Nameserver_SynchronizationCompleted);
            // Presence changes drive tree updates, alerts, reopening of chat sessions and avatar
            // downloads.
            messenger.Nameserver.ContactStatusChanged +=
                new MSNLibrary.ContactStatusChangedEventHandler(Nameserver_ContactStatusChanged);
            ((SocketMessageProcessor)messenger.NameserverProcessor).ConnectionException +=
                new MSNLibrary.Core.ProcessorExceptionEventHandler(NameserverProcessor_ConnectionException);
            ((SocketMessageProcessor)messenger.NameserverProcessor).ConnectingException +=
                new MSNLibrary.Core.ProcessorExceptionEventHandler(NameserverProcessor_ConnectingException);
            // Generic handler exceptions and authentication errors are reported separately.
            // UnauthorizedException is filtered out of the generic handler.
            messenger.Nameserver.ExceptionOccurred +=
                new MSNLibrary.Core.HandlerExceptionEventHandler(Nameserver_ExceptionOccurred);
            messenger.Nameserver.AuthenticationError +=
                new MSNLibrary.Core.HandlerExceptionEventHandler(Nameserver_AuthenticationError);
            // New conversations become TabPageMSN tabs when their Initiator is null.
            messenger.ConversationCreated +=
                new MSNLibrary.ConversationCreatedEventHandler(messenger_ConversationCreated);
            // These three mail events all adjust the newmail counter. The last two can also raise
            // alerts.
            messenger.Nameserver.MailboxChanged +=
                new MSNLibrary.MailChangedEventHandler(Nameserver_MailboxChanged);
            messenger.Nameserver.MailboxStatusReceived +=
                new MSNLibrary.MailboxStatusEventHandler(Nameserver_MailboxStatusReceived);
            messenger.Nameserver.NewMailReceived +=
                new MSNLibrary.NewMailEventHandler(Nameserver_NewMailReceived);
            // Forward-list additions create store entries in groupAddContact. Reverse additions
            // may prompt an add request.
            messenger.Nameserver.ContactAdded +=
                new MSNLibrary.ListMutatedAddedEventHandler(Nameserver_ContactAdded);
            messenger.Nameserver.ReverseAdded +=
                new MSNLibrary.ContactChangedEventHandler(Nameserver_ReverseAdded);
            // Runs after all subscriptions, so events raised during connection reach the handlers.
            login();
            startTime.Elapsed += new ElapsedEventHandler(startTime_Elapsed);
        }

        /// <summary>
        /// Exposes the underlying session to other code, such as the conversation tabs.
        /// </summary>
        public MSNLibrary.Messenger Messenger
        {
            get { return messenger; }
        }

        /// <summary>
        /// socks selects SOCKS4 or SOCKS5 and any other value does nothing. globalSetting selects
        /// NetworkInfo over PageMSN as the source of host, port and credentials. Only the SOCKS5
        /// branch sets a proxy username and password, and only when the chosen source's
        /// authentication flag is true. Port values go through Convert.ToInt32, so a value it
        /// cannot convert throws out of the constructor.
        /// </summary>
        private void setProxy(String socks, bool globalSetting)
        {
            if (socks.Equals("SOCKS4"))
            {
                messenger.ConnectivitySettings.ProxyType = MSNLibrary.ProxyType.Socks4;
                messenger.ConnectivitySettings.ProxyHost = globalSetting ?
                    Program.configInfo.NetworkInfo.NetHost : // lay thiet lap proxy chung
                    Program.configInfo.PageMSN.HostProxyType;// lay thiet lap rieng cho contact

                messenger.ConnectivitySettings.ProxyPort = Convert.ToInt32(globalSetting ?
                    Program.configInfo.NetworkInfo.NetPort :// lay thiet lap proxy chung
                    Program.configInfo.PageMSN.PortProxyType);// lay thiet lap rieng cho contact
            }
            else if (socks.Equals("SOCKS5"))
            {
                messenger.ConnectivitySettings.ProxyType = MSNLibrary.ProxyType.Socks5;
                messenger.ConnectivitySettings.ProxyHost = globalSetting ?
                    Program.configInfo.NetworkInfo.NetHost : 
                    Program.configInfo.PageMSN.HostProxyType;

                messenger.ConnectivitySettings.ProxyPort = Convert.ToInt32(globalSetting ?
                    Program.configInfo.NetworkInfo.NetPort :
                    Program.configInfo.PageMSN.PortProxyType);

                // The two credential sources use different flags: NetworkInfo.ProxyAuthen for the
                // global settings and PageMSN.ProxyAuthentication for the MSN-specific ones.
                if (globalSetting)
                {
                    if (Program.configInfo.NetworkInfo.ProxyAuthen)
                    {
                        messenger.ConnectivitySettings.ProxyUsername = Program.configInfo.NetworkInfo.NetUser;
                        messenger.ConnectivitySettings.ProxyPassword = Program.configInfo.NetworkInfo.NetPass;
                    }
                }
                else
                {
                    if (Program.configInfo.PageMSN.ProxyAuthentication)
                    {
                        messenger.ConnectivitySettings.ProxyUsername = Program.configInfo.PageMSN.UserProxyType;
                        messenger.ConnectivitySettings.ProxyPassword = Program.configInfo.PageMSN.PassProxyType;
                    }
                }
            }
        }

        /// <summary>
        /// Fills server host, port and credentials before connecting. The port goes through
        /// Convert.ToInt16, which throws OverflowException for values above 32767. That throw
        /// happens outside the try, so it escapes to the constructor.
        /// </summary>
        private void login()
        {
            messenger.ConnectivitySettings.Host = Program.configInfo.PageMSN.LoginServer;
            messenger.ConnectivitySettings.Port = Convert.ToInt16(Program.configInfo.PageMSN.Port);
            messenger.Credentials.Account = username;
            messenger.Credentials.Password = password;
            try
            {
                /*add dictionary*/
                formMain.chattingMSNAccount.Add(username, this);
                // Any exception from the registration above or from Connect is discarded by the
                // catch below, so the caller of the constructor gets no failure signal from this
                // block.
                messenger.Connect();
            }
            catch
            {
            }
        }
        /// <summary>
        /// Does nothing until SynchronizationCompleted has set SyncComplete, so an attempt still in
        /// progress is not disconnected here.
        /// </summary>
        public void Logout()
        {
            if (SyncComplete)
                messenger.Disconnect();
        }
        /// <summary>
        /// Assigning Owner.Status asks the library to publish the new presence. It is called with
        /// Online when synchronization completes.
        /// </summary>
        public void SetStatus(MSNLibrary.PresenceStatus ps)
        {
            messenger.Owner.Status = ps;
        }

        /// <summary>
        /// Maps presence to an image-list key for the tree node. Online splits on Blocked. Busy,
        /// BRB, Away, InACall, Lunch and Idle all share "msn_busy". Any other status, such as
        /// Offline, yields an empty key.
        /// </summary>
        string getImageStatus(Contact contact)
        {
            switch (contact.Status)
            {
                case PresenceStatus.Online:
                    if (contact.Blocked) return "msn_blockonline";
                    else return "msn_online";
                case PresenceStatus.Busy:
                    return "msn_busy";
                case PresenceStatus.BRB:
                    return "msn_busy";
                case PresenceStatus.Away:
                    return "msn_busy";
                case PresenceStatus.InACall:
                    return "msn_busy";
                case PresenceStatus.Lunch:
                    return "msn_busy";
                case PresenceStatus.Idle:
                    return "msn_busy";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Builds the suffix appended to a contact's display name. For example, Away gives " (" +
        /// Language["Away"] + ")", so a contact "bob" shows as "bob (…)". Online and unlisted
        /// statuses add nothing, and Idle uses literal text that is not looked up in
        /// Program.Language.
        /// </summary>
        string getMessageStatus(PresenceStatus ps)
        {
            switch (ps)
            {
                case PresenceStatus.Online:
                    return "";
                case PresenceStatus.Busy:
                    return " (" + Program.Language["busy"] + ")";
                case PresenceStatus.BRB:
                    return " (" + Program.Language["BeRightBack"] + ")";
                case PresenceStatus.Away:
                    return " (" + Program.Language["Away"] + ")";
                case PresenceStatus.InACall:
                    return " (" + Program.Language["InaCall"] + ")";
                case PresenceStatus.Lunch:
                    return " (" + Program.Language["OutToLunch"] + ")";
                case PresenceStatus.Idle:
                    return " (Idle)";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Collapses the detailed presence into the two-state ContactStatus kept in
        /// Program.contact. Every listed away-like state counts as Online, and everything else
        /// counts as Offline.
        /// </summary>
        ContactStatus getContactStatus(PresenceStatus ps)
        {
            switch (ps)
            {
                case PresenceStatus.Online:
                    return ContactStatus.Online;
                case PresenceStatus.Busy:
                    return ContactStatus.Online;
                case PresenceStatus.BRB:
                    return ContactStatus.Online;
                case PresenceStatus.Away:
                    return ContactStatus.Online;
                case PresenceStatus.InACall:
                    return ContactStatus.Online;
                case PresenceStatus.Lunch:
                    return ContactStatus.Online;
                case PresenceStatus.Idle:
                    return ContactStatus.Online;
                default:
                    return ContactStatus.Offline;
            }
        }

        /// <summary>
        /// Removes the contact only from the forward list. Allowed and blocked list membership is
        /// left as it is.
        /// </summary>
        public void RemoveContact(MSNLibrary.Contact cnt)
        {
            messenger.Nameserver.RemoveContactFromList(cnt, MSNLists.ForwardList);
        }

        /// <summary>
        /// Toggles block state from the contact's current OnBlockedList flag. Calling it twice
        /// restores the original state.
        /// </summary>
        public void BlockUnBlockContact(MSNLibrary.Contact cnt)
        {
            if (cnt.OnBlockedList)
                messenger.Nameserver.UnBlockContact(cnt);
            else
                messenger.Nameserver.BlockContact(cnt);
        }

        /// <summary>
        /// An unknown address goes to AddNewContact. A known one is put on both the forward and the
        /// allowed list. A non-empty group is remembered for Nameserver_ContactAdded, which builds
        /// the store entry when the server confirms. A null group throws on Equals.
        /// </summary>
        public void AddContact(string contact, string group)
        {
            if (!group.Equals("")) groupAddContact = group;
            if (messenger.ContactList[contact] == null)
            {
                messenger.Nameserver.AddNewContact(contact);
            }
            else
            {
                messenger.Nameserver.AddContactToList(messenger.ContactList[contact], MSNLibrary.MSNLists.ForwardList);
                messenger.Nameserver.AddContactToList(messenger.ContactList[contact], MSNLibrary.MSNLists.AllowedList);
            }
        }

        /*
         * FormMain method delegate
         */
        delegate void CreatNodeDelegate();
        /// <summary>
        /// Target of formMain.Invoke. Rebuilds the tree node for this account from the current
        /// Program.contact entries.
        /// </summary>
        private void CreatNode()
        {
            formMain.CreatTreeNode(0, Program.account[username, Service.MSN]);
        }

        delegate void ServiceCloseDelegate();
        /// <summary>
        /// Target of formMain.Invoke. Tells the main form that this account's service has closed.
        /// Every sign-off and error path calls it.
        /// </summary>
        private void ServiceClose()
        {
            formMain.ServiceOnClose(Service.MSN, username);
        }

        delegate void NewMailReceivedDelegate(string from);
        delegate void MailboxStatusReceivedDelegate(string number);
        /// <summary>
        /// The first tick ends the post-synchronization mute on online alerts. Later ticks repeat
        /// the same assignment.
        /// </summary>
        private void startTime_Elapsed(object sender, ElapsedEventArgs e)
        {
            firstChange = false;
        }

        /// <summary>
        /// Sets the owner picture when the socket connects. Unless NotIcon is set, it loads the
        /// configured avatar file. If loading throws, for example because the file is missing, it
        /// falls back to the image already shown in the main form's avatar box.
        /// </summary>
        private void NameserverProcessor_ConnectionEstablished(object sender, System.EventArgs e)
        {  
                try
                {
                if(!Program.configInfo.PageAccount.NotIcon)
                    messenger.Owner.InitImage = System.Drawing.Image.FromFile(Program.configInfo.PathAvatar);
                }
                catch
                {
                    messenger.Owner.InitImage = formMain.pbAvatar.Image;
                }
            }
        delegate void ReverseAddedDelegate(Contact contact);
        private void Nameserver_SignedIn(object sender, System.EventArgs e)
        {
            foreach (Contact c in messenger.ContactList.Forward)
            {
                if (Program.contact.Contains(c.Mail, Program.account[username, Service.MSN]))
                {
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].Email = c.Mail;
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].NickName = c.Name.Replace("@hotmail.com", "");
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].ScreenName = c.Name.Replace("@hotmail.com", "");
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].FirstName = c.Name.Replace("@hotmail.com", "");
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].LastName = c.Name.Replace("@hotmail.com", "");
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].Tag = c;
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].Status = ContactStatus.Offline;
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].OnServer = true;
                    Program.contact[c.Mail, Program.account[username, Service.MSN]].Avatar = Properties.Resources.noavatar;
                    // Skips the creation below so each mail and account pair has only one store
                    // entry.
                    continue;
                }
                ContactInfo cmsn = new ContactInfo(Program.account[username, Service.MSN],
                    c.Mail, c.Mail,
                    c.Name.Replace("@hotmail.com", ""),
                    c.Name.Replace("@hotmail.com", ""),
                    c.Name.Replace("@hotmail.com", ""),
                    c.Name.Replace("@hotmail.com", ""),
                    "Others", c);
                cmsn.OnServer = true;
                Program.contact.Add(cmsn);
            }
                // Invoke waits for the tree rebuild to finish, so the tree exists before any
                // add-request forms are shown.
                formMain.Invoke(new CreatNodeDelegate(CreatNode));

                // A contact on the reverse list but on none of the user's own lists has added this
                // account without any decision from the user yet. The same test is used in
                // Nameserver_ReverseAdded.
                foreach (Contact c in messenger.ContactList.Reverse)
                {
                    if (!c.OnAllowedList && !c.OnBlockedList && !c.OnForwardList)
                        formMain.Invoke(new ReverseAddedDelegate(ReverseAdded), c);
                }
            
        }

        /// <summary>
        /// Closes the service in the UI and disposes the mute timer. Only the OtherClient reason,
        /// meaning a sign-in elsewhere, shows a message.
        /// </summary>
        private void Nameserver_SignedOff(object sender, MSNLibrary.SignedOffEventArgs e)
        {
            formMain.Invoke(new ServiceCloseDelegate(ServiceClose));
            startTime.Dispose();
            if (e.SignedOffReason == MSNLibrary.SignedOffReason.OtherClient)
            {
                formMain.Invoke(new MessageShowDelegate(SignedOff));
            }
        }

        /// <summary>
        /// SyncComplete is set first, so Logout works from here on. Going Online then causes the
        /// presence burst that firstChange mutes until the timer fires three seconds later.
        /// </summary>
        private void Nameserver_SynchronizationCompleted(object sender, System.EventArgs e)
        {
            SyncComplete = true;
            SetStatus(MSNLibrary.PresenceStatus.Online);
            startTime.Start();
            Program.account[username, Service.MSN].ConnectionState = ConnectionState.Connected;
        }

        delegate void ContactStatusChangedDelegate(MSNLibrary.Contact contact);
        private void ContactStatusChanged(Contact contact)
        {
            // With an empty tree, or an MSN branch with no children, the contact is placed through
            // OnlineContacts before the transition checks.
            if (formMain.tvContacts.Nodes.Count == 0)
            {
                formMain.OnlineContacts(Program.contact[contact.Mail, Program.account[username,Service.MSN]]);
            }
            else if (formMain.tvContacts.Nodes.ContainsKey("MSN"))
            {
                if (formMain.tvContacts.Nodes["MSN"].Nodes.Count == 0)
                    formMain.OnlineContacts(Program.contact[contact.Mail, Program.account[username, Service.MSN]]);
            }
            // Offline-to-online transition. It alerts only once firstChange is false, so a contact
            // found online within three seconds of synchronization produces no alert. It also
            // focuses the conversation input if that window is visible and not minimized, and
            // otherwise activates the main form.
            if (Program.contact[contact.Mail, Program.account[username, Service.MSN]].Status == ContactStatus.Offline && getContactStatus(contact.Status) == ContactStatus.Online && !firstChange)
            {
                if (Program.configInfo.AlertContactOnline.AlertMess)
                {
                    FrmStatusAlert f = new FrmStatusAlert(contact.Mail, Service.MSN, ContactStatus.Online);
                    f.Show();
                }
                if (formMain.formConversation != null)
                {
                    if (formMain.formConversation.Visible && formMain.formConversation.WindowState != FormWindowState.Minimized)
                        formMain.formConversation.FocusInput();
                    else formMain.Activate();
                }
            }
            // Online-to-offline transition. Unlike the online case, this is not muted by
            // firstChange.
            if (Program.contact[contact.Mail, Program.account[username, Service.MSN]].Status == ContactStatus.Online && getContactStatus(contact.Status) == ContactStatus.Offline)
            {
                if (Program.configInfo.AlertContactOffline.AlertMess)
                {
                    FrmStatusAlert f = new FrmStatusAlert(contact.Mail, Service.MSN, ContactStatus.Offline);
                    f.Show();
                }
                if (formMain.formConversation != null)
                {
                    if (formMain.formConversation.Visible && formMain.formConversation.WindowState != FormWindowState.Minimized)
                        formMain.formConversation.FocusInput();
                    else formMain.Activate();
                }
            }
            // Must run after both transition checks, because they compare against the old stored
            // status.
            Program.contact[contact.Mail, Program.account[username, Service.MSN]].Status = getContactStatus(contact.Status);

            if (getContactStatus(contact.Status) == ContactStatus.Offline)
            {
                formMain.OfflineContacts(Program.contact[contact.Mail, Program.account[username, Service.MSN]]);
            }
            else
            {
                formMain.OnlineContacts(Program.contact[contact.Mail, Program.account[username, Service.MSN]]);
                    Program.contact[contact.Mail, Program.account[username, Service.MSN]].NickName = contact.Name.Replace("@hotmail.com", "");
                    Program.contact[contact.Mail, Program.account[username, Service.MSN]].ScreenName = contact.Name.Replace("@hotmail.com", "");
                    Program.contact[contact.Mail, Program.account[username, Service.MSN]].FirstName = contact.Name.Replace("@hotmail.com", "");
                    Program.contact[contact.Mail, Program.account[username, Service.MSN]].LastName = contact.Name.Replace("@hotmail.com", "");
                    string temp = "";
                    // temp becomes the key of the parent node under which the contact's node sits
                    // for the current sort. The Status case reads the value just stored, which is
                    // "Online" here. An unlisted sort type restyles a top-level node and returns.
                    switch (formMain.SortType)
                    {
                        case (int)SortType.Service:
                            temp = "MSN";
                            break;
                        case (int)SortType.Status:
                            temp = Program.contact[contact.Mail, Program.account[username, Service.MSN]].Status.ToString();
                            break;
                        case (int)SortType.Group:
                            temp = Program.contact[contact.Mail, Program.account[username, Service.MSN]].Group;
                            break;
                        default:
                            // The node must already exist under this key, because the indexer
                            // returns null for a missing key and setting Text would then throw.
                            formMain.tvContacts.Nodes[contact.Mail + "@" + username + ".MSN"].Text = contact.Name.Replace("@hotmail.com", "") + getMessageStatus(contact.Status);
                            formMain.tvContacts.Nodes[contact.Mail + "@" + username + ".MSN"].ImageKey = getImageStatus(contact);
                            formMain.tvContacts.Nodes[contact.Mail + "@" + username + ".MSN"].SelectedImageKey = getImageStatus(contact);
                            if(contact.Status != PresenceStatus.Offline)
                                formMain.tvContacts.Nodes[contact.Mail + "@" + username + ".MSN"].ForeColor = Color.FromArgb(153, 141, 72);
                            return;
                     }
                    formMain.tvContacts.Nodes[temp].Nodes[contact.Mail + "@" + username + ".MSN"].Text = contact.Name.Replace("@hotmail.com", "") + getMessageStatus(contact.Status);
                    formMain.tvContacts.Nodes[temp].Nodes[contact.Mail + "@" + username + ".MSN"].ImageKey = getImageStatus(contact);
                    formMain.tvContacts.Nodes[temp].Nodes[contact.Mail + "@" + username + ".MSN"].SelectedImageKey = getImageStatus(contact);
                    if (contact.Status != PresenceStatus.Offline)
                    formMain.tvContacts.Nodes[temp].Nodes[contact.Mail + "@" + username + ".MSN"].ForeColor = Color.FromArgb(153, 141, 72);
            }
        }

        /// <summary>
        /// Ignores contacts not on the forward list. When a contact comes online from Offline and
        /// has an open MSN tab keyed by username + mail in either tab collection, a fresh
        /// conversation is created, the contact is invited, and the tab gets the new session. Tree
        /// work is marshalled with Invoke before the avatar fetch. Any exception is discarded.
        /// </summary>
        private void Nameserver_ContactStatusChanged(object sender, MSNLibrary.ContactStatusChangeEventArgs e)
        {
            try
            {
                if (!e.Contact.OnForwardList) return;
                if (e.OldStatus == PresenceStatus.Offline && e.Contact.Online && formMain.formConversation != null)
                {
                    // The tab key is username and contact mail joined with no separator. Each
                    // collection is checked separately, so a contact found in both gets two
                    // conversations.
                    if (formMain.formConversation.tabConversation.Items.ContainsKey(username + e.Contact.Mail))
                    {
                        Conversation conversation = messenger.CreateConversation();
                        conversation.Invite(e.Contact.Mail);
                        ((TabPageMSN)formMain.formConversation.tabConversation.Items[username + e.Contact.Mail]).CreateSession(conversation);
                    }
                    if (formMain.formConversation.tabItemCollection.Items.ContainsKey(username + e.Contact.Mail))
                    {
                        Conversation conversation = messenger.CreateConversation();
                        conversation.Invite(e.Contact.Mail);
                        ((TabPageMSN)formMain.formConversation.tabItemCollection.Items[username + e.Contact.Mail]).CreateSession(conversation);
                    }
                }
                formMain.Invoke(new ContactStatusChangedDelegate(ContactStatusChanged), e.Contact);
                GetAvatar(e.Contact);
            }
            catch { }
        }
        /// <summary>
        /// Publishes whatever image the main form's avatar box currently holds as this account's
        /// display picture.
        /// </summary>
        public void SetAvatar()
        {
            MSNLibrary.DisplayImage di = new MSNLibrary.DisplayImage();
            di.Image = formMain.pbAvatar.Image;
            messenger.Owner.DisplayImage = di; 
        }

        /// <summary>
        /// Only for non-offline contacts that advertise a DisplayImage. If the image is not loaded
        /// yet, a P2P transfer is requested through the contact's SLP handler and the DisplayImage
        /// is stored in ClientData so session_TransferFinished can retrieve it. An image that is
        /// already loaded is copied into the store right away.
        /// </summary>
        public void GetAvatar(MSNLibrary.Contact contact)
        {
            if (contact.Status != PresenceStatus.Offline && contact.DisplayImage != null)
            {
                if (contact.DisplayImage.Image == null)
                {
                    try
                    {
                        MSNSLPHandler slpHandler;
                        slpHandler = messenger.GetMSNSLPHandler(contact.Mail);
                        P2PTransferSession p2pTransferSession = slpHandler.SendInvitation(
                            ((MSNLibrary.Contact)messenger.Owner).Mail,
                            contact.Mail,
                            contact.DisplayImage);
                        p2pTransferSession.TransferFinished += new System.EventHandler(session_TransferFinished);
                        p2pTransferSession.ClientData = contact.DisplayImage;
                    }
                    catch { }
                }
                else Program.contact[contact.Mail, Program.account[username, Service.MSN]].Avatar = contact.DisplayImage.Image;
            }
        }

        /// <summary>
        /// Gets the DisplayImage back from ClientData and asks it to load the transferred data. The
        /// store entry is updated only when an image resulted and the remote contact still has an
        /// entry for this account.
        /// </summary>
        private void session_TransferFinished(object sender, EventArgs e)
        {
            try
            {
                P2PTransferSession p2pTransferSession = (P2PTransferSession)sender;
                MSNLibrary.DisplayImage di = (MSNLibrary.DisplayImage)p2pTransferSession.ClientData;
                di.RetrieveImage();
                if (di.Image != null && Program.contact.Contains(p2pTransferSession.MessageSession.RemoteContact, Program.account[username, Service.MSN]))
                    Program.contact[p2pTransferSession.MessageSession.RemoteContact, Program.account[username, Service.MSN]].Avatar = di.Image;
            }
            catch { }
        }

        /// <summary>
        /// Connection loss closes the service first and then asks the user to check the network.
        /// Both calls wait for the UI thread.
        /// </summary>
        private void NameserverProcessor_ConnectionException(object sender, MSNLibrary.ExceptionEventArgs e)
        {
                formMain.Invoke(new ServiceCloseDelegate(ServiceClose));
                formMain.Invoke(new MessageShowDelegate(CheckNet));
            
        }

        /// <summary>
        /// Failure while connecting is handled exactly as a lost connection.
        /// </summary>
        private void NameserverProcessor_ConnectingException(object sender, MSNLibrary.ExceptionEventArgs e)
        {
                formMain.Invoke(new ServiceCloseDelegate(ServiceClose));
                formMain.Invoke(new MessageShowDelegate(CheckNet));
            
        }

        /// <summary>
        /// UnauthorizedException is left to other handling such as Nameserver_AuthenticationError.
        /// Other handler errors show the reconnect message before closing the service, which is the
        /// reverse of the order in the connection handlers.
        /// </summary>
        private void Nameserver_ExceptionOccurred(object sender,
            MSNLibrary.ExceptionEventArgs e)
        {
            if (e.Exception is UnauthorizedException)
                return;
            formMain.Invoke(new MessageShowDelegate(Reconect));
            formMain.Invoke(new ServiceCloseDelegate(ServiceClose));
        }

        /// <summary>
        /// Closes the service, then reports a wrong user name or password for this account.
        /// </summary>
        private void Nameserver_AuthenticationError(object sender,
            MSNLibrary.ExceptionEventArgs e)
        {
            formMain.Invoke(new ServiceCloseDelegate(ServiceClose));
            formMain.Invoke(new MessageShowDelegate(WrongPass));
        }
        delegate void MessageShowDelegate();
        
        /// <summary>
        /// Message text combines localized strings with the account name in quotes.
        /// </summary>
        private void WrongPass()
        {
            OMMessageBox msg = new OMMessageBox();
            msg.Show(Program.Language["MessageFromMSNAccount"] + " \"" + username + "\":" + Program.Language["WrongUserOrPassword"], "MSN");
        }

        private void Reconect()
        {
            OMMessageBox msg = new OMMessageBox();
            msg.Show(Program.Language["PleaseReconnectMSN"], "MSN");
        }

        private void CheckNet()
        {
            OMMessageBox msg = new OMMessageBox();
            msg.Show(Program.Language["PleaseCheckYourNetwork"], Program.Language["MSNConnectingError"]);
        }
        /// <summary>
        /// Shown only when sign-off was caused by a sign-in from another client.
        /// </summary>
        private void SignedOff()
        {
            OMMessageBox msg = new OMMessageBox();
            msg.Show(Program.Language["MSNAccount"] + username + Program.Language["SignedInOnOtherComputer"], "ALVELIO MultiMessenger");
        }

        delegate void ConversationCreatedDelegate(Conversation conversation);
        /// <summary>
        /// Runs on the main form's thread through Invoke. Builds a tab bound to the conversation
        /// window.
        /// </summary>
        private void ConversationCreated(MSNLibrary.Conversation conversation)
        {
            TabPageMSN tabPage = new TabPageMSN(conversation, this.formMain.formConversation); 
            // forces creation of the window handle
            IntPtr ptrTemp = tabPage.Handle ;
            // If the tab captured a first message before its handle existed, that message is
            // delivered now so it appears in the tab.
            if (tabPage.firstText != null) tabPage.TextReceived(tabPage.firstText.Sender, tabPage.firstText.Message);
        }

        /// <summary>
        /// Only conversations whose Initiator is null get a tab from this handler.
        /// </summary>
        private void messenger_ConversationCreated(object sender, MSNLibrary.ConversationCreatedEventArgs e)
        {
            if (e.Initiator == null)
            {
                formMain.Invoke(new ConversationCreatedDelegate(ConversationCreated), e.Conversation);
            }
        }

        /// <summary>
        /// Raises the unread-count alert when the alert option is on. Then it either focuses the
        /// conversation input or activates the main form, the same way as for contact alerts.
        /// </summary>
        private void MailboxStatusReceived(string number)
        {
            if (Program.configInfo.AlertReceiveEmail.AlertMess)
            {
                FrmEmailAlert f = new FrmEmailAlert(Service.MSN, username,
                    Program.Language["Youhave"] + number + Program.Language["UnreadMessage"]);
                f.Show();
            }
            if (formMain.formConversation != null)
            {
                if (formMain.formConversation.Visible && formMain.formConversation.WindowState != FormWindowState.Minimized)
                    formMain.formConversation.FocusInput();
                else formMain.Activate();
            }
        }
        /// <summary>
        /// Replaces newmail with the server's unread count. Convert.ToInt16 throws above 32767. The
        /// alert is shown only when this account has notifications on and at least one unread
        /// message exists. The count is passed as a string inside an object array for Invoke.
        /// </summary>
        private void Nameserver_MailboxStatusReceived(object sender, MailboxStatusEventArgs e)
        {
            newmail = Convert.ToInt16(e.InboxUnread);
            if (Program.account[username, Service.MSN].NewMailNotification && e.InboxUnread > 0)
            {
                formMain.Invoke(new MailboxStatusReceivedDelegate(MailboxStatusReceived), new object[] { e.InboxUnread.ToString() });
            }
        }

        /// <summary>
        /// Names the sender in the alert text. Focus handling matches MailboxStatusReceived.
        /// </summary>
        private void NewMailReceived(string from)
        {
            if (Program.configInfo.AlertReceiveEmail.AlertMess)
            {
                FrmEmailAlert f = new FrmEmailAlert(Service.MSN, username, Program.Language["YouHaveNewMessagesFrom"] + from);
                f.Show();
            }
            if (formMain.formConversation != null)
            {
                if (formMain.formConversation.Visible && formMain.formConversation.WindowState != FormWindowState.Minimized)
                    formMain.formConversation.FocusInput();
                else formMain.Activate();
            }
        }
        /// <summary>
        /// The counter goes up even when notifications are off, so newmail still tracks arrivals.
        /// </summary>
        private void Nameserver_NewMailReceived(object sender, NewMailEventArgs e)
        {
            // fired when new mail arrives
            newmail ++;
            if (Program.account[username, Service.MSN].NewMailNotification)
            {
                formMain.Invoke(new NewMailReceivedDelegate(NewMailReceived), e.FromEmail);
            }
        }

        /// <summary>
        /// Subtracts the changed count. The cast to short truncates, and nothing keeps the counter
        /// from going below zero.
        /// </summary>
        private void Nameserver_MailboxChanged(object sender, MSNLibrary.MailChangedEventArgs e)
        {
            newmail -= (short)e.Count;
        }
        /// <summary>
        /// Only forward-list additions create a store entry, placed in groupAddContact, and then
        /// the account's tree node is rebuilt. Additions to other lists are ignored here.
        /// </summary>
        private void Nameserver_ContactAdded(object sender, MSNLibrary.ListMutateEventArgs e)
        {
            if (e.AffectedList == MSNLists.ForwardList)
            {
                    ContactInfo cmsn = new ContactInfo(Program.account[username, Service.MSN],
                    e.Contact.Mail, e.Contact.Mail,
                    e.Contact.Name.Replace("@hotmail.com", ""),
                    e.Contact.Name.Replace("@hotmail.com", ""),
                    e.Contact.Name.Replace("@hotmail.com", ""),
                    e.Contact.Name.Replace("@hotmail.com", ""),
                    groupAddContact, e.Contact);
                cmsn.OnServer = true;
                Program.contact.Add(cmsn);
                formMain.Invoke(new CreatNodeDelegate(CreatNode));
            }
        }

        /// <summary>
        /// Opens an add-request form bound to this service, which can call back into AddContact or
        /// BlockUnBlockContact.
        /// </summary>
        private void ReverseAdded(Contact contact)
        {
                FrmAddRequest f = new FrmAddRequest(this, contact);
                f.Show();   

        }
        
        /// <summary>
        /// Prompts only for contacts on none of the user's lists, the same filter SignedIn applies
        /// to the reverse list.
        /// </summary>
        private void Nameserver_ReverseAdded(object sender, MSNLibrary.ContactEventArgs e)
        {
            if (!e.Contact.OnForwardList && !e.Contact.OnAllowedList && !e.Contact.OnBlockedList)
            {
                    formMain.Invoke(new ReverseAddedDelegate(ReverseAdded), e.Contact);
            }
        }
    }
}
