using System;
using System.Text;
using System.Windows.Forms;
using System.Net;
using System.IO;
using Atom.Core;
using Atom.Core.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Timers;
using System.Globalization;
using XMPP;
using XMPP.protocol.iq.roster;
using XMPP.protocol.client;
using XMPP.protocol.iq.vcard;
using XMPP.protocol.x.data;
using XMPP.Xml.Dom;

namespace GARVAVIK
{
    public class ServiceGTalk
    {
        private XmppClientConnection gtalkConnection;
        private string username, password;
        private FrmMain formMain;
        private delegate void CreateNodeDelegate(int index);

        private bool firstCheckMail = true;
        private delegate void mailAlertDelegate(string str);

        public short newMail = 0;
        private string lastAccessed = "01-Jan-1900 00:00:00";

        /// <summary>
        /// 60000 ms, so the inbox is checked once a minute after login.
        /// </summary>
        System.Timers.Timer timeCheckMail = new System.Timers.Timer(60000);

        private bool firstTime = true;
        /// <summary>
        /// 5000 ms window after the roster ends during which online alerts are suppressed.
        /// </summary>
        System.Timers.Timer startTime = new System.Timers.Timer(5000);
        private bool firstPresence = true;

        public ServiceGTalk(string user, string pass, FrmMain frm)
        {
                username = user;
                password = pass;
                formMain = frm;

                gtalkConnection = new XmppClientConnection();
                gtalkConnection.Server = "gmail.com";
                gtalkConnection.ConnectServer = Properties.Settings.Default.GTalkServer;
                gtalkConnection.Port = Properties.Settings.Default.GTalkPort;
                gtalkConnection.UseStartTLS = true;
                // The service's own proxy setting takes precedence. "Use Global Proxy Settings"
                // falls back to the network-wide SOCKS type, and any other value connects
                // directly.
                if (Program.configInfo.PageGoggle.ProxyType.Equals("SOCKS4"))
                {
                    this.setProxy("SOCKS4", false);
                }
                else if (Program.configInfo.PageGoggle.ProxyType.Equals("SOCKS5"))
                {
                    this.setProxy("SOCKS5", false);
                }
                else if (Program.configInfo.PageGoggle.ProxyType.Equals("Use Global Proxy Settings"))
                {
                    if (Program.configInfo.NetworkInfo.NetProxy.Equals("SOCKS4"))
                        this.setProxy("SOCKS4", true);
                    else if (Program.configInfo.NetworkInfo.NetProxy.Equals("SOCKS5"))
                        this.setProxy("SOCKS5", true);
                }
                gtalkConnection.OnAuthError += new OnXmppErrorHandler(gtalkConnection_OnAuthError);
                gtalkConnection.OnError += new ErrorHandler(gtalkConnection_OnError);
                gtalkConnection.OnLogin += new ObjectHandler(gtalkConnection_OnLogin);
                gtalkConnection.OnClose += new ObjectHandler(gtalkConnection_OnClose);
                gtalkConnection.OnMessage += new XmppClientConnection.MessageHandler(gtalkConnection_OnMessage);
                gtalkConnection.OnPresence += new XmppClientConnection.PresenceHandler(gtalkConnection_OnPresence);
                gtalkConnection.OnRosterEnd += new ObjectHandler(gtalkConnection_OnRosterEnd);
                gtalkConnection.OnRosterItem += new XmppClientConnection.RosterHandler(gtalkConnection_OnRosterItem);

                this.login();

                // The mail timer is started only from OnLogin. That handler runs on the UI thread
                // after this constructor returns, so attaching Elapsed here is still in time.
                timeCheckMail.AutoReset = true;
                timeCheckMail.Elapsed += new ElapsedEventHandler(timeCheckMail_Elapsed);

                startTime.Elapsed += new ElapsedEventHandler(startTime_Elapsed);
        }

