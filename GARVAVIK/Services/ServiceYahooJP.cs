using System;
using System.Collections;
using System.Text;
using LibYahoo;
using GARVAVIK.Properties;
using System.Windows.Forms;
using System.Net.Sockets;
using System.Drawing;
using System.IO;
using System.Net;
using System.ComponentModel;
namespace GARVAVIK.Services
{
    /// <summary>
    /// Each instance serves the account passed to its constructor, and constructing it already
    /// starts the login, so creating one begins network activity at once.
    /// </summary>
    public class ServiceYahooJP
    {
        private string[] UserAvatarPath;
        private int numUseAvatar = 0;
        private PictureYahoo pictureYahoo = new PictureYahoo();
        /// <summary>
        /// Public client for this account; the same object is passed to FrmAddRequest and to every
        /// TabPageYahoo created in this class.
        /// </summary>
        public YahooClient YahooConnection;

        /// <summary>
        /// Parameterless delegate used to marshal CheckNet onto the UI thread from the failure path
        /// of Login.
        /// </summary>
        private delegate void MessageShowDelegate();

        public string hostName;
        private int portNum;
        /// <summary>
        /// Buddy ID that StatusBuddy substitutes when the server reports the literal ID "waiting
        /// for authentication"; this class only reads it and never assigns it.
        /// </summary>
        public string accountWaiting = string.Empty;
        private string yahooID;
        private string yahooPass;
        /// <summary>
        /// Unread mail counter kept by MailInfo: seeded from the server's unread count, raised by
        /// one per new mail, and reset to 0 when a notice carries no sender.
        /// </summary>
        public int newMail = 0;
        private FrmMain mainForm = null;
        public System.Windows.Forms.TreeNode groupList;
        /// <summary>
        /// Scratch reference reused by several handlers to hold the conversation tab they are
        /// updating; every use assigns it first, so it carries nothing from one call to the next.
        /// </summary>
        private TabPageYahoo messageForm = null;
        /// <summary>
        /// False from Login until the first MailInfo notice; while false, MailInfo treats the
        /// notice as the initial unread total and OnOffBuddy raises no online alerts or avatar
        /// requests.
        /// </summary>
        private bool isLogin = false;
        private YRoomList yaRoomList;
        /// <summary>
        /// Count of ping-related disconnect errors, capped at 3 by DisconnectError and reset to 0
        /// by LogOut.
        /// </summary>
        private int resign = 0;
        /// <summary>
        /// Public status index, set to 0 by BuddyLoad each time the buddy list loads.
        /// </summary>
        public int indexStatusJP;
        /// <summary>
        /// Order matters: client settings, event handlers and credentials are all in place before
        /// Login runs, so events raised while connecting already reach this object.
        /// </summary>
        public ServiceYahooJP(FrmMain _formMain, string _yuserID, string _ypass, string _hostName, string _port)
        {
            yahooID = _yuserID;
            yahooPass = _ypass;
            hostName = _hostName;
            // A port string that cannot be parsed, such as "abc" or a value above Int32.MaxValue,
            // falls back to 5050; a null string converts to 0 without throwing and so keeps 0.
            try
            {
                portNum = Convert.ToInt32(_port);
            }
            catch (Exception)
            {
                portNum = 5050;

            }
            UserAvatarPath = new string[200];

            mainForm = _formMain;
            YahooConnection = new YahooClient();
            YahooConnection.PacketSize = 4096;
            // The main form is handed to the client as its synchronizing object; the handlers
            // below still check InvokeRequired themselves before touching controls.
            YahooConnection.SynchronizingObject = _formMain;
            // Starts with no proxy; Login may replace this from the configuration.
            YahooConnection.TypeOfProxy = ProxyType.None;

            YahooConnection.Connected += new YahooClient.ConnectedEventHandler(YahooConnection_Connected);
            YahooConnection.BuddyItem += new YahooClient.BuddyItemEventHandler(YahooConnection_BuddyParse);
            YahooConnection.LogInStatus += new YahooClient.LogInStatusEventHandler(YahooConnection_LogInStatus);
            YahooConnection.PersonMessage += new YahooClient.PersonMessageEventHandler(YahooConnection_PersonMessage);
            YahooConnection.PersonOfflineMessage += new YahooClient.PersonOfflineMessageEventHandler(YahooConnection_PersonOfflineMessage);
            YahooConnection.OnlineBuddy += new YahooClient.OnlineBuddyEventHandler(YahooConnection_OnlineBuddy);
            YahooConnection.StatusBuddy += new YahooClient.StatusBuddyEventHandler(YahooConnection_StatusBuddy);
            YahooConnection.MailInfo += new YahooClient.MailInfoEventHandler(YahooConnection_MailInfo);
            YahooConnection.OnOffBuddy += new YahooClient.OnOffBuddyEventHandler(YahooConnection_OnOffBuddy);
            YahooConnection.LogOut += new YahooClient.LogOutEventHandler(YahooConnection_LogOut);
            YahooConnection.Disconect += new YahooClient.DisconectEventHandler(YahooConnection_Disconect);
            YahooConnection.BuddyTyping += new YahooClient.BuddyTypingEventHandler(YahooConnection_BuddyTyping);
            YahooConnection.AccessDeniedBuddy += new YahooClient.AccessDeniedBuddyEventHandler(YahooConnection_AccessDeniedBuddy);
            YahooConnection.DeniedBuddy += new YahooClient.DeniedBuddyEventHandler(YahooConnection_DeniedBuddy);
            YahooConnection.AvatarInfo += new YahooClient.AvatarInfoEventHandler(YahooConnection_AvatarInfo);
            YahooConnection.DisconnectError += new YahooClient.DisconnectErrorEventHandler(YahooConnection_DisconnectError);
            YahooConnection.BuddyLoad += new YahooClient.BuddyLoadEventHandler(YahooConnection_BuddyLoad);
            YahooConnection.BuddyStopTyping += new YahooClient.BuddyStopTypingEventHandler(YahooConnection_BuddyStopTyping);

            // Credentials reach the client after the handlers are attached and before Login
            // connects.
            YahooConnection.UserID = yahooID;
            YahooConnection.PassW = yahooPass;

            Login();
        }

        /// <summary>
        /// Registers this account on the main form, picks a proxy and connects to hostName and
        /// portNum. The registration is outside the try, so anything it throws reaches the caller.
        /// A failure inside the try closes the service on the main form and shows the network
        /// message. Such failures include a proxy port string that Convert.ToInt32 rejects and an
        /// error from Connect.
        /// </summary>
        public void Login()
        {
            mainForm.chattingYahooAccount.Add(yahooID, this);
            try
            {
                // Reset so that the next MailInfo notice is treated as the first after login and
                // reports the unread total.
                isLogin = false;
                // The per-service setting wins. "GlobalProxy" defers to the network-wide setting,
                // and any other value leaves the client at ProxyType.None, as set in the constructor.
                if (Program.configInfo.PageYahooJapan.ProxyType.Contains(ProxyTypes.SOCKS4.ToString()))
                {
                    // Matching uses Contains rather than equality, so any stored value that
                    // includes "SOCKS4" selects this branch, and SOCKS4 is tested before SOCKS5.
                    YahooConnection.TypeOfProxy = ProxyType.Socks4;
                    YahooConnection.ProxyHost = Program.configInfo.PageYahooJapan.HostProxyType;
                    YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.PageYahooJapan.PortProxyType);
                }
                else if (Program.configInfo.PageYahooJapan.ProxyType.Contains(ProxyTypes.SOCKS5.ToString()))
                {
                    YahooConnection.TypeOfProxy = ProxyType.Socks5;
                    YahooConnection.ProxyHost = Program.configInfo.PageYahooJapan.HostProxyType;
                    YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.PageYahooJapan.PortProxyType);
                    // Only the SOCKS5 branches copy proxy credentials, and only when
                    // authentication is enabled; SOCKS4 uses host and port alone.
                    if (Program.configInfo.PageYahooJapan.ProxyAuthen)
                    {
                        YahooConnection.ProxyUser = Program.configInfo.PageYahooJapan.UserProxyType;
                        YahooConnection.ProxyPass = Program.configInfo.PageYahooJapan.PassProxyType;
                    }
                }
                else if (Program.configInfo.PageYahooJapan.ProxyType.Contains(ProxyTypes.GlobalProxy.ToString()))
                {
                    //Network
                    if (Program.configInfo.NetworkInfo.NetProxy.Contains(ProxyTypes.SOCKS4.ToString()))
                    {
                        YahooConnection.TypeOfProxy = ProxyType.Socks4;
                        YahooConnection.ProxyHost = Program.configInfo.NetworkInfo.NetHost;
                        YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.NetworkInfo.NetPort);
                    }
                    else if (Program.configInfo.NetworkInfo.NetProxy.Contains(ProxyTypes.SOCKS5.ToString()))
                    {
                        YahooConnection.TypeOfProxy = ProxyType.Socks5;
                        YahooConnection.ProxyHost = Program.configInfo.NetworkInfo.NetHost;
                        YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.NetworkInfo.NetPort);
                        // Global SOCKS5 credentials are copied only when the network settings ask
                        // for authentication; otherwise whatever ProxyUser and ProxyPass the
                        // client already holds stay as they were.
                        if (Program.configInfo.NetworkInfo.ProxyAuthen)
                        {
                            YahooConnection.ProxyUser = Program.configInfo.NetworkInfo.NetUser;
                            YahooConnection.ProxyPass = Program.configInfo.NetworkInfo.NetPass;
                        }
                    }
                }
                // Connect comes last so the proxy fields are already set; later progress is
                // handled by the event handlers attached in the constructor.
                YahooConnection.Connect(hostName, portNum);
            }
            catch
            {
                mainForm.ServiceOnClose(Service.YahooJapan, yahooID);
                // Invoke waits for CheckNet to run on the UI thread, and the service has already
                // been closed by then.
                mainForm.Invoke(new MessageShowDelegate(CheckNet));
            }
        }

        /// <summary>
        /// Shows the localized network-check message; it is reached only through Invoke from the
        /// catch in Login.
        /// </summary>
        private void CheckNet()
        {
            OMMessageBox mBox = new OMMessageBox();
            mBox.Show(Program.Language["PleaseCheckYourNetwork"], "YahooJP " + Program.Language["NetworkConnection"]);
        }

        /// <summary>
        /// Re-posts itself to the UI thread when needed, then logs the client out. Errors whose
        /// text contains "Ping" raise resign by one per call until it reaches 3, so four ping
        /// errors in a row still leave it at 3. LogOut resets it.
        /// </summary>
        private void YahooConnection_DisconnectError(string err)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.DisconnectErrorEventHandler(YahooConnection_DisconnectError), err);
            else
            {
                YahooConnection.LogOutService();
                if (err.IndexOf("Ping") >= 0 && resign < 3)
                {
                    resign++;
                }
            }
        }

        /// <summary>
        /// Starts an asynchronous download of a buddy's avatar into
        /// Image\YahooAvatar\&lt;buddy&gt;JP_Temp.png under Program.PathApp, creating the folder on
        /// first use. DownloadAvatarFileFinish later promotes the temp file. Any exception from
        /// building the Uri or starting the download is swallowed, and that buddy keeps its current
        /// avatar.
        /// </summary>
        private void YahooConnection_AvatarInfo(string buddyName, string avatarLink)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.AvatarInfoEventHandler(YahooConnection_AvatarInfo), buddyName, avatarLink);
            else
            {
                if (!Directory.Exists(Program.PathApp + @"\Image\YahooAvatar"))
                    Directory.CreateDirectory(Program.PathApp + @"\Image\YahooAvatar");
                try
                {
                    // If the temp path for this buddy name would resolve outside the avatar
                    // folder, for example because the name holds ..\, the call ends before any
                    // download starts.
                    if (!IsInAvatarFolder(buddyName + "JP_Temp.png"))
                        return;
                    WebClient client = new WebClient();
                    Uri source = new Uri(avatarLink);

                    // BaseAddress keeps the avatar link on the WebClient, because the completion
                    // handler only gets the sender and reads the buddy ID back from that link.
                    client.BaseAddress = avatarLink;                    
                    client.DownloadFileCompleted += new AsyncCompletedEventHandler(DownloadAvatarFileFinish);

                    // DownloadFileAsync returns at once; the file is complete only when
                    // DownloadFileCompleted fires.
                    client.DownloadFileAsync(source, Program.PathApp + @"\Image\YahooAvatar\" + buddyName + "JP_Temp.png");
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Returns true only when folder\fileName still starts with the avatar folder path plus a
        /// trailing separator after Path.GetFullPath resolves any . or .. parts, compared without
        /// regard to case. The trailing separator stops a sibling folder such as YahooAvatarX from
        /// matching. Any exception from resolving the path, such as invalid path characters, yields
        /// false.
        /// </summary>
        private static bool IsInAvatarFolder(string fileName)
        {
            try
            {
                string folder = Program.PathApp + @"\Image\YahooAvatar";
                string baseFull = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
                string full = Path.GetFullPath(folder + @"\" + fileName);
                return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
            }
            catch
            {
                return false;
            }
        }

        private void DownloadAvatarFileFinish(object sender, AsyncCompletedEventArgs e)
        {
            string[] modifyUrl = ((WebClient)sender).BaseAddress.Trim().Split("/".ToCharArray());
            if (e.Error != null)
            {
                if (!string.IsNullOrEmpty(modifyUrl[4]))
                {
                    YahooConnection.RaiseAvatar(modifyUrl[4]);
                }
            }
            else
            {
                // Both file names must stay inside the avatar folder before any copy or delete
                // happens, and a missing temp file makes the whole call do nothing.
                if (!string.IsNullOrEmpty(modifyUrl[4]) && IsInAvatarFolder(modifyUrl[4] + "JP.png") && IsInAvatarFolder(modifyUrl[4] + "JP_Temp.png"))
                    if (File.Exists(Program.PathApp + @"\Image\YahooAvatar\" + modifyUrl[4] + "JP_Temp.png"))
                    {
                        FileInfo fileInfo = new FileInfo(Program.PathApp + @"\Image\YahooAvatar\" + modifyUrl[4] + "JP_Temp.png");
                        // A zero-length temp file does not overwrite JP.png. Instead the avatar is
                        // requested again, and the temp file is left in place for the next completion.
                        if (fileInfo.Length > 0)
                        {
                            // The copy overwrites any older JP.png, and the temp file is deleted
                            // only after the copy has succeeded.
                            File.Copy(Program.PathApp + @"\Image\YahooAvatar\" + modifyUrl[4] + "JP_Temp.png", Program.PathApp + @"\Image\YahooAvatar\" + modifyUrl[4] + "JP.png", true);
                            File.Delete(Program.PathApp + @"\Image\YahooAvatar\" + modifyUrl[4] + "JP_Temp.png");
                            // The image is built from bytes already read into memory, so the
                            // contact's Image does not hold JP.png open and a later download can
                            // overwrite the file.
                            Program.contact[modifyUrl[4], Program.account[yahooID, Service.YahooJapan]].Avatar = Image.FromStream(new MemoryStream(File.ReadAllBytes(Program.PathApp + @"\Image\YahooAvatar\" + modifyUrl[4] + "JP.png")));
                            // Tag records the file path; elsewhere in this class "0" marks the
                            // default picture and null is set when a buddy goes offline.
                            Program.contact[modifyUrl[4], Program.account[yahooID, Service.YahooJapan]].Avatar.Tag = Program.PathApp + @"\Image\YahooAvatar\" + modifyUrl[4] + "JP.png";
                            // Conversation tabs are keyed by account ID followed by buddy ID, so
                            // account "me" and buddy "bob" give "mebob".
                            if (mainForm.formConversation.tabConversation.Items.ContainsKey(yahooID + modifyUrl[4]))
                            {
                                messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[yahooID + modifyUrl[4]];
                                messageForm.tabpageYahoo.SetAvatar = Program.contact[modifyUrl[4], Program.account[yahooID, Service.YahooJapan]].Avatar;
                            }
                        }
                        else
                        {
                            YahooConnection.RaiseAvatar(modifyUrl[4]);
                        }
                    }
            }
        }

        /// <summary>
        /// Tells the user that buddyName refused the request, then removes that buddy's tree node
        /// and its Program.contact entry. The parent node comes from the sort mode: the service
        /// name, "Offline" or Online by status, or the contact's group. Any other sort mode looks
        /// for the node at the top level. When the node is not in the main tree, the temp contact
        /// tree is searched instead.
        /// </summary>
        private void YahooConnection_DeniedBuddy(string buddyName, string strMessage)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.DeniedBuddyEventHandler(YahooConnection_DeniedBuddy), buddyName, strMessage);
            else
            {
                OMMessageBox mBox = new OMMessageBox();
                mBox.Show(buddyName + " " + Program.Language["DeniedRequest"] + ": \"" + strMessage + "\"", Program.Language["RequestDenied"]);
                string type = "";
                switch (mainForm.SortType)
                {
                    case (int)SortType.Service:
                        type = Service.YahooJapan.ToString();
                        break;
                    case (int)SortType.Status:
                        // Invisible counts as offline here, so such a buddy is looked for under
                        // the "Offline" node.
                        if ((Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Invisible) || (Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Offline))
                            type = "Offline";
                        else
                            type = ContactStatus.Online.ToString();
                        break;
                    case (int)SortType.Group:
                        type = Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].Group;
                        break;
                    default:
                        if (mainForm.tvContacts.Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                        {
                            TreeNode nContact = mainForm.tvContacts.Nodes[buddyName + "@" + yahooID + ".YahooJapan"];
                            ContactInfo cCurrent = (ContactInfo)nContact.Tag;
                            nContact.Remove();
                            Program.contact.Remove(cCurrent);
                        }
                        else
                        {
                            // Errors while searching the temp tree are swallowed, and the contact
                            // then stays in place.
                            try
                            {
                                if (mainForm.tvTempContact.Nodes.Count > 0)
                                {
                                    if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                                    {
                                        TreeNode nContact = mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".YahooJapan"];
                                        ContactInfo cCurrent = (ContactInfo)nContact.Tag;
                                        nContact.Remove();
                                        Program.contact.Remove(cCurrent);
                                        return;
                                    }
                                }
                            }
                            catch { }

                        }
                        // Every path through the default case returns here, so the parent lookup
                        // below runs only for the three named sort modes.
                        return;
                }
                if (mainForm.tvContacts.Nodes[type].Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                {
                    TreeNode nContact = mainForm.tvContacts.Nodes[type].Nodes[buddyName + "@" + yahooID + ".YahooJapan"];
                    ContactInfo cCurrent = (ContactInfo)nContact.Tag;
                    nContact.Remove();
                    Program.contact.Remove(cCurrent);
                }
                else
                {
                    try
                    {
                        if (mainForm.tvTempContact.Nodes.Count > 0)
                        {
                            if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                            {
                                TreeNode nContact = mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".YahooJapan"];
                                ContactInfo cCurrent = (ContactInfo)nContact.Tag;
                                nContact.Remove();
                                Program.contact.Remove(cCurrent);
                            }
                        }
                    }
                    catch { }
                }
            }
        }

        public void YahooConnection_InitRoomList()
        {
            // Room list fetch uses the host and port of the settings and a fixed category id; errors are shown in a
            // message box, and completion and disconnect are ignored.
            yaRoomList = new YRoomList(Settings.Default.YahooRoomListHost, Settings.Default.YahooRoomListPort);
            yaRoomList.CatRoom = "1600004725";
            // All three handlers are attached before Connect, so any event raised during the
            // connection has a handler.
            yaRoomList.OnError += new YRoomList.OnErrorEventHandler(yaRoomList_OnError);
            yaRoomList.Completed += new YRoomList.CompletedEventHandler(yaRoomList_Completed);
            yaRoomList.Disconnect += new YRoomList.DisconnectEventHandler(yaRoomList_Disconnect);
            yaRoomList.Connect();
        }

        public void yaRoomList_Disconnect()
        {
        }

        public void yaRoomList_Completed()
        {
        }

        /// <summary>
        /// Shows the room-list error text behind a fixed, unlocalized prefix.
        /// </summary>
        public void yaRoomList_OnError(string errors)
        {
            OMMessageBox mBox = new OMMessageBox();
            mBox.Show("yaRoomList_OnError -- " + errors);
        }

        /// <summary>
        /// Passes type, icon and message straight to SendStatusInfoJP; nothing is checked or
        /// translated here.
        /// </summary>
        public void YahooConnection_SendStatus(int strType, int strIcon, string strMessage)
        {
            YahooConnection.SendStatusInfoJP(strType, strIcon, strMessage);
        }

        /// <summary>
        /// Like YahooConnection_SendStatus but with no message text, through SendBusyStatus.
        /// </summary>
        public void YahooConnection_SendBusyStatus(int strType, int strIcon)
        {
            YahooConnection.SendBusyStatus(strType, strIcon);
        }

        /// <summary>
        /// Invisible and Available map one-to-one onto the client calls of the same name.
        /// </summary>
        public void YahooConnection_Invisible()
        {
            YahooConnection.Invisible();
        }

        public void YahooConnection_Available()
        {
            YahooConnection.Available();
        }

        /// <summary>
        /// Accepts or adds buddyName for this account. A contact already in Program.contact is
        /// checked against the server buddy list and re-added there if missing. If its nick still
        /// reads "waiting for authentication", the nick is cleared and its node text is reset to
        /// the plain ID. An unknown buddy becomes a new offline contact in groupName with the
        /// default avatar. The tree is then rebuilt through CreatTreeNode(1, ...) and an add
        /// request goes out.
        /// </summary>
        public void YahooConnection_AccessBuddy(string buddyName, string groupName)
        {
            if (Program.contact.Contains(buddyName, Program.account[yahooID, Service.YahooJapan]))
            {
                ArrayList al = new ArrayList();
                YProfile profile;
                al = YahooConnection.BuddyList;
                bool isContact = false;
                // The server list is walked by index, and getAddress(i) is read for each position
                // up to the size of BuddyList.
                for (int i = 0; i < al.Count; i++)
                {
                    profile = YahooConnection.getAddress(i);
                    if (profile.UserID == buddyName)
                    {
                        isContact = true;
                        break;
                    }
                }
                if (!isContact)
                {
                    // The greeting text is fixed, and YahooConnection_AddBuddy always files the
                    // buddy under "Others".
                    YahooConnection_AddBuddy(buddyName, "Hello my friends !!!");
                }
                // Only contacts still carrying the placeholder nick have their node text changed;
                // the others keep theirs.
                if (Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].NickName.Equals("waiting for authentication"))
                {
                    Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].NickName = string.Empty;
                    string type = "";
                    switch (mainForm.SortType)
                    {
                        case (int)SortType.Service:
                            type = "YahooJapan";
                            break;
                        case (int)SortType.Status:
                            if ((Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Invisible) || (Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Offline))
                                type = "Offline";
                            else
                                type = ContactStatus.Online.ToString();
                            break;
                        case (int)SortType.Group:
                            type = Program.contact[buddyName, Program.account[yahooID, Service.YahooJapan]].Group;
                            break;
                        default:
                            // With no grouping sort mode, the node sits at the top level of the
                            // main tree or else in the temp tree.
                            if (mainForm.tvContacts.Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                            {
                                mainForm.tvContacts.Nodes[buddyName + "@" + yahooID + ".YahooJapan"].Text = buddyName;
                            }
                            else
                            {
                                if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                                    mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".YahooJapan"].Text = buddyName;
                            }
                            return;
                    }
                    if (mainForm.tvContacts.Nodes[type].Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                    {
                        mainForm.tvContacts.Nodes[type].Nodes[buddyName + "@" + yahooID + ".YahooJapan"].Text = buddyName;
                    }
                    else
                    {
                        if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".YahooJapan"))
                            mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".YahooJapan"].Text = buddyName;
                    }
                }
            }
            else
            {
                YProfile _tag = new YProfile();
                _tag.UserID = buddyName;
                _tag.Online = false;
                // The e-mail field is built as <id>@yahoo.co.jp, and the YProfile tag starts out
                // offline.
                ContactInfo _contact = new ContactInfo(Program.account[yahooID, Service.YahooJapan], buddyName, buddyName + "@yahoo.co.jp", "", buddyName, "", "", groupName, _tag);
                _contact.OnServer = true;
                _contact.Status = ContactStatus.Offline;
                _contact.Avatar = Resources.noavatar;
                // "0" in Avatar.Tag marks the default picture, the same value that BuddyLoad and
                // BuddyParse use.
                _contact.Avatar.Tag = "0";
                _contact.Group = groupName;
                Program.contact.Add(_contact);
                // The contact is added to Program.contact before CreatTreeNode runs, so the
                // rebuilt tree can include it.
                mainForm.CreatTreeNode(1, _contact.AccountInfo);
                YahooConnection_AddBuddy(buddyName, "Hello my friends !!!");
            }
        }
        /// <summary>
        /// Every add request targets the "Others" group with the given message, whatever group the
        /// caller had in mind.
        /// </summary>
        public void YahooConnection_AddBuddy(string buddyName, string strMessage)
        {
            YahooConnection.AddBuddy(buddyName, "Others", strMessage);
        }
        /// <summary>
        /// Deletes buddyName from the server group stored in the contact's YProfile, or from
        /// "Others" when none is stored. The group text is turned back into Windows-1252 bytes, and
        /// those bytes are read as code page 932 (Shift-JIS). Each pair of characters that stands
        /// for one two-byte code page 932 character thus becomes that single character before it is
        /// sent.
        /// </summary>
        public void YahooConnnection_DelBuddy(string buddyName, ContactInfo ciIn)
        {
            // ciIn.Tag must hold a YProfile; any other type makes the cast throw
            // InvalidCastException.
            YProfile _tag = (YProfile)ciIn.Tag;
            if (_tag.Group != null)
            {
                byte[] curGroup = System.Text.Encoding.GetEncoding(1252).GetBytes(_tag.Group);
                string convertGroup;
                convertGroup = System.Text.Encoding.GetEncoding(932).GetString(curGroup);
                YahooConnection.DeleteBuddyJP(buddyName, convertGroup);
            }
            else
            {
                YahooConnection.DeleteBuddyJP(buddyName, "Others");
            }

        }

        /// <summary>
        /// Forwards the refusal text unchanged to the client.
        /// </summary>
        public void YahooConnection_DenyBuddy(string toBuddy, string messageDeny)
        {

            YahooConnection.DenyBuddy(toBuddy, messageDeny);
        }

        /// <summary>
        /// Opens the add-request dialog modally over the main form, so this handler does not return
        /// until the user closes it; only buddyName is passed to the dialog.
        /// </summary>
        public void YahooConnection_AccessDeniedBuddy(string buddyName, string buddy, string message)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.AccessDeniedBuddyEventHandler(YahooConnection_AccessDeniedBuddy), buddyName, buddy, message);
            else
            {
                FrmAddRequest reqBox = new FrmAddRequest(YahooConnection, this, buddyName);
                reqBox.ShowDialog(mainForm);
            }
        }

        /// <summary>
        /// Clears the typing indicator on the open tab for buddyName by calling SetStatusOnline
        /// with no argument; nothing happens if no tab is open.
        /// </summary>
        public void YahooConnection_BuddyStopTyping(string buddyName)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyStopTypingEventHandler(YahooConnection_BuddyStopTyping), buddyName);
            else
            {
                if (mainForm.formConversation.tabConversation.Items.ContainsKey(yahooID + buddyName))
                {
                    messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[yahooID + buddyName];
                    messageForm.tabpageYahoo.SetStatusOnline();
                }
            }
        }

        /// <summary>
        /// Counterpart of BuddyStopTyping: SetStatusOnline(true) on the same account-plus-buddy tab
        /// key, and again nothing happens without an open tab.
        /// </summary>
        public void YahooConnection_BuddyTyping(string buddyName)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyTypingEventHandler(YahooConnection_BuddyTyping), buddyName);
            else
            {
                if (mainForm.formConversation.tabConversation.Items.ContainsKey(yahooID + buddyName))
                {
                    messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[yahooID + buddyName];
                    messageForm.tabpageYahoo.SetStatusOnline(true);
                }
            }
        }

        /// <summary>
        /// After the re-post, closes the service first and then shows the disconnected message on
        /// the UI thread.
        /// </summary>
        private void YahooConnection_Disconect()
        {
            if (mainForm.InvokeRequired)
            {
                mainForm.BeginInvoke(new LibYahoo.YahooClient.DisconectEventHandler(YahooConnection_Disconect));
            }
            else
            {
                mainForm.ServiceOnClose(Service.YahooJapan, yahooID);
                OMMessageBox mBox = new OMMessageBox();
                mBox.Show(Program.Language["TheNetworkHasDisconnected"], "YahooJP " + Program.Language["NetworkConnection"]);
            }
        }

        /// <summary>
        /// Runs on the raising thread with no InvokeRequired check; resetting resign makes ping
        /// counting start again from 0 on the next session.
        /// </summary>
        private void YahooConnection_LogOut()
        {
            resign = 0;
            mainForm.ServiceOnClose(Service.YahooJapan, yahooID);
        }

        /// <summary>
        /// A successful connect needs no action here, and the account is marked connected later in
        /// BuddyLoad. A failed connect logs out and shows a warning, unless IsLogOut is already
        /// set.
        /// </summary>
        private void YahooConnection_Connected(bool connected)
        {
            if (connected)
            {
            }
            else
            {
                if (!YahooConnection.IsLogOut)
                {
                    YahooConnection.LogOutService();
                    OMMessageBox mBox = new OMMessageBox();
                    mBox.Show(Program.Language["YourNetworkIsCorrupted"], "YahooJP " + Program.Language["NetworkConnection"]);
                }
            }
        }

        /// <summary>
        /// Marks the account Connected and resets indexStatusJP before the thread check, so those
        /// two lines run on the raising thread and again after the re-post. On the UI thread it
        /// copies status and nick text from each server profile into contacts that BuddyParse
        /// already created. It also resets their avatars to the default, then builds the account's
        /// tree with CreatTreeNode(0, ...).
        /// </summary>
        private void YahooConnection_BuddyLoad()
        {
            Program.account[yahooID, Service.YahooJapan].ConnectionState = ConnectionState.Connected;
            indexStatusJP = 0;
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyLoadEventHandler(YahooConnection_BuddyLoad));
            else
            {
                string convert = null;
                ArrayList al = new ArrayList();
                YProfile profile;
                al = YahooConnection.BuddyList;
                for (int i = 0; i < al.Count; i++)
                {
                    profile = YahooConnection.getAddress(i);
                    if (profile.UserID != null)
                    {
                        if (profile.Online == true)
                        {                            
                            // Online buddies get an avatar request even when no contact exists for
                            // them yet.
                            YahooConnection.RaiseAvatar(profile.UserID);
                            if (Program.contact.Contains(profile.UserID, Program.account[yahooID, Service.YahooJapan]))
                            {
                                // Server status ids sit one above ContactStatus values, so
                                // StatusIDInfo "1" gives the ContactStatus with value 0.
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Status = (ContactStatus)(Convert.ToInt16(profile.StatusIDInfo) - 1);
                                if (profile.StatusInfo == null)
                                {
                                    Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].NickName = "Online";
                                }
                                else
                                {

                                    // The same 1252-to-932 re-reading as in
                                    // YahooConnnection_DelBuddy, applied to the status message
                                    // that becomes the nick.
                                    byte[] bytes = System.Text.Encoding.GetEncoding(1252).GetBytes(profile.StatusInfo);
                                    convert = System.Text.Encoding.GetEncoding(932).GetString(bytes);
                                    Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].NickName = convert;
                                }
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Tag = profile;
                                // The avatar goes back to the default on every buddy load; a later
                                // avatar download replaces it.
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Avatar = Resources.noavatar;
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Avatar.Tag = "0";
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].OnServer = true;
                            }
                        }
                        else
                        {
                            if (Program.contact.Contains(profile.UserID, Program.account[yahooID, Service.YahooJapan]))
                            {
                                // Offline buddies keep their status text as nick if they have any,
                                // else "Offline", and get no avatar request.
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Status = ContactStatus.Offline;
                                if (profile.StatusInfo == null)
                                {
                                    Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].NickName = "Offline";

                                }
                                else
                                {
                                    byte[] bytes = System.Text.Encoding.GetEncoding(1252).GetBytes(profile.StatusInfo);
                                    convert = System.Text.Encoding.GetEncoding(932).GetString(bytes);
                                    Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].NickName = convert;

                                }
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Tag = profile;
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Avatar = Resources.noavatar;
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].Avatar.Tag = "0";
                                Program.contact[profile.UserID, Program.account[yahooID, Service.YahooJapan]].OnServer = true;
                            }
                        }
                    }
                }
                // The tree is built once, after the whole list has been processed, from the
                // updated contacts.
                mainForm.CreatTreeNode(0, Program.account[yahooID, Service.YahooJapan]);
            }

        }

        /// <summary>
        /// Keeps newMail in step with the mailbox. The first notice after Login carries the unread
        /// total: UnRead "3" shows an alert if mail alerts are enabled and sets newMail to 3. Any
        /// first notice flips isLogin to true, even when the total is 0. Later notices with a
        /// sender add one to newMail and may alert, and a notice without a sender sets it back to
        /// 0.
        /// </summary>
        private void YahooConnection_MailInfo(LibYahoo.YMailInfo mailInfo)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.MailInfoEventHandler(YahooConnection_MailInfo), mailInfo);
            else
            {
                if (!isLogin)
                {
                    if (Convert.ToInt32(mailInfo.UnRead) > 0)
                    {
                        if (Program.configInfo.AlertReceiveEmail.AlertMess)
                        {
                            FrmEmailAlert frm = new FrmEmailAlert(Service.YahooJapan, yahooID, Program.Language["Youhave"] + mailInfo.UnRead + Program.Language["UnreadMessage"]);
                            frm.Show();
                        }
                        newMail = Convert.ToInt32(mailInfo.UnRead.ToString());
                    }
                    isLogin = true;
                }
                else
                {
                    if (mailInfo.From != null)
                    {
                        // The alert form is built for every new mail but shown only when mail
                        // alerts are enabled.
                        FrmEmailAlert frm = new FrmEmailAlert(Service.YahooJapan, yahooID, Program.Language["Youhave"] + " 1 " + Program.Language["NewEmail"]);
                        newMail++;
                        if (Program.configInfo.AlertReceiveEmail.AlertMess)
                            frm.Show();

                        // After a new mail, focus goes to the conversation input if that window is
                        // visible and not minimized, otherwise to the main form.
                        if (mainForm.formConversation != null)
                        {
                            if (mainForm.formConversation.Visible && mainForm.formConversation.WindowState != FormWindowState.Minimized)
                                mainForm.formConversation.FocusInput();
                            else
                                mainForm.Activate();
                        }
                    }
                    else
                    {
                        newMail = 0;
                    }
                }
            }
        }

        /// <summary>
        /// Applies a status update for one buddy to its contact and tree node. A buddy ID equal to
        /// "waiting for authentication" is first replaced with accountWaiting. Status text equal to
        /// that same placeholder marks the buddy offline, greys its node and moves it to the temp
        /// tree. Any exception, such as a missing contact or node key, is swallowed and ends the
        /// update.
        /// </summary>
        private void YahooConnection_StatusBuddy(LibYahoo.YID buddy)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.StatusBuddyEventHandler(YahooConnection_StatusBuddy), buddy);
            else
            {
                try
                {
                    if (buddy.YaID.ToString().Equals("waiting for authentication"))
                    {
                        buddy.YaID = accountWaiting;
                    }
                    string convert = null;
                    // With no tree yet, or an empty service group, the contact is marked Online
                    // and handed to OnlineContacts before the node lookups below.
                    if (mainForm.tvContacts.Nodes.Count == 0)
                    {
                        Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status = ContactStatus.Online;
                        mainForm.OnlineContacts(Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]]);
                    }
                    else
                    {
                        if (mainForm.tvContacts.Nodes.ContainsKey(Program.account[yahooID, Service.YahooJapan].Service.ToString()))
                        {
                            if (mainForm.tvContacts.Nodes[Program.account[yahooID, Service.YahooJapan].Service.ToString()].Nodes.Count == 0)
                            {
                                Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status = ContactStatus.Online;
                                mainForm.OnlineContacts(Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]]);
                            }
                        }
                    }
                    string type = "";
                    switch (mainForm.SortType)
                    {
                        case (int)SortType.Service:
                            type = "YahooJapan";
                            break;
                        case (int)SortType.Status:
                            if ((Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Invisible) || (Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Offline))
                                type = "Offline";
                            else
                                type = ContactStatus.Online.ToString();
                            break;
                        case (int)SortType.Group:
                            type = Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Group;
                            break;
                        default:
                            if (buddy.StatusInfo.ToString().Equals("waiting for authentication"))
                            {
                                Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status = ContactStatus.Offline;
                                // Placeholder status gives the offline icon, the pale colour (217,
                                // 210, 174) and a move from the main tree to the temp tree; the
                                // same node object is re-added rather than recreated.
                                mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ImageKey = "Yahoo_offline";
                                mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].SelectedImageKey = "Yahoo_offline";
                                mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ForeColor = Color.FromArgb(217, 210, 174);
                                if (mainForm.tvContacts.Nodes.Count > 0)
                                {
                                    TreeNode t = mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"];
                                    mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].Remove();
                                    mainForm.tvTempContact.Nodes.Add(t);
                                }
                                return;
                            }
                            // Empty status text shows the bare ID; otherwise the text is re-read
                            // as code page 932 and shown as "id (text)", for example "bob (away)".
                            if (buddy.StatusInfo.ToString() == "" || buddy.StatusInfo == null)
                            {
                                mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].Text = buddy.YaID.ToString();
                            }
                            else
                            {
                                byte[] bytes = System.Text.Encoding.GetEncoding(1252).GetBytes(buddy.StatusInfo.ToString());
                                convert = System.Text.Encoding.GetEncoding(932).GetString(bytes);
                                mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].Text = buddy.YaID.ToString() + " (" + convert + ")";
                                if (buddy.Status_ID == Status.OnLine || buddy.Status_ID == Status.Available)
                                {
                                    mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ImageKey = "Yahoo_online";
                                    mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].SelectedImageKey = "Yahoo_online";
                                }
                                else
                                {
                                    mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ImageKey = "Yahoo_busy";
                                    mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].SelectedImageKey = "Yahoo_busy";
                                }
                                // Status_ID minus one gives the ContactStatus value, the same
                                // offset used in BuddyLoad.
                                Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status = (ContactStatus)((int)buddy.Status_ID - 1);
                            }
                            // Active nodes use the darker colour (153, 141, 72), the same one that
                            // OnOffBuddy applies.
                            mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ForeColor = Color.FromArgb(153, 141, 72);
                            return;
                    }
                    // For grouped sort modes, only a node already under the chosen parent is
                    // updated; otherwise nothing changes.
                    if (mainForm.tvContacts.Nodes[type].Nodes.ContainsKey(buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"))
                    {
                        if (buddy.StatusInfo.ToString().Equals("waiting for authentication"))
                        {
                            Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status = ContactStatus.Offline;
                            mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ImageKey = "Yahoo_offline";
                            mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].SelectedImageKey = "Yahoo_offline";
                            mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ForeColor = Color.FromArgb(217, 210, 174);
                            if (mainForm.tvContacts.Nodes.Count > 0)
                            {
                                TreeNode t = mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"];
                                mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].Remove();
                                mainForm.tvTempContact.Nodes.Add(t);
                            }
                            return;
                        }

                        Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].Status = (ContactStatus)(Convert.ToInt16(buddy.Status_ID) - 1);
                        // "Available", empty or null text counts as a plain online status: bare
                        // ID, online icon and nick "Online".
                        if (buddy.StatusInfo == null || buddy.StatusInfo.ToString() == "" || buddy.StatusInfo.ToString() == "Available")
                        {
                            mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ImageKey = "Yahoo_online";
                            mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].SelectedImageKey = "Yahoo_online";
                            mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].Text = buddy.YaID.ToString();
                            Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].NickName = "Online";
                        }
                        else
                        {
                            // Custom text keeps the online icon only when Status_ID is Available;
                            // every other id shows the busy icon.
                            if (buddy.Status_ID != Status.Available)
                            {
                                mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ImageKey = "Yahoo_busy";
                                mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].SelectedImageKey = "Yahoo_busy";
                            }
                            else
                            {
                                mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ImageKey = "Yahoo_online";
                                mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].SelectedImageKey = "Yahoo_online";
                            }
                            byte[] bytes = System.Text.Encoding.GetEncoding(1252).GetBytes(buddy.StatusInfo.ToString());
                            convert = System.Text.Encoding.GetEncoding(932).GetString(bytes);
                            mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].Text = buddy.YaID.ToString() + " (" + convert + ")";
                            Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.YahooJapan]].NickName = convert;
                        }
                        mainForm.tvContacts.Nodes[type].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".YahooJapan"].ForeColor = Color.FromArgb(153, 141, 72);
                    }
                }
                catch
                { }
            }
        }

        private void YahooConnection_OnlineBuddy(YID buddy, int indexLoca)
        {
        }

        /// <summary>
        /// Turns a numeric presence code into a label and a tree icon, then updates the contact and
        /// its node. A code not listed falls back to the "Offline" label and icon, but unlike
        /// Offline and Invisible it still takes the present path below. Errors are swallowed.
        /// </summary>
        private void YahooConnection_OnOffBuddy(string buddyid, int status)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.OnOffBuddyEventHandler(YahooConnection_OnOffBuddy), buddyid, status);
            else
            {
                try
                {
                    string newStatus = string.Empty, newIcon = string.Empty;
                    switch (status)
                    {
                        case (int)Status.Busy:
                            newStatus = "Busy"; newIcon = "Yahoo_busy";
                            break;
                        case (int)Status.SteppedOut:
                            newStatus = "Stepped Out"; newIcon = "Yahoo_busy";
                            break;
                        case (int)Status.BeRightBack:
                            newStatus = "Be Right Back"; newIcon = "Yahoo_busy";
                            break;
                        case (int)Status.NotAtMyDesk:
                            newStatus = "Not At My Desk"; newIcon = "Yahoo_busy";
                            break;
                        case (int)Status.OnThePhone:
                            newStatus = "On The Phone"; newIcon = "Yahoo_busy";
                            break;
                        case (int)Status.OnLine:
                            newStatus = "Online"; newIcon = "Yahoo_online";
                            break;
                        case (int)Status.Offline:
                            newStatus = "Offline"; newIcon = "Yahoo_offline";
                            break;
                        case (int)Status.Invisible:
                            newStatus = "Invisible"; newIcon = "Yahoo_offline";
                            break;
                        case (int)Status.Available:
                            newStatus = "Available"; newIcon = "Yahoo_online";
                            break;
                        default:
                            newStatus = "Offline"; newIcon = "Yahoo_offline";
                            break;
                    }
                    // Offline and Invisible share the offline path; every other code, unknown ones
                    // included, is handled as present.
                    if (status != (int)Status.Offline && status != (int)Status.Invisible)
                    {
                        if (Program.contact.Contains(buddyid, Program.account[yahooID, Service.YahooJapan]))
                        {
                            // An offline-to-present change after the first mail notice triggers an
                            // avatar request, an optional alert and a focus change. Before that
                            // notice isLogin is still false, so none of these happen.
                            if (Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Offline && isLogin)
                            {
                                YahooConnection.RaiseAvatar(buddyid);
                                if (Program.configInfo.AlertContactOnline.AlertMess)
                                {
                                    FrmStatusAlert frm = new FrmStatusAlert(buddyid, Service.YahooJapan, ContactStatus.Online);
                                    frm.Show();
                                }

                                if (mainForm.formConversation != null)
                                {
                                    if (mainForm.formConversation.Visible && mainForm.formConversation.WindowState != FormWindowState.Minimized)
                                    {
                                        mainForm.formConversation.FocusInput();
                                    }
                                    else
                                    {
                                        mainForm.Activate();
                                    }
                                }
                            }
                            // Stored with the same minus-one offset from the server code as in
                            // BuddyLoad.
                            Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].Status = (ContactStatus)(status - 1);
                        }
                        // OnServer is set through the indexer outside the Contains check, so for a
                        // buddy unknown to Program.contact this line throws and the catch ends the
                        // update.
                        Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].OnServer = true;
                        string type = "";
                        switch (mainForm.SortType)
                        {
                            case (int)SortType.Service:
                                type = "YahooJapan";
                                break;
                            case (int)SortType.Status:
                                // Sorting by status files every present buddy under the "Online"
                                // node, whatever its label.
                                type = "Online";
                                break;
                            case (int)SortType.Group:
                                type = Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].Group;
                                break;
                            default:
                                mainForm.OnlineContacts(Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]]);
                                mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".YahooJapan"].ImageKey = newIcon;
                                mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".YahooJapan"].SelectedImageKey = newIcon;
                                // Only the "Online" label shows the bare ID; the others show "id
                                // (label)", for example "bob (On The Phone)".
                                if (String.Equals(newStatus, "Online"))
                                {
                                    mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".YahooJapan"].Text = buddyid;
                                }
                                else
                                {
                                    mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".YahooJapan"].Text = buddyid + " (" + newStatus + ")";
                                }
                                mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".YahooJapan"].ForeColor = Color.FromArgb(153, 141, 72);
                                Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].NickName = newStatus;
                                return;
                        }
                        // Grouped modes update the node only when the parent group exists, and a
                        // missing child key still throws into the catch.
                        if (mainForm.tvContacts.Nodes.ContainsKey(type))
                        {
                            mainForm.OnlineContacts(Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]]);
                            mainForm.tvContacts.Nodes[type].Nodes[buddyid + "@" + yahooID + ".YahooJapan"].ImageKey = newIcon;
                            mainForm.tvContacts.Nodes[type].Nodes[buddyid + "@" + yahooID + ".YahooJapan"].SelectedImageKey = newIcon;
                            if (String.Equals(newStatus, "Online"))
                            {
                                mainForm.tvContacts.Nodes[type].Nodes[buddyid + "@" + yahooID + ".YahooJapan"].Text = buddyid;
                            }
                            else
                            {
                                mainForm.tvContacts.Nodes[type].Nodes[buddyid + "@" + yahooID + ".YahooJapan"].Text = buddyid + " (" + newStatus + ")";
                            }
                            mainForm.tvContacts.Nodes[type].Nodes[buddyid + "@" + yahooID + ".YahooJapan"].ForeColor = Color.FromArgb(153, 141, 72);
                            Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].NickName = newStatus;
                        }



                    }
                    else
                    {
                        if (Program.contact.Contains(buddyid, Program.account[yahooID, Service.YahooJapan]))
                        {
                            // An alert is raised only for a contact whose status is exactly
                            // Online; a contact with another present status goes offline silently.
                            if (Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].Status == ContactStatus.Online)
                            {
                                if (Program.configInfo.AlertContactOffline.AlertMess)
                                {
                                    FrmStatusAlert frm = new FrmStatusAlert(buddyid, Service.YahooJapan, ContactStatus.Offline);
                                    frm.Show();
                                }

                                if (mainForm.formConversation != null)
                                {
                                    if (mainForm.formConversation.Visible && mainForm.formConversation.WindowState != FormWindowState.Minimized)
                                        mainForm.formConversation.FocusInput();
                                    else
                                        mainForm.Activate();
                                }
                            }
                            Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].Status = ContactStatus.Offline;
                            Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].NickName = "Offline";
                            // Avatar.Tag is cleared to null, which differs from the "0" used for
                            // the default picture.
                            Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].Avatar.Tag = null;
                        }
                        Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]].OnServer = true;
                        // OfflineContacts is called even when the contact was already offline.
                        mainForm.OfflineContacts(Program.contact[buddyid, Program.account[yahooID, Service.YahooJapan]]);
                    }
                }
                catch
                { }

            }
        }

        /// <summary>
        /// Creates a contact in the "Others" group, with the default avatar and OnServer set, for
        /// each server buddy not yet in Program.contact. The loop runs to the size of the received
        /// list but reads each profile through getAddress(i), so both are taken to share positions.
        /// Entries with an empty UserID are skipped, and existing contacts are left unchanged.
        /// </summary>
        private void YahooConnection_BuddyParse(ArrayList _buddyCol)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyItemEventHandler(YahooConnection_BuddyParse), _buddyCol);
            else
            {
                int i = 0;

                for (; i < _buddyCol.Count; i++)
                {
                    YProfile profile = YahooConnection.getAddress(i);
                    if (profile.UserID != "")
                    {
                        if (!Program.contact.Contains(profile.UserID, Program.account[yahooID, Service.YahooJapan]))
                        {
                            ContactInfo _contact = new ContactInfo(Program.account[yahooID, Service.YahooJapan], profile.UserID, profile.UserID + "@yahoo.co.jp", profile.UserID, profile.StatusInfo, profile.UserID, profile.UserID, "Others", profile);
                            _contact.Avatar = Resources.noavatar;
                            _contact.Avatar.Tag = "0";
                            _contact.OnServer = true;
                            Program.contact.Add(_contact);
                        }
                    }
                }

            }
        }


        /// <summary>
        /// Every call is treated as a failed sign-in: the status text is not examined, the
        /// wrong-ID-or-password message is shown and the service is closed.
        /// </summary>
        private void YahooConnection_LogInStatus(string status)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.LogInStatusEventHandler(YahooConnection_LogInStatus), status);
            else
            {
                OMMessageBox mBox = new OMMessageBox();
                mBox.Show(Program.Language["IncorrectScreennameOrPass"], "YahooJP " + Program.Language["NetworkConnection"]);
                mainForm.ServiceOnClose(Service.YahooJapan, yahooID);
            }
        }

        /// <summary>
        /// Routes an incoming message to a conversation tab keyed by ToFrom followed by From. A tab
        /// held in tabItemCollection but not shown is moved into tabConversation, and a shown tab
        /// is reused. Otherwise a new TabPageYahoo is created and handed the message through
        /// incomingMessage. Each path ends with SetStatusOnline(false) on the tab's first control,
        /// which must be a UsCtrTabpage. Exceptions are swallowed.
        /// </summary>
        private void YahooConnection_PersonMessage(YUserInfo yaUserInfo)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.PersonMessageEventHandler(YahooConnection_PersonMessage), yaUserInfo);
            else
            {
                try
                {
                    if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()) && !mainForm.formConversation.tabConversation.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()))
                    {
                        mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()]);
                        ((UsCtrTabpage)((TabPageYahoo)mainForm.formConversation.tabConversation.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()]).Controls[0]).SetStatusOnline(false);
                        // The tab is removed from the hidden collection only after it has been
                        // added to the visible one.
                        mainForm.formConversation.tabItemCollection.Items.RemoveByKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString());
                    }
                    else if (!mainForm.formConversation.tabItemCollection.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()) && mainForm.formConversation.tabConversation.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()))
                        ((UsCtrTabpage)((TabPageYahoo)mainForm.formConversation.tabConversation.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()]).Controls[0]).SetStatusOnline(false);
                    else
                    {
                        // A key present in both collections, or in neither, lands here and gets a
                        // new tab with that name.
                        TabPageYahoo page = new TabPageYahoo(yaUserInfo.ToFrom.ToString(), yaUserInfo.From.ToString(), YahooConnection, "YahooJapan", mainForm);
                        page.Name = yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString();
                        mainForm.formConversation.tabConversation.Items.Add(page);
                        page.incomingMessage(yaUserInfo);
                        ((UsCtrTabpage)((TabPageYahoo)mainForm.formConversation.tabConversation.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()]).Controls[0]).SetStatusOnline(false);
                    }
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Delivers a batch of stored messages and selects each sender's tab in turn. The three tab
        /// cases match PersonMessage, but a reused tab gets the message only when the batch holds
        /// more than one. A restored hidden tab is selected without incomingMessage being called
        /// here. Unlike PersonMessage, no exception is caught in this loop.
        /// </summary>
        private void YahooConnection_PersonOfflineMessage(ArrayList messageCol)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.PersonOfflineMessageEventHandler(YahooConnection_PersonOfflineMessage), messageCol);
            else
            {
                YUserInfo _message;

                for (int i = 0; i < messageCol.Count; i++)
                {
                    _message = new YUserInfo();
                    _message = (YUserInfo)messageCol[i];

                    if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(_message.ToFrom.ToString() + _message.From.ToString()) && !mainForm.formConversation.tabConversation.Items.ContainsKey(_message.ToFrom.ToString() + _message.From.ToString()))
                    {
                        mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[_message.ToFrom.ToString() + _message.From.ToString()]);
                        mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[_message.ToFrom.ToString() + _message.From.ToString()];
                        mainForm.formConversation.tabItemCollection.Items.RemoveByKey(_message.ToFrom.ToString() + _message.From.ToString());
                    }
                    else if (!mainForm.formConversation.tabItemCollection.Items.ContainsKey(_message.ToFrom.ToString() + _message.From.ToString()) && mainForm.formConversation.tabConversation.Items.ContainsKey(_message.ToFrom.ToString() + _message.From.ToString()))
                    {
                        mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[_message.ToFrom.ToString() + _message.From.ToString()];
                        if (messageCol.Count > 1)
                        {
                            messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[_message.ToFrom.ToString() + _message.From.ToString()];
                            messageForm.incomingMessage(_message);
                        }
                    }
                    else
                    {
                        TabPageYahoo page = new TabPageYahoo(_message.ToFrom.ToString(), _message.From.ToString(), YahooConnection, "YahooJapan", mainForm);
                        page.Name = _message.ToFrom.ToString() + _message.From.ToString();
                        mainForm.formConversation.tabConversation.Items.Add(page);

                        mainForm.formConversation.tabConversation.SelectedItem = page;
                        page.incomingMessage(_message);

                    }
                    // i == Count - 1 holds only on the final message, such as index 2 of 3, so the
                    // separator line is added once per batch and an empty batch adds none.
                    if (i == messageCol.Count - 1)
                        ((UsCtrTabpage)(mainForm.formConversation.tabConversation.SelectedItem).Controls[0]).AddReceivedMessage("", "--------------------" + Program.Language["MessagesOffline"] + "-------------------");
                    // Checked on every pass, but once Show has made the window visible the check
                    // fails, so Show runs at most once per batch.
                    if (!mainForm.formConversation.Visible)
                        mainForm.formConversation.Show(mainForm);
                }
            }
        }
    }
}