        /// <summary>
        /// Proxy setup must happen before Open. Only SOCKS4 and SOCKS5 are handled, and only SOCKS5
        /// sends a proxy username and password.
        /// </summary>
        private void setProxy(string socks, bool globalSetting)
        {
            if (socks.Equals("SOCKS4"))
            {
                this.gtalkConnection.ClientSocket.ProxyType = XMPP.net.SocketProxyType.Socks4;
                this.gtalkConnection.ClientSocket.ProxyHost = globalSetting ? Program.configInfo.NetworkInfo.NetHost : Program.configInfo.PageGoggle.Host;
                // Convert.ToInt32 throws on a non-numeric port string. Because this runs from the
                // constructor, that throw propagates to whoever creates the service.
                this.gtalkConnection.ClientSocket.ProxyPort = Convert.ToInt32(globalSetting ? Program.configInfo.NetworkInfo.NetPort : Program.configInfo.PageGoggle.Port);
            }
            else if (socks.Equals("SOCKS5"))
            {
                this.gtalkConnection.ClientSocket.ProxyType = XMPP.net.SocketProxyType.Socks5;
                this.gtalkConnection.ClientSocket.ProxyHost = globalSetting ? Program.configInfo.NetworkInfo.NetHost : Program.configInfo.PageGoggle.Host;
                this.gtalkConnection.ClientSocket.ProxyPort = Convert.ToInt32(globalSetting ? Program.configInfo.NetworkInfo.NetPort : Program.configInfo.PageGoggle.Port);
                if (globalSetting)
                {
                    if (Program.configInfo.NetworkInfo.ProxyAuthen)
                    {
                        this.gtalkConnection.ClientSocket.ProxyUsername = Program.configInfo.NetworkInfo.NetUser;
                        this.gtalkConnection.ClientSocket.ProxyPassword = Program.configInfo.NetworkInfo.NetPass;
                    }
                }
                else
                {
                    if (Program.configInfo.PageGoggle.ReqProxy)
                    {
                        this.gtalkConnection.ClientSocket.ProxyUsername = Program.configInfo.PageGoggle.UserName;
                        this.gtalkConnection.ClientSocket.ProxyPassword = Program.configInfo.PageGoggle.Pass;
                    }
                }
            }
        }

        private void login()
        {
            // The account is registered with the main form before connecting, so it is listed even
            // if Open fails. Open's exceptions are swallowed, and failures are reported through
            // OnError and OnAuthError.
            formMain.chattingGTalkAccount.Add(username, this);
            try
            {
                gtalkConnection.Open(username, password);
            }
            catch { }
        }

        public XmppClientConnection GtalkConnection
        {
            get { return gtalkConnection; }
        }

        public void Logout()
        {
            // Close and timer disposal happen only for a connected account. In any other state
            // this does nothing.
            if (Program.account[username, Service.GTalk].ConnectionState == ConnectionState.Connected)
            {
                gtalkConnection.Close();
                timeCheckMail.Dispose();
            }
        }

        private void CreateNode(int index)
        {
            // Index 0 is the full build after the roster ends, and index 1 is used for later
            // single additions.
            if (index == 0)
                formMain.CreatTreeNode(0, Program.account[username, Service.GTalk]);
            else
                formMain.CreatTreeNode(1, Program.account[username, Service.GTalk]);
        }

        private void timeCheckMail_Elapsed(object sender, ElapsedEventArgs e)
        {
            CheckMailNow();
        }

        private void startTime_Elapsed(object sender, ElapsedEventArgs e)
        {
            firstPresence = false;
        }

        public void SetStatus(ShowType type, string message)
        {
            gtalkConnection.Status = message;
            gtalkConnection.Show = type;
            gtalkConnection.SendMyPresence();
        }

        private void gtalkConnection_OnRosterItem(object sender, RosterItem item)
        {
            if (formMain.InvokeRequired)
            {
                // Program.contact is shared by every account's connection thread.
                formMain.BeginInvoke(new XmppClientConnection.RosterHandler(gtalkConnection_OnRosterItem), new object[] { sender, item });
                return;
            }
            // Only contacts with a two-way subscription enter the shared list. Pending or
            // one-sided entries are skipped until they become mutual.
            if (item.Subscription != SubscriptionType.both)
                return;
            string name = "";
            if (item.Name == null)
                name = item.Jid.User;
            else
                name = item.Name;
            // Existing contacts are keyed by the user part of the JID plus this account. Their
            // fields are overwritten and reset to Offline with the default avatar, and presence
            // and vCard replies then fill them in again.
            if (Program.contact.Contains(item.Jid.User, Program.account[username, Service.GTalk]))
            {
                Program.contact[item.Jid.User, Program.account[username, Service.GTalk]].Email = item.Jid.Bare;
                Program.contact[item.Jid.User, Program.account[username, Service.GTalk]].NickName = name;
                Program.contact[item.Jid.User, Program.account[username, Service.GTalk]].ScreenName = name;
                Program.contact[item.Jid.User, Program.account[username, Service.GTalk]].Tag = item.Jid;
                Program.contact[item.Jid.User, Program.account[username, Service.GTalk]].Status = ContactStatus.Offline;
                Program.contact[item.Jid.User, Program.account[username, Service.GTalk]].OnServer = true;
                Program.contact[item.Jid.User, Program.account[username, Service.GTalk]].Avatar = Properties.Resources.noavatar;
            }
            else
            {
                // A new contact's nickname and screen name are both the roster name, or the JID
                // user part when the roster gives no name. It is placed in the "Others" group.
                ContactInfo contact = new ContactInfo(Program.account[username, Service.GTalk],
                    item.Jid.User, item.Jid.Bare, name,
                    name, "", "", "Others", item.Jid);
                contact.OnServer = true;
                Program.contact.Add(contact);
            }
            // During the first roster load the tree is built once, in OnRosterEnd with index 0.
            // Items that arrive after that, such as newly accepted contacts, each rebuild it with
            // index 1.
            if (!firstTime)
                formMain.BeginInvoke(new CreateNodeDelegate(CreateNode), 1);
        }

        private void gtalkConnection_OnRosterEnd(object sender)
        {
            if (formMain.InvokeRequired)
            {
                // Follows the roster items posted before it, so they still see firstTime.
                formMain.BeginInvoke(new ObjectHandler(gtalkConnection_OnRosterEnd), new object[] { sender });
                return;
            }
            formMain.BeginInvoke(new CreateNodeDelegate(CreateNode), 0);
            this.SetStatus(ShowType.NONE, "");
            // This must follow the BeginInvoke above. Otherwise roster items still arriving on the
            // connection thread would each request their own rebuild during the initial load.
            firstTime = false;
            // This starts the five-second window that ends presence-alert suppression. The timer
            // keeps its default AutoReset, so the handler keeps running and only sets the flag to
            // false again.
            startTime.Start();
            this.SetAvatar();
        }

        private void gtalkConnection_OnPresence(object sender, Presence pres)
        {
            if (formMain.InvokeRequired)
            {
                // agsXMPP raises its events off the UI thread. Each handler re-posts itself to the
                // form's thread before touching controls, and returns so the body runs only once.
                formMain.BeginInvoke(new XmppClientConnection.PresenceHandler(gtalkConnection_OnPresence), new object[] { sender, pres });
                return;
            }
            switch (pres.Type)
            {
                case PresenceType.subscribe:
                    FrmAddRequest formRequest = new FrmAddRequest(GtalkConnection, pres.From);
                    formRequest.Show();
                    break;
                case PresenceType.subscribed:
                    break;
                case PresenceType.unsubscribe:
                    break;
                case PresenceType.unsubscribed:
                    break;
                case PresenceType.error:
                    break;
                case PresenceType.unavailable:
                    if (!Program.contact.Contains(pres.From.User, Program.account[username, Service.GTalk]))
                        return;
                    // When the tree, or the GTalk branch of it, has no nodes yet, the contact is
                    // added as online first. This gives the later offline or online update a node
                    // to work on.
                    if (formMain.tvContacts.Nodes.Count == 0)
                    {
                        formMain.OnlineContacts(Program.contact[pres.From.User, Program.account[username, Service.GTalk]]);
                    }
                    else
                        if (formMain.tvContacts.Nodes.ContainsKey("GTalk"))
                        {
                            if (formMain.tvContacts.Nodes["GTalk"].Nodes.Count == 0)
                                formMain.OnlineContacts(Program.contact[pres.From.User, Program.account[username, Service.GTalk]]);
                        }
                    // The offline alert fires only if the contact was shown Online, so repeated
                    // unavailable stanzas for a contact already offline stay silent.
                    if (Program.contact[pres.From.User, Program.account[username, Service.GTalk]].Status == ContactStatus.Online)
                    {
                        if (Program.configInfo.AlertContactOffline.AlertMess)
                        {
                            FrmStatusAlert alert = new FrmStatusAlert(pres.From.User, Service.GTalk, ContactStatus.Offline);
                            alert.Show();
                        }
                        if (formMain.formConversation != null)
                        {
                            if (formMain.formConversation.Visible && (formMain.formConversation.WindowState != FormWindowState.Minimized))
                                formMain.formConversation.FocusInput();
                            else
                                formMain.Activate();
                        }
                    }
                    Program.contact[pres.From.User, Program.account[username, Service.GTalk]].Status = ContactStatus.Offline;
                    formMain.OfflineContacts(Program.contact[pres.From.User, Program.account[username, Service.GTalk]]);
                    break;
                case PresenceType.available:
                    if (!Program.contact.Contains(pres.From.User, Program.account[username, Service.GTalk]))
                        return;
                    if (formMain.tvContacts.Nodes.Count == 0)
                    {
                        formMain.OnlineContacts(Program.contact[pres.From.User, Program.account[username, Service.GTalk]]);
                    }
                    else
                        if (formMain.tvContacts.Nodes.ContainsKey("GTalk"))
                        {
                            if (formMain.tvContacts.Nodes["GTalk"].Nodes.Count == 0)
                                formMain.OnlineContacts(Program.contact[pres.From.User, Program.account[username, Service.GTalk]]);
                        }
                    // firstPresence stays true until five seconds after the roster ends. This
                    // keeps the burst of presences at sign-in from raising an alert for every
                    // contact already online. After that, an alert shows only when a known contact
                    // goes from Offline to Online.
                    if (!firstPresence && Program.contact[pres.From.User, Program.account[username, Service.GTalk]].Status == ContactStatus.Offline)
                    {
                        if (Program.configInfo.AlertContactOnline.AlertMess)
                        {
                            FrmStatusAlert alert = new FrmStatusAlert(pres.From.User, Service.GTalk, ContactStatus.Online);
                            alert.Show();
                        }
                        if (formMain.formConversation != null)
                        {
                            if (formMain.formConversation.Visible && formMain.formConversation.WindowState != FormWindowState.Minimized)
                                formMain.formConversation.FocusInput();
                            else
                                formMain.Activate();
                        }
                    }
                    Program.contact[pres.From.User, Program.account[username, Service.GTalk]].Status = ContactStatus.Online;
                    formMain.OnlineContacts(Program.contact[pres.From.User, Program.account[username, Service.GTalk]]);

                    // A vCard is requested on every available presence. VcardResult then replaces
                    // the default avatar set when the roster was loaded.
                    VcardIq viq = new VcardIq(IqType.get, pres.From);
                    gtalkConnection.IqGrabber.SendIq(viq, new IqCB(VcardResult), null);

                    string group = "";
                    switch (formMain.SortType)
                    {
                        case (int)SortType.Service:
                            group = "GTalk";
                            break;
                        case (int)SortType.Status:
                            group = "Online";
                            break;
                        case (int)SortType.Group:
                            group = Program.contact[pres.From.User, Program.account[username, Service.GTalk]].Group;
                            break;
                    }
                    
                    // group stays empty when SortType matches none of the three cases. In that
                    // case the contact node sits at the top level of the tree rather than under a
                    // group node. Either way the node key is the contact user, "@", this account's
                    // username and ".GTalk".
                    if (group.Equals(""))
                    {
                        // The status text is appended in parentheses after the nickname, for
                        // example "Ann (away)". An empty status leaves just the nickname.
                        if (pres.Status != "")
                            formMain.tvContacts.Nodes[pres.From.User + "@" + username + ".GTalk"].Text = Program.contact[pres.From.User, Program.account[username, Service.GTalk]].NickName +
                                                                                                    " (" + pres.Status + ")";
                        else
                            formMain.tvContacts.Nodes[pres.From.User + "@" + username + ".GTalk"].Text = Program.contact[pres.From.User, Program.account[username, Service.GTalk]].NickName;

                        // Do-not-disturb gets the busy icon. Every other show value, including
                        // away, uses the online icon.
                        if (pres.Show == ShowType.dnd)
                        {
                            formMain.tvContacts.Nodes[pres.From.User + "@" + username + ".GTalk"].ImageKey = "gtalk_busy";
                            formMain.tvContacts.Nodes[pres.From.User + "@" + username + ".GTalk"].SelectedImageKey = "gtalk_busy";
                        }
                        else
                        {
                            formMain.tvContacts.Nodes[pres.From.User + "@" + username + ".GTalk"].ImageKey = "GTalk_online";
                            formMain.tvContacts.Nodes[pres.From.User + "@" + username + ".GTalk"].SelectedImageKey = "GTalk_online";
                        }

                        formMain.tvContacts.Nodes[pres.From.User + "@" + username + ".GTalk"].ForeColor = Color.FromArgb(153, 141, 72);
                    }
                    else
                    {
                        if (pres.Status != "")
                            formMain.tvContacts.Nodes[group].Nodes[pres.From.User + "@" + username + ".GTalk"].Text = Program.contact[pres.From.User, Program.account[username, Service.GTalk]].NickName +
                                                                                                    " (" + pres.Status + ")";
                        else
                            formMain.tvContacts.Nodes[group].Nodes[pres.From.User + "@" + username + ".GTalk"].Text = Program.contact[pres.From.User, Program.account[username, Service.GTalk]].NickName;

                        if (pres.Show == ShowType.dnd)
                        {
                            formMain.tvContacts.Nodes[group].Nodes[pres.From.User + "@" + username + ".GTalk"].ImageKey = "gtalk_busy";
                            formMain.tvContacts.Nodes[group].Nodes[pres.From.User + "@" + username + ".GTalk"].SelectedImageKey = "gtalk_busy";
                        }
                        else
                        {
                            formMain.tvContacts.Nodes[group].Nodes[pres.From.User + "@" + username + ".GTalk"].ImageKey = "GTalk_online";
                            formMain.tvContacts.Nodes[group].Nodes[pres.From.User + "@" + username + ".GTalk"].SelectedImageKey = "GTalk_online";
                        }

                        formMain.tvContacts.Nodes[group].Nodes[pres.From.User + "@" + username + ".GTalk"].ForeColor = Color.FromArgb(153, 141, 72);
                    }
                    break;
            }
        }

        private void VcardResult(object sender, IQ iq, object data)
        {
            if (iq.Type == IqType.result)
            {
                Vcard vcard = iq.Vcard;
                if (vcard != null)
                {
                    Photo photo = vcard.Photo;
                    if(photo != null)
                    {
                        // The reply's sender user part selects the contact. The open conversation
                        // window refreshes so the new picture shows at once.
                        Program.contact[iq.From.User, Program.account[username, Service.GTalk]].Avatar = vcard.Photo.Image;
                        if (formMain.formConversation != null)
                            formMain.formConversation.refreshAvata();
                    }
                }
            }
        }

        private void gtalkConnection_OnMessage(object sender, XMPP.protocol.client.Message msg)
        {
            if (formMain.InvokeRequired)
            {
                formMain.BeginInvoke(new XmppClientConnection.MessageHandler(gtalkConnection_OnMessage), new object[] { sender, msg });
                return;
            }
            // Messages carrying a data form element are ignored entirely.
            Element data = msg.SelectSingleElement(typeof(Data));
            if (data == null)
            {
                // Normal-type messages without an active chat state are treated as offline
                // messages. They go to the contact's tab, which is created if missing, and are
                // handled separately from live chat.
                if (msg.Type == MessageType.normal && (msg.Chatstate != XMPP.protocol.extensions.chatstates.Chatstate.active))
                {
                    // Tabs are keyed by this account's bare JID followed by the sender's bare JID.
                    // This keeps chats with the same contact from different accounts apart.
                    if (!formMain.formConversation.tabConversation.Items.ContainsKey(gtalkConnection.MyJID.Bare + msg.From.Bare))
                    {
                        TabPageGTalk tpp = new TabPageGTalk(msg, gtalkConnection);
                        tpp.Name = gtalkConnection.MyJID.Bare + msg.From.Bare;
                        formMain.formConversation.tabConversation.AddTab(tpp);
                    }
                    ((TabPageGTalk)formMain.formConversation.tabConversation.Items[gtalkConnection.MyJID.Bare + msg.From.Bare]).incomingOfflineMessage(msg);
                    return;
                }
                // A tab kept in tabItemCollection but not currently shown is moved back into the
                // tab control. The window is shown with that tab selected if it was hidden.
                if (formMain.formConversation.tabItemCollection.Items.ContainsKey(gtalkConnection.MyJID.Bare + msg.From.Bare) && !formMain.formConversation.tabConversation.Items.ContainsKey(gtalkConnection.MyJID.Bare + msg.From.Bare))
                {
                    formMain.formConversation.tabConversation.AddTab(formMain.formConversation.tabItemCollection.Items[gtalkConnection.MyJID.Bare + msg.From.Bare]);
                    if (!formMain.formConversation.Visible)
                    {
                        formMain.formConversation.Show();
                        formMain.formConversation.tabConversation.SelectedItem = formMain.formConversation.tabConversation.Items[gtalkConnection.MyJID.Bare + msg.From.Bare];
                    }
                    formMain.formConversation.tabItemCollection.Items.RemoveByKey(gtalkConnection.MyJID.Bare + msg.From.Bare);
                }
                else
                {
                    // A new tab is created when none exists for this pair, and the message is
                    // delivered to it.
                    if (formMain.formConversation.tabItemCollection.Items.ContainsKey(gtalkConnection.MyJID.Bare + msg.From.Bare) || !formMain.formConversation.tabConversation.Items.ContainsKey(gtalkConnection.MyJID.Bare + msg.From.Bare))
                    {
                        TabPageGTalk tpp = new TabPageGTalk(msg, gtalkConnection);
                        tpp.Name = gtalkConnection.MyJID.Bare + msg.From.Bare;
                        formMain.formConversation.tabConversation.AddTab(tpp);
                        tpp.incomingMessage(msg);
                    }
                }
            }
        }

        private void gtalkConnection_OnClose(object sender)
        {
            if (formMain.InvokeRequired)
            {
                formMain.BeginInvoke(new ObjectHandler(gtalkConnection_OnClose), new object[] { sender });
                return;
            }
            formMain.ServiceOnClose(Service.GTalk, username);
            timeCheckMail.Dispose();
        }

        private void gtalkConnection_OnLogin(object sender)
        {
            if (formMain.InvokeRequired)
            {
                formMain.BeginInvoke(new ObjectHandler(gtalkConnection_OnLogin), new object[] { sender });
                return;
            }
            Program.account[username, Service.GTalk].ConnectionState = ConnectionState.Connected;

            CheckMailNow();
            timeCheckMail.Start();
        }

        private void gtalkConnection_OnError(object sender, Exception ex)
        {
            if (formMain.InvokeRequired)
            {
                formMain.BeginInvoke(new ErrorHandler(gtalkConnection_OnError), new object[] { sender, ex });
                return;
            }
            // Network errors mark the service closed in the main form before telling the user to
            // check the network.
            formMain.ServiceOnClose(Service.GTalk, username);
            OMMessageBox of = new OMMessageBox();
            of.Show(Program.Language["PleaseCheckYourNetwork"], "GTalk");
        }

        private void gtalkConnection_OnAuthError(object sender, XMPP.Xml.Dom.Element e)
        {
            if (formMain.InvokeRequired)
            {
                formMain.BeginInvoke(new OnXmppErrorHandler(gtalkConnection_OnAuthError), new object[] { sender, e });
                return;
            }
            OMMessageBox of = new OMMessageBox();
            of.Show(Program.Language["MessageFromGTalkAccount"] + " \"" + username + "\":" + Program.Language["WrongUserOrPassword"]);
        }

        private void mailAlert(string str)
        {
            if (Program.configInfo.AlertReceiveEmail.AlertMess)
            {
                FrmEmailAlert alert = new FrmEmailAlert(Service.GTalk, "GMail account: " + username, str);
                alert.Show();
            }
            if (formMain.formConversation != null)
            {
                if (formMain.formConversation.Visible && formMain.formConversation.WindowState != FormWindowState.Minimized)
                    formMain.formConversation.FocusInput();
                else
                    formMain.Activate();
            }
        }

        private void CheckMailNow()
        {
            WebRequest request = null;
            try
            {
                request = WebRequest.Create(Properties.Settings.Default.GmailFeed);
                // The system proxy is given the current Windows user's default credentials for
                // this request.
                request.Proxy.Credentials = CredentialCache.DefaultCredentials;

                // The Gmail Atom feed is read with HTTP Basic authentication using the account's
                // own username and password, encoded as ASCII and then Base64.
                byte[] credentialBuffer = Encoding.ASCII.GetBytes(username + ":" + password);
                request.Headers.Add("Authorization", "Basic " +
                    Convert.ToBase64String(credentialBuffer));

                Stream stream = request.GetResponse().GetResponseStream();
                AtomFeed inbox = AtomFeed.Load(stream);
                // Closed at once, so the early return below does not keep the connection.
                stream.Close();
                DateTime last = inbox.Modified.DateTime;
                // The feed is parsed only when its modified time is later than the last one seen.
                // The starting value is earlier than any real feed time, so the first check always
                // reads the counts. After that an unchanged inbox returns here without touching
                // newMail or firstCheckMail.
                if (last <= DateTime.Parse(lastAccessed, CultureInfo.InvariantCulture))
                    return;

                AtomEntryCollection collection = inbox.Entries;

                // On the first successful check the whole unread count is reported at once, for
                // example "You have 3 unread mails." newMail is then set to that count, so later
                // checks compare against it.
                if (firstCheckMail && inbox.FullCount > 0)
                {
                    newMail = inbox.FullCount;
                    // Alerts are posted to the UI thread because this method also runs on the
                    // timer's thread-pool thread.
                    if (Program.account[username, Service.GTalk].NewMailNotification)
                        formMain.BeginInvoke(new mailAlertDelegate(mailAlert), new object[] { "You have " + inbox.FullCount.ToString() + " unread mails." });
                }
                // Later checks alert only when the unread count rises above the stored count. With
                // newMail at 3 and FullCount at 5, one alert names the author of the first entry.
                // Two arrivals between checks still give only one alert.
                if (!firstCheckMail && inbox.FullCount > newMail)
                {
                    if (Program.account[username, Service.GTalk].NewMailNotification)
                        formMain.BeginInvoke(new mailAlertDelegate(mailAlert), new object[] { "You have new email from: " + collection[0].Author.Name });
                }
                // The stored count follows the inbox down as well as up. If it falls from 5 to 2,
                // newMail becomes 2, and a later rise to 3 alerts again.
                if (!firstCheckMail && inbox.FullCount != newMail)
                    newMail = inbox.FullCount;

                // This format must round-trip through the DateTime.Parse above with the invariant
                // culture. Changing one without the other breaks the early-return test or makes it
                // throw, and the catch below swallows that throw on every tick.
                lastAccessed = last.ToString("dd-MMM-yyyy HH:mm:ss", CultureInfo.InvariantCulture);
                // This is cleared only after a check completes. A failed first request leaves it
                // set, so the next success still reports the full unread count.
                if (firstCheckMail)
                    firstCheckMail = false;
            }
            catch (Exception)
            {
            }
        }

        public void RemoveContact(Jid jid)
        {
            RosterIq re = new RosterIq();
            re.Type = IqType.set;
            RosterItem item = new RosterItem();
            item.Jid = jid;
            // A roster set with subscription "remove" deletes the contact from the server roster.
            item.Subscription = SubscriptionType.remove;
            re.Query.AddRosterItem(item);
            gtalkConnection.Send(re);
        }

        public void AddContact(string contact)
        {
            // The argument is the user part only, and "@gmail.com" is appended here.
            Jid jid = new Jid(contact + "@gmail.com");
            gtalkConnection.RosterManager.AddRosterItem(jid);
            // The roster entry is added first and then a subscription is requested, so the contact
            // appears before they accept.
            gtalkConnection.PresenceManager.Subcribe(jid);
        }
        public void SetAvatar()
        {
            try
            {
                if (!Program.configInfo.PageAccount.NotIcon)
                {
                    Image Im;
                    try
                    {
                        // If the configured avatar file cannot be loaded, the picture currently
                        // shown in the main form is sent instead.
                        Im = Image.FromFile(Program.configInfo.PathAvatar);
                    }
                    catch
                    {
                        Im = formMain.pbAvatar.Image;
                    }

                    ImageFormat imf = ImageFormat.Png;
                    string ext = Path.GetExtension(Program.configInfo.PathAvatar);
                    // The encoding follows the file extension. Unknown extensions keep the default
                    // PNG.
                    switch (ext.ToLower())
                    {
                        case ".png":
                            imf = ImageFormat.Png;
                            break;
                        case ".jpg":
                        case ".jpeg":
                            imf = ImageFormat.Jpeg;
                            break;
                        case ".gif":
                            imf = ImageFormat.Gif;
                            break;
                    }

                    Vcard vcard = new Vcard();
                    vcard.Photo = new Photo(Im, imf);

                    VcardIq viq = new VcardIq(IqType.set, vcard);
                    // The vCard set is sent from this account's JID. Any failure here is
                    // swallowed, so a bad avatar never interrupts login.
                    viq.From = gtalkConnection.MyJID;
                    this.gtalkConnection.Send(viq);
                }
            }
            catch { }
        }
    }
}
