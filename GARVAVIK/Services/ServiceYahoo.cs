using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Resources;
using System.Text.RegularExpressions;
using System.Net;

using Microsoft.Win32;
using GARVAVIK.Properties;
using LibYahoo;

namespace GARVAVIK.Services
{
	/// <summary>
	/// One instance serves one Yahoo account. Login registers it in mainForm.chattingYahooAccount
	/// under its Yahoo ID, so Chat can look up the client belonging to a contact's account.
	/// </summary>
	public class ServiceYahoo
	{

        /// <summary>
        /// The library connection for this account. It is public so that conversation pages and the
        /// add-request form can be handed the same client.
        /// </summary>
        public YahooClient YahooConnection = null;
        private string hostName;
        /// <summary>
        /// Port parsed from the string given to the constructor, or 5050 when parsing throws.
        /// </summary>
        private int portNum;
        private string yahooID;
        private string yahooPass;

        private FrmMain mainForm;
        public TreeNode groupList;
        /// <summary>
        /// The conversation page found by the most recent lookup. Each handler reassigns it, so it
        /// carries nothing from one event to the next.
        /// </summary>
        private TabPageYahoo messageForm;
        private YRoomList yaRoomList;
        /// <summary>
        /// Reset to zero each time the buddy list loads.
        /// </summary>
        public int indexStatus = 0;

        public ContactInfo cContact = null;
        private int numUseAvatar = 0;
        /// <summary>
        /// Buddy ID used in place of the placeholder text "waiting for authentication" when a
        /// status update arrives with that text as its ID.
        /// </summary>
        public string accountWaiting = string.Empty;
            
        /// <summary>
        /// False from Login until the first mail notice arrives. While it is false, a mail notice
        /// is read as the starting unread count, and buddies coming online raise no alert.
        /// </summary>
        private bool isLogin = false;
        /// <summary>
        /// Unread mail count. The first notice sets it, each later notice with a sender adds one,
        /// and a notice without a sender resets it to zero.
        /// </summary>
        public int newMail = 0;

        /// <summary>
        /// Win32 import that returns the system's current ANSI code page identifier.
        /// </summary>
        [DllImport("kernel32.dll")]
        public static extern int GetACP();

        /// <summary>
        /// Win32 import that flashes a window's caption; bInvert chooses whether the caption is
        /// inverted.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern bool FlashWindow(IntPtr hWnd, bool bInvert);

        /// <summary>
        /// IDs reported by the OnlineBuddy event, appended in arrival order with no duplicate
        /// check.
        /// </summary>
        private ArrayList buddyOnline = new ArrayList();

        private PictureYahoo pictureYahoo = new PictureYahoo();

        /// <summary>
        /// The constructor ends by calling Login, so creating an instance starts connecting at
        /// once.
        /// </summary>
        public ServiceYahoo(FrmMain _formMain, string _yuserID, string _ypass, string _hostName, string _port)
        {
            this.yahooID = _yuserID;
            this.yahooPass = _ypass;
            this.hostName = _hostName;
            try
            {
                // Convert.ToInt32 throws for text that is not a number or does not fit in an int,
                // and the catch then picks 5050. A null string converts to 0 without throwing, so
                // it does not reach the fallback.
                this.portNum = Convert.ToInt32(_port);
            }
            catch (Exception)
            {
                this.portNum = 5050;
            }
            mainForm = _formMain;
            
            YahooConnection = new YahooClient();
            YahooConnection.PacketSize = 4096;
            // Gives the library the main form as its synchronizing object. The handlers still
            // check InvokeRequired themselves.
            YahooConnection.SynchronizingObject = _formMain;
            // A direct connection is the default; Login may replace it with a SOCKS proxy.
            YahooConnection.TypeOfProxy = ProxyType.None;

            // All handlers are attached before Login runs at the end of the constructor, so events
            // raised while connecting have a receiver.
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


            // The credentials go to the client here, because Login passes only host and port to
            // Connect.
            YahooConnection.UserID = this.yahooID;
            YahooConnection.PassW = this.yahooPass;
            
            Login();
        }

        /// <summary>
        /// Registers this service with the main form, configures the proxy and connects. The
        /// registration sits before the try, so an exception from it is not caught here. Any
        /// exception from proxy setup or from Connect closes the service and shows the network
        /// warning.
        /// </summary>
        public void Login()
        {
            mainForm.chattingYahooAccount.Add(this.yahooID, this);
            try
            {
                // Cleared so that the next mail notice is again taken as the starting unread
                // count.
                isLogin = false;
                //use program proxy
                if (Program.configInfo.PageYahoo.ProxyType.Contains((ProxyTypes.SOCKS4).ToString()))
                {
                    // The Yahoo page's proxy setting is matched by substring against the enum
                    // names, in the order SOCKS4, SOCKS5, GlobalProxy, and the first match wins.
                    // If none matches, TypeOfProxy keeps its previous value, which is
                    // ProxyType.None when only the constructor has set it.
                    YahooConnection.TypeOfProxy = ProxyType.Socks4;
                    YahooConnection.ProxyHost = Program.configInfo.PageYahoo.HostProxyType;
                    // A port that is not numeric makes Convert.ToInt32 throw. The catch below then
                    // treats it like a network failure.
                    YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.PageYahoo.PortProxyType);
                }
                else if (Program.configInfo.PageYahoo.ProxyType.Contains((ProxyTypes.SOCKS5).ToString()))
                {
                    YahooConnection.TypeOfProxy = ProxyType.Socks5;
                    YahooConnection.ProxyHost = Program.configInfo.PageYahoo.HostProxyType;
                    YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.PageYahoo.PortProxyType);
                    // A user name and password are sent only to a SOCKS5 proxy, and only when
                    // authentication is switched on. SOCKS4 gets host and port alone.
                    if (Program.configInfo.PageYahoo.ProxyAuthen)
                    {
                        YahooConnection.ProxyUser = Program.configInfo.PageYahoo.UserProxyType;
                        YahooConnection.ProxyPass = Program.configInfo.PageYahoo.PassProxyType;
                    }
                }
                else if (Program.configInfo.PageYahoo.ProxyType.Contains((ProxyTypes.GlobalProxy).ToString()))
                {
                    // GlobalProxy uses the program-wide network settings and applies the same
                    // SOCKS4 and SOCKS5 rules to those values.
                    if (Program.configInfo.NetworkInfo.NetProxy.Contains((ProxyTypes.SOCKS4).ToString()))
                    {
                        YahooConnection.TypeOfProxy = ProxyType.Socks4;

                        YahooConnection.ProxyHost = Program.configInfo.NetworkInfo.NetHost;
                        YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.NetworkInfo.NetPort);
                    }
                    else if (Program.configInfo.NetworkInfo.NetProxy.Contains((ProxyTypes.SOCKS5).ToString()))
                    {
                        YahooConnection.TypeOfProxy = ProxyType.Socks5;

                        YahooConnection.ProxyHost = Program.configInfo.NetworkInfo.NetHost;
                        YahooConnection.ProxyPort = Convert.ToInt32(Program.configInfo.NetworkInfo.NetPort);
                        if (Program.configInfo.NetworkInfo.ProxyAuthen)
                        {
                            YahooConnection.ProxyUser = Program.configInfo.NetworkInfo.NetUser;
                            YahooConnection.ProxyPass = Program.configInfo.NetworkInfo.NetPass;
                        }
                    }
                }
                // Connect gets the host and port stored by the constructor. The outcome is
                // reported later through the events attached in the constructor.
                YahooConnection.Connect(this.hostName, this.portNum);
            }
            catch
            {
                // Removes the account from the main form first, then shows the warning
                // synchronously on the UI thread through Invoke.
                mainForm.ServiceOnClose(Service.Yahoo, yahooID);
                mainForm.Invoke(new MessageShowDelegate(CheckNet));
            }
            
        }

        private delegate void MessageShowDelegate();

        /// <summary>
        /// Shows the localized network-check message. Login's catch runs it through
        /// mainForm.Invoke.
        /// </summary>
        private void CheckNet()
        {
            OMMessageBox frm = new OMMessageBox();
            frm.Show(Program.Language["PleaseCheckYourNetwork"], "Yahoo " + Program.Language["NetworkConnection"]);
        }

        /// <summary>
        /// Public way to ask the library for a buddy's avatar. Links that arrive on the AvatarInfo
        /// event are downloaded by YahooConnection_AvatarInfo.
        /// </summary>
        public void RequestAvatar(string buddyName)
        {
            YahooConnection.RaiseAvatar(buddyName);
        }

        /// <summary>
        /// Pattern used by most handlers: when called off the UI thread, the handler re-posts
        /// itself with the same arguments through BeginInvoke and returns, so the body runs only on
        /// the main form's thread.
        /// </summary>
        private void YahooConnection_DisconnectError(string err)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.DisconnectErrorEventHandler(YahooConnection_DisconnectError), new object[] { err });
            else
            {
                // Any disconnect error logs the service out. Errors whose text contains "Ping"
                // also raise resign, which stops at 3 and is reset by YahooConnection_LogOut. For
                // example, four Ping errors in a row leave it at 3.
                YahooConnection.LogOutService();
                if (err.IndexOf("Ping") >= 0 && resign < 3)
                {
                    resign++;
                }
            }
        }

        /// <summary>
        /// Starts downloading a buddy's avatar to Image\YahooAvatar\&lt;buddy&gt;_Temp.png under
        /// the application path; DownloadAvatarFileFinish then promotes the file. The download is
        /// asynchronous, so this handler returns before the file exists. Errors outside the inner
        /// try are logged.
        /// </summary>
        private void YahooConnection_AvatarInfo(string buddyName, string avatarLink)
        {
            try
            {
                if (mainForm.InvokeRequired)
                {
                    mainForm.BeginInvoke(new LibYahoo.YahooClient.AvatarInfoEventHandler(YahooConnection_AvatarInfo), new object[] { buddyName, avatarLink });
                    return;
                }

                // Skips names that are not a single plain file name, so the file path built from
                // buddyName stays inside the avatar folder.
                if (!IsAvatarFileName(buddyName))
                    return;

                // The folder is created on first use.
                if (!Directory.Exists(Program.PathApp + "\\Image\\YahooAvatar"))
                    Directory.CreateDirectory(Program.PathApp + "\\Image\\YahooAvatar");

                    try
                    {
                        // BaseAddress holds the full link so that the completion handler can read
                        // the buddy name back from the sender. Failures while building the Uri or
                        // starting the download are dropped by the empty catch.
                        WebClient webDownload = new WebClient();
                        Uri downloadUri = new Uri(avatarLink);
                        webDownload.BaseAddress = avatarLink;
                        webDownload.DownloadFileCompleted += new AsyncCompletedEventHandler(DownloadAvatarFileFinish);
                        webDownload.DownloadFileAsync(downloadUri, Program.PathApp + "\\Image\\YahooAvatar\\" + buddyName + "_Temp.png");
                    }
                    catch
                    { }
                
            }
            catch (Exception e)
            {
                Program.SaveExceptionError("YahooConnection_AvatarInfo", "YahooService", e.ToString());
            }
        }

        /// <summary>
        /// True only for a non-empty name that contains no character from
        /// Path.GetInvalidFileNameChars and is not "." or "..". The invalid characters include the
        /// path separators. For example, "bob" passes, while "a/b" and ".." fail.
        /// </summary>
        private static bool IsAvatarFileName(string name)
        {
            return !String.IsNullOrEmpty(name)
                && name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
                && name != "."
                && name != "..";
        }

        void DownloadAvatarFileFinish(object sender, AsyncCompletedEventArgs e)
        {
            string[] url = ((WebClient)sender).BaseAddress.Trim().Split("/".ToCharArray());
            if (e.Error != null)
            {
                // A failed download requests the avatar again for the same name.
                if (!String.IsNullOrEmpty(url[4]))
                    YahooConnection.RaiseAvatar(url[4]);
            }
            else
            {
                if (IsAvatarFileName(url[4]))
                {
                    // If the temp file is missing, the handler ends quietly. If it is empty, a new
                    // avatar request is sent and the stored picture is kept.
                    if (File.Exists(Program.PathApp + "\\Image\\YahooAvatar\\" + url[4] + "_Temp.png"))
                    {
                        FileInfo fi = new FileInfo(Program.PathApp + "\\Image\\YahooAvatar\\" + url[4] + "_Temp.png");
                        if (fi.Length > 0)
                        {
                            // The temp file overwrites <buddy>.png. The Image is built from a byte
                            // array, so the .png is not held open and the next copy can overwrite
                            // it.
                            File.Copy(Program.PathApp + "\\Image\\YahooAvatar\\" + url[4] + "_Temp.png", Program.PathApp + "\\Image\\YahooAvatar\\" + url[4] + ".png", true);
                            Program.contact[url[4], Program.account[yahooID, Service.Yahoo]].Avatar = Image.FromStream(new MemoryStream(File.ReadAllBytes(Program.PathApp + "\\Image\\YahooAvatar\\" + url[4] + ".png")));

                            // Tag carries the avatar's file path. Elsewhere in this class it is
                            // "0" for the default picture and null after a buddy goes offline.
                            Program.contact[url[4], Program.account[yahooID, Service.Yahoo]].Avatar.Tag = Program.PathApp + "\\Image\\YahooAvatar\\" + url[4] + ".png";
                            // A conversation tab that is already open gets the new picture at
                            // once. The tab key is account ID plus buddy ID, e.g. "alice" + "bob"
                            // = "alicebob".
                            if (mainForm.formConversation.tabConversation.Items.ContainsKey(yahooID + url[4]))
                            {
                                messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[yahooID + url[4]];
                                messageForm.tabpageYahoo.SetAvatar = Program.contact[url[4], Program.account[yahooID, Service.Yahoo]].Avatar;
                            }
                        }
                        else
                            YahooConnection.RaiseAvatar(url[4]);
                    }
                }
            }
        }

        /// <summary>
        /// Runs when a buddy refuses this account. It shows a notice, quoting the buddy's reason
        /// when one is given, then removes the buddy's tree node and its Program.contact entry.
        /// </summary>
        private void YahooConnection_DeniedBuddy(string buddyName, string strMessage)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.DeniedBuddyEventHandler(YahooConnection_DeniedBuddy), new object[] { buddyName, strMessage });
            else
            {
                OMMessageBox frm = new OMMessageBox();
                if (!string.IsNullOrEmpty(strMessage))
                    frm.Show(buddyName + " " + Program.Language["DeniedRequest"] + ": \"" + strMessage + "\"", Program.Language["RequestDenied"]);
                else
                    frm.Show(buddyName + " " + Program.Language["DeniedRequest"], Program.Language["RequestDenied"]);

                // The parent node depends on SortType: "Yahoo" for service sort, "Online" or
                // "Offline" for status sort, and the contact's group for group sort. Any other
                // sort keeps contacts at the top level; the default case handles that layout
                // itself and returns.
                string node = "";
                switch (mainForm.SortType)
                {
                    case (int)SortType.Service:
                        node = "Yahoo";
                        break;
                    case (int)SortType.Status:
                        {
                            if (Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Invisible || Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Offline)
                                node = "Offline";
                            else
                                node = "Online";
                        }
                        break;
                    case (int)SortType.Group:
                        node = Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].Group;
                        break;
                    default:
                        {
                            if (mainForm.tvContacts.Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                            {
                                TreeNode removeNode = mainForm.tvContacts.Nodes[buddyName + "@" + yahooID + ".Yahoo"];
                                ContactInfo removeCI = (ContactInfo)removeNode.Tag;

                                removeNode.Remove();

                                Program.contact.Remove(removeCI);
                            }
                            else
                            {
                                try
                                {
                                    if (mainForm.tvTempContact.Nodes.Count > 0)
                                    {
                                        if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                                        {
                                            TreeNode removeNode = mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".Yahoo"];
                                            ContactInfo removeCI = (ContactInfo)removeNode.Tag;

                                            removeNode.Remove();

                                            Program.contact.Remove(removeCI);
                                        }
                                    }
                                }

                                catch { }
                            }
                            return;
                        }
                }

                // Requires that a parent node named node exists under tvContacts, because only the
                // tvTempContact lookup is inside a try.
                if (mainForm.tvContacts.Nodes[node].Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                {
                    TreeNode removeNode = mainForm.tvContacts.Nodes[node].Nodes[buddyName + "@" + yahooID + ".Yahoo"];
                    ContactInfo removeCI = (ContactInfo)removeNode.Tag;

                    removeNode.Remove();

                    Program.contact.Remove(removeCI);
                }
                else
                {
                    try
                    {
                        if (mainForm.tvTempContact.Nodes.Count > 0)
                        {
                            if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                            {
                                TreeNode removeNode = mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".Yahoo"];
                                ContactInfo removeCI = (ContactInfo)removeNode.Tag;

                                removeNode.Remove();

                                Program.contact.Remove(removeCI);
                            }
                        }
                    }

                    catch { }
                }
            }
        }

        /// <summary>
        /// Removes the buddy from the given group on the server under this account's ID. The local
        /// tree and Program.contact are left as they are.
        /// </summary>
        public void RemoveContact(string buddy, string group)
        {
            YahooConnection.RemoveContact(yahooID, buddy, group);
        }

        public void YahooConnection_InitRoomList()
        {
            // Builds the room-list client from the YahooRoomListHost and YahooRoomListPort
            // settings, sets its category, attaches its three events and connects. Each call
            // replaces the previous yaRoomList reference with a new client.
            yaRoomList = new YRoomList(Settings.Default.YahooRoomListHost, Settings.Default.YahooRoomListPort);
            yaRoomList.CatRoom = "1600004725";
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

        public void yaRoomList_OnError(string errors)
        {
            // Room-list errors are shown as received, prefixed with the handler name.
            OMMessageBox frm = new OMMessageBox();
            frm.Show("yaRoomList_OnError -- " + errors);
        }

        public void YahooConnection_SendStatus(int strType, int strIcon, string strMessage)
        {
            // The status senders below pass their arguments unchanged to the client.
            YahooConnection.SendStatusInfo(strType, strIcon, strMessage);
        }

        public void YahooConnection_SendBusyStatus(int strType, int strIcon)
        {
            YahooConnection.SendBusyStatus(strType, strIcon);
        }

        public void YahooConnection_Invisible()
        {
            YahooConnection.Invisible();
        }

        public void YahooConnection_Available()
        {
            YahooConnection.Available();
        }

        /// <summary>
        /// Brings a buddy into the list. A known contact whose nickname is still the placeholder
        /// "waiting for authentication" has it cleared, and its node text is reset to the plain ID.
        /// An unknown buddy is created offline with the default avatar, added to Program.contact
        /// and the tree, and sent an add request.
        /// </summary>
        public void YahooConnection_AccessBuddy(string buddyName, string groupName)
        {
            if (Program.contact.Contains(buddyName, Program.account[yahooID, Service.Yahoo]))
            {
                if (Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].NickName.Equals("waiting for authentication"))
                {
                    Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].NickName = string.Empty;

                    // Same parent-node choice as in YahooConnection_DeniedBuddy, but the node is
                    // renamed instead of removed.
                    string node = "";
                    switch (mainForm.SortType)
                    {
                        case (int)SortType.Service:
                            node = "Yahoo";
                            break;
                        case (int)SortType.Status:
                            {
                                if (Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Invisible || Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Offline)
                                    node = "Offline";
                                else
                                    node = "Online";
                            }
                            break;
                        case (int)SortType.Group:
                            node = Program.contact[buddyName, Program.account[yahooID, Service.Yahoo]].Group;
                            break;
                        default:
                            {
                                if (mainForm.tvContacts.Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                                {
                                    mainForm.tvContacts.Nodes[buddyName + "@" + yahooID + ".Yahoo"].Text = buddyName;
                                }
                                else
                                {
                                    if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                                        mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".Yahoo"].Text = buddyName;
                                }
                                return;
                            }
                    }

                    if (mainForm.tvContacts.Nodes[node].Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                    {
                        mainForm.tvContacts.Nodes[node].Nodes[buddyName + "@" + yahooID + ".Yahoo"].Text = buddyName;
                    }
                    else
                    {
                        if (mainForm.tvTempContact.Nodes.ContainsKey(buddyName + "@" + yahooID + ".Yahoo"))
                            mainForm.tvTempContact.Nodes[buddyName + "@" + yahooID + ".Yahoo"].Text = buddyName;
                    }
                }
            }
            else
            {
                // The profile starts the buddy offline and the ContactInfo records groupName.
                // YahooConnection_AddBuddy, however, files the server request under "Others".
                YProfile pr = new YProfile();
                pr.UserID = buddyName;
                pr.Online = false;
                ContactInfo cc = new ContactInfo(Program.account[yahooID, Service.Yahoo], buddyName, buddyName + "@yahoo.com", "", buddyName, "", "", groupName, pr);
                cc.OnServer = true;
                cc.Status = ContactStatus.Offline;
                cc.Avatar = Resources.noavatar;
                cc.Avatar.Tag = "0";
                cc.Group = groupName;
                Program.contact.Add(cc);
                // CreatTreeNode is called only after the contact is added to Program.contact.
                mainForm.CreatTreeNode(1, cc.AccountInfo);


                // Sends the add request with a fixed greeting as its message.
                YahooConnection_AddBuddy(buddyName, "Hello my friends !!!");


            }
        }

        public void YahooConnection_AddBuddy(string buddyName, string strMessage)
        {
            // Files the buddy under "Others" on the server, whatever group the caller uses
            // locally.
            YahooConnection.AddBuddy(buddyName, "Others", strMessage);
        }

        public void YahooConnnection_DelBuddy(string buddyName, ContactInfo ciIn)
        {
            // ciIn.Tag must hold a YProfile, or the cast throws. The stored Group is used when
            // present, otherwise "Others".
            YProfile pr = (YProfile)ciIn.Tag;

            if (pr.Group != null)
                YahooConnection.DeleteBuddy(buddyName, pr.Group);
            else
                YahooConnection.DeleteBuddy(buddyName, "Others");
        }

        public void YahooConnection_DenyBuddy(string toBuddy, string messageDeny)
        {
            YahooConnection.DenyBuddy(toBuddy, messageDeny);
        }

        public void YahooConnection_AccessDeniedBuddy(string buddyName, string buddy, string message)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.AccessDeniedBuddyEventHandler(YahooConnection_AccessDeniedBuddy), new object[] { buddyName, buddy, message });
            else
            {
                // Opens the add-request form modally over the main form and hands it this client
                // and this service, so the form can reply.
                FrmAddRequest frm = new FrmAddRequest(YahooConnection, this, buddyName);
                frm.ShowDialog(mainForm);
            }
        }

        public void YahooConnection_BuddyStopTyping(string buddyName)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyStopTypingEventHandler(YahooConnection_BuddyStopTyping), new object[] { buddyName });
            else
            {
                // A typing notice only affects a tab that is already open for the buddy; no tab is
                // created for it.
                if (mainForm.formConversation.tabConversation.Items.ContainsKey(yahooID + buddyName))
                {
                    messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[yahooID + buddyName];
                    messageForm.tabpageYahoo.SetStatusOnline();
                }
            }
        }

        public void YahooConnection_BuddyTyping(string buddyName)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyTypingEventHandler(YahooConnection_BuddyTyping), new object[] { buddyName });
            else
            {
                if (mainForm.formConversation.tabConversation.Items.ContainsKey(yahooID + buddyName))
                {
                    messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[yahooID + buddyName];
                    messageForm.tabpageYahoo.SetStatusOnline(true);
                }
            }
        }

        private void YahooConnection_Disconect()
        {
            // A dropped connection removes the account from the main form and tells the user. No
            // reconnect is attempted.
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.DisconectEventHandler(YahooConnection_Disconect));
            else
            {
                mainForm.ServiceOnClose(Service.Yahoo, yahooID);
                OMMessageBox frm = new OMMessageBox();
                frm.Show(Program.Language["TheNetworkHasDisconnected"], "Yahoo " + Program.Language["NetworkConnection"]);
            }
        }

        int resign = 0;
        private void YahooConnection_LogOut()
        {
            // Resets the Ping error count and removes the account from the main form without a
            // message. Unlike most handlers, it does not marshal to the UI thread.
            resign = 0;
            mainForm.ServiceOnClose(Service.Yahoo, yahooID);
        }
        /// <summary>
        /// Only a failed connection is acted on. If the client is not already logged out, it is
        /// logged out and the warning is shown, so a deliberate logout produces no warning.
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
                    OMMessageBox frm = new OMMessageBox();
                    frm.Show(Program.Language["YourNetworkIsCorrupted"], "Yahoo " + Program.Language["NetworkConnection"]);
                }
            }
        }

        /// <summary>
        /// Runs when the buddy list has loaded. It marks the account connected and refreshes
        /// status, nickname, profile and default avatar for each listed buddy already in
        /// Program.contact. It then builds the account's tree. Buddies not yet in Program.contact
        /// are skipped; YahooConnection_BuddyParse is where they are added. Exceptions are logged,
        /// not shown.
        /// </summary>
        private void YahooConnection_BuddyLoad()
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyLoadEventHandler(YahooConnection_BuddyLoad));
            else
            {
                try
                {
                    string statusBuff = null;
                    indexStatus = 0;
                    // The account is marked connected before the roster is processed, so this
                    // stays set even if the loop later throws.
                    Program.account[yahooID, Service.Yahoo].ConnectionState = ConnectionState.Connected;

                    byte[] bytes;
                    ArrayList buddy = new ArrayList();
                    buddy = YahooConnection.BuddyList;
                    for (int i = 0; i < buddy.Count; i++)
                    {
                        // Profiles are read by position, so indexes 0 to Count-1 of BuddyList must
                        // match the client's address entries.
                        YProfile getYHome = YahooConnection.getAddress(i);

                        if (getYHome.UserID != null)
                        {
                            if (getYHome.Online)
                            {
                                // Online buddies get an avatar request. The avatar is set to the
                                // default below, and a finished download can replace it later.
                                YahooConnection.RaiseAvatar(getYHome.UserID);

                                if (Program.contact.Contains(getYHome.UserID, Program.account[yahooID, Service.Yahoo]))
                                {

                                    // The library's status ID is one higher than the matching
                                    // ContactStatus value; ID 1 becomes ContactStatus value 0.
                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Status = (ContactStatus)(Convert.ToInt16(getYHome.StatusIDInfo) - 1);

                                    if (getYHome.StatusInfo == null)
                                    {
                                        Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].NickName = "Online";
                                    }
                                    else
                                    {
                                        // StatusInfo is turned back into bytes with code page
                                        // 1252, and those bytes are read again as code page 932.
                                        // The offline branch below reads the same bytes as UTF-8
                                        // instead.
                                        bytes = Encoding.GetEncoding(1252).GetBytes(getYHome.StatusInfo);
                                        statusBuff = Encoding.GetEncoding(932).GetString(bytes);
                                        Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].NickName = statusBuff;

                                    }

                                    // The profile is kept in Tag; YahooConnnection_DelBuddy reads
                                    // its Group from there.
                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Tag = getYHome;
                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Avatar = Resources.noavatar;
                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Avatar.Tag = "0";

                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].OnServer = true;


                                }

                            }
                            else
                            {
                                if (Program.contact.Contains(getYHome.UserID, Program.account[yahooID, Service.Yahoo]))
                                {
                                    // Offline buddies get ContactStatus.Offline directly, and the
                                    // nickname "Offline" when they have no status text.
                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Status = ContactStatus.Offline;

                                    if (getYHome.StatusInfo == null)
                                    {
                                        Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].NickName = "Offline";
                                    }
                                    else
                                    {
                                        bytes = Encoding.GetEncoding(1252).GetBytes(getYHome.StatusInfo);
                                        statusBuff = Encoding.UTF8.GetString(bytes);
                                        Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].NickName = statusBuff;
                                    }

                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Tag = getYHome;
                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Avatar = Resources.noavatar;
                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].Avatar.Tag = "0";

                                    Program.contact[getYHome.UserID, Program.account[yahooID, Service.Yahoo]].OnServer = true;
                                }
                            }
                        }
                    }

                    // Called once, after the loop, so the tree is built from the updated contacts.
                    mainForm.CreatTreeNode(0, Program.account[yahooID, Service.Yahoo]);

                }
                catch (Exception ex)
                {
                    Program.SaveExceptionError("YahooConnection_BuddyLoad()", "Yahoo", ex.ToString());
                }
          }
        }

        /// <summary>
        /// Handles mail notices. The first notice after Login gives the unread count: with UnRead
        /// "3" it shows an alert, if alerts are enabled, and sets newMail to 3. A later notice with
        /// a sender adds one, turning 3 into 4. A later notice without a sender resets newMail to
        /// 0.
        /// </summary>
        private void YahooConnection_MailInfo(YMailInfo mailInfo)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.MailInfoEventHandler(YahooConnection_MailInfo), new object[] { mailInfo });
            else
            {
                if (!isLogin)
                {
                    if (Convert.ToInt32(mailInfo.UnRead) > 0)
                    {
                        if (Program.configInfo.AlertReceiveEmail.AlertMess)
                        {
                            FrmEmailAlert frmAlert = new FrmEmailAlert(Service.Yahoo, yahooID, Program.Language["Youhave"] + mailInfo.UnRead + Program.Language["UnreadMessage"]);

                            frmAlert.Show();
                        }

                        newMail = Convert.ToInt32(mailInfo.UnRead.ToString());
                    }

                    // Set whether or not mail was waiting. From now on, YahooConnection_OnOffBuddy
                    // raises alerts for buddies coming online.
                    isLogin = true;
                }
                else
                {
                    if (mailInfo.From != null)
                    {
                        // The alert form is built for every new mail but shown only when mail
                        // alerts are enabled.
                        FrmEmailAlert frmAlert = new FrmEmailAlert(Service.Yahoo, yahooID, Program.Language["Youhave"] + " 1 " + Program.Language["NewEmail"]);

                        newMail++;

                        if (Program.configInfo.AlertReceiveEmail.AlertMess)
                            frmAlert.Show();
                        

                        // Puts focus in the conversation input when that window is visible and not
                        // minimized; otherwise the main form is activated.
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
        /// Applies a buddy's status change to Program.contact and to the buddy's node: icon, text
        /// "id (status text)" and color. A status text of "waiting for authentication" marks the
        /// contact offline and dims its node. When offline contacts are hidden, that node is also
        /// moved to tvTempContact. The body sits in an empty catch, so a missing contact or node
        /// ends the update silently.
        /// </summary>
        private void YahooConnection_StatusBuddy(YID buddy)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.StatusBuddyEventHandler(YahooConnection_StatusBuddy), new object[] { buddy });
            else
            {
                try
                {
                    if (buddy.YaID.ToString().Equals("waiting for authentication"))
                    {
                        // An update whose ID is the placeholder text is attributed to
                        // accountWaiting.
                        buddy.YaID = accountWaiting;
                    }

                    string statusBuff = null;
                    if (mainForm.tvContacts.Nodes.Count == 0)
                    {
                        // When the tree is empty, or the Yahoo service node exists with no
                        // children, the contact is first marked online and passed to
                        // OnlineContacts before the node updates below.
                        Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status = ContactStatus.Online;

                        mainForm.OnlineContacts(Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]]);
                    }
                    else
                    {
                        if (mainForm.tvContacts.Nodes.ContainsKey(Program.account[yahooID, Service.Yahoo].Service.ToString()))
                        {
                            if (mainForm.tvContacts.Nodes[Program.account[yahooID, Service.Yahoo].Service.ToString()].Nodes.Count == 0)
                            {
                                Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status = ContactStatus.Online;

                                mainForm.OnlineContacts(Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]]);
                            }
                        }
                    }

                    if (Program.contact.Contains(buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]))
                    {
                        // Same offset as elsewhere: ContactStatus value = Status_ID - 1.
                        Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status = (ContactStatus)(buddy.Status_ID - 1);
                    }

                    string node = "";
                    switch (mainForm.SortType)
                    {
                        case (int)SortType.Service:
                            node = "Yahoo";
                            break;
                        case (int)SortType.Status:
                            {
                                // Invisible and Offline contacts are both looked up under the
                                // "Offline" node.
                                if (Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Invisible || Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Offline)
                                    node = "Offline";
                                else
                                    node = "Online";
                            }
                            break;
                        case (int)SortType.Group:
                            node = Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Group;
                            break;
                        default:
                            {
                                // Top-level layout. An empty status text shows the plain ID.
                                // Otherwise the text is re-read from its 1252 bytes as code page
                                // 932 and shown as "bob (text)". Available or OnLine get the
                                // online icon; every other status gets the busy icon.
                                if (buddy.StatusInfo == null || buddy.StatusInfo.ToString() == "")
                                {
                                    mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].Text = buddy.YaID.ToString();
                                }
                                else
                                {
                                    if (buddy.StatusInfo.ToString().Equals("waiting for authentication"))
                                    {
                                        Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status = ContactStatus.Offline;
                                        mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ImageKey = "Yahoo_offline";
                                        mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].SelectedImageKey = "Yahoo_offline";
                                        mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ForeColor = System.Drawing.Color.FromArgb(217, 210, 174);

                                        if (!mainForm.miShowOfflineContacts.Checked)
                                        {
                                            object treeNode = mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"];
                                            mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].Remove();
                                            // The same node object moves from tvContacts to
                                            // tvTempContact, where the remove and rename handlers
                                            // still look for it.
                                            mainForm.tvTempContact.Nodes.Add((TreeNode)treeNode);
                                        }

                                        return;
                                    }

                                    byte[] bytes = Encoding.GetEncoding(1252).GetBytes(buddy.StatusInfo.ToString());
                                    statusBuff = Encoding.GetEncoding(932).GetString(bytes);
                                    mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].Text = buddy.YaID.ToString() + " (" + statusBuff + ")";

                                    if (buddy.Status_ID == Status.Available || buddy.Status_ID == Status.OnLine)
                                    {
                                        mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ImageKey = "Yahoo_online";
                                        mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].SelectedImageKey = "Yahoo_online";
                                    }
                                    else
                                    {
                                        mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ImageKey = "Yahoo_busy";
                                        mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].SelectedImageKey = "Yahoo_busy";
                                    }
                                    Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status = (ContactStatus)(buddy.Status_ID - 1);
                                }
                                mainForm.tvContacts.Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ForeColor = System.Drawing.Color.FromArgb(153, 141, 72);
                                return;
                            }
                    }

                    // Under a parent node the rules differ. An empty text or "Available" shows the
                    // plain ID with nickname "Online". When a text is present, only
                    // Status.Available keeps the online icon; OnLine gets the busy icon.
                    if (mainForm.tvContacts.Nodes[node].Nodes.ContainsKey(buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"))
                    {
                        if (buddy.StatusInfo != null && buddy.StatusInfo.ToString().Equals("waiting for authentication"))
                        {
                            Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status = ContactStatus.Offline;
                            mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ImageKey = "Yahoo_offline";
                            mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].SelectedImageKey = "Yahoo_offline";
                            mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ForeColor = System.Drawing.Color.FromArgb(217, 210, 174);

                            if (!mainForm.miShowOfflineContacts.Checked)
                            {
                                object treeNode = mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"];
                                mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].Remove();
                                mainForm.tvTempContact.Nodes.Add((TreeNode)treeNode);
                            }

                            return;
                        }

                        Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].Status = (ContactStatus)(Convert.ToInt16(buddy.Status_ID) - 1);

                        if (buddy.StatusInfo == null || buddy.StatusInfo.ToString() == "" || buddy.StatusInfo.ToString() == "Available")
                        {
                            mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ImageKey = "Yahoo_online";
                            mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].SelectedImageKey = "Yahoo_online";
                            mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].Text = buddy.YaID.ToString();
                            Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].NickName = "Online";
                        }
                        else
                        {
                            if (buddy.Status_ID != Status.Available)
                            {
                                mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ImageKey = "Yahoo_busy";
                                mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].SelectedImageKey = "Yahoo_busy";
                            }
                            else
                            {
                                mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ImageKey = "Yahoo_online";
                                mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].SelectedImageKey = "Yahoo_online";
                            }

                            byte[] bytes = Encoding.GetEncoding(1252).GetBytes(buddy.StatusInfo.ToString());
                            statusBuff = Encoding.GetEncoding(932).GetString(bytes);
                            mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].Text = buddy.YaID.ToString() + " (" + statusBuff + ")";
                            Program.contact[buddy.YaID.ToString(), Program.account[yahooID, Service.Yahoo]].NickName = statusBuff;
                        }
                        mainForm.tvContacts.Nodes[node].Nodes[buddy.YaID.ToString() + "@" + yahooID + ".Yahoo"].ForeColor = System.Drawing.Color.FromArgb(153, 141, 72);
                    }
                }
                catch
                { }

            }
        }


        /// <summary>
        /// Only records the buddy ID in buddyOnline; contacts and tree are left unchanged.
        /// </summary>
        private void YahooConnection_OnlineBuddy(YID buddy, int indexLocal)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.OnlineBuddyEventHandler(YahooConnection_OnlineBuddy), new object[] { buddy, indexLocal });
            else
                buddyOnline.Add(buddy.YaID.ToString());
        }
        /// <summary>
        /// Handles a buddy's presence change. The status number is first mapped to a label and an
        /// icon key. A number matching no case gets the Offline label and icon, yet still takes the
        /// present-buddy path below, because that path only tests for Offline and Invisible.
        /// </summary>
        private void YahooConnection_OnOffBuddy(string buddyid, int status)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.OnOffBuddyEventHandler(YahooConnection_OnOffBuddy), new object[] { buddyid, status });
            else
            {
                try
                {
                    string statusIn = string.Empty;
                    string iconIn = string.Empty;
                    switch (status)
                    {
                        case (int)Status.Busy:
                            statusIn = "Busy";
                            iconIn = "Yahoo_busy";
                            break;
                        case (int)Status.SteppedOut:
                            statusIn = "Stepped Out";
                            iconIn = "Yahoo_busy";
                            break;
                        case (int)Status.BeRightBack:
                            statusIn = "Be Right Back";
                            iconIn = "Yahoo_busy";
                            break;
                        case (int)Status.NotAtMyDesk:
                            statusIn = "Not At My Desk";
                            iconIn = "Yahoo_busy";
                            break;
                        case (int)Status.OnThePhone:
                            statusIn = "On The Phone";
                            iconIn = "Yahoo_busy";
                            break;
                        case (int)Status.OnLine:
                            statusIn = "Online";
                            iconIn = "Yahoo_online";
                            break;
                        case (int)Status.Offline:
                            statusIn = "Offline";
                            iconIn = "Yahoo_offline";
                            break;
                        case (int)Status.Invisible:
                            statusIn = "Invisible";
                            iconIn = "Yahoo_offline";
                            break;
                        case (int)Status.Available:
                            statusIn = "Available";
                            iconIn = "Yahoo_online";
                            break;
                        default:
                            statusIn = "Offline";
                            iconIn = "Yahoo_offline";
                            break;
                    }

                    // Status.Offline and Status.Invisible both take the offline branch below,
                    // every other value is treated as present and triggers an avatar request.
                    if (status != (int)Status.Offline && status != (int)Status.Invisible)
                    {
                        YahooConnection.RaiseAvatar(buddyid);

                        if (Program.contact.Contains(buddyid, Program.account[yahooID, Service.Yahoo]))
                        {
                            // The online alert fires only on a change from a stored Offline, and
                            // only once isLogin is set, so the initial roster sync stays quiet.
                            if (Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Offline && isLogin)
                            {
                                if (Program.configInfo.AlertContactOnline.AlertMess)
                                {
                                    FrmStatusAlert frmAlert = new FrmStatusAlert(buddyid, Service.Yahoo, ContactStatus.Online);
                                    frmAlert.Show();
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

                            // Stores status - 1, the same offset between library status and
                            // ContactStatus used elsewhere.
                            Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].Status = (ContactStatus)(status - 1);
                        }

                        Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].OnServer = true;
                        // With status sort, a present buddy always belongs under "Online". With
                        // the default top-level layout, the node is updated directly and the
                        // handler returns.
                        string node = "";
                        switch (mainForm.SortType)
                        {
                            case (int)SortType.Service:
                                node = "Yahoo";
                                break;
                            case (int)SortType.Status:
                                {
                                    node = "Online";
                                }
                                break;
                            case (int)SortType.Group:
                                node = Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].Group;
                                break;
                            default:
                                {
                                    mainForm.OnlineContacts(Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]]);
                                    mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".Yahoo"].ImageKey = iconIn;
                                    mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".Yahoo"].SelectedImageKey = iconIn;

                                    // The label "Online" shows the plain ID; any other label is
                                    // appended, e.g. "bob (Busy)". The label also becomes the
                                    // nickname.
                                    if (string.Equals(statusIn, "Online"))
                                    {
                                        mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".Yahoo"].Text = buddyid;
                                    }
                                    else
                                    {
                                        mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".Yahoo"].Text = buddyid + " (" + statusIn + ")";
                                    }
                                    mainForm.tvContacts.Nodes[buddyid + "@" + yahooID + ".Yahoo"].ForeColor = System.Drawing.Color.FromArgb(153, 141, 72);
                                    Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].NickName = statusIn;
                                    return;
                                }
                        }

                        // If the chosen parent node is missing, only the stored status and
                        // OnServer change.
                        if (mainForm.tvContacts.Nodes.ContainsKey(node))
                        {
                            mainForm.OnlineContacts(Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]]);
                            mainForm.tvContacts.Nodes[node].Nodes[buddyid + "@" + yahooID + ".Yahoo"].ImageKey = iconIn;
                            mainForm.tvContacts.Nodes[node].Nodes[buddyid + "@" + yahooID + ".Yahoo"].SelectedImageKey = iconIn;

                            if (string.Equals(statusIn, "Online"))
                            {
                                mainForm.tvContacts.Nodes[node].Nodes[buddyid + "@" + yahooID + ".Yahoo"].Text = buddyid;
                            }
                            else
                            {
                                mainForm.tvContacts.Nodes[node].Nodes[buddyid + "@" + yahooID + ".Yahoo"].Text = buddyid + " (" + statusIn + ")";
                            }
                            mainForm.tvContacts.Nodes[node].Nodes[buddyid + "@" + yahooID + ".Yahoo"].ForeColor = System.Drawing.Color.FromArgb(153, 141, 72);
                            Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].NickName = statusIn;
                        }
                    }
                    else
                    {
                        if (Program.contact.Contains(buddyid, Program.account[yahooID, Service.Yahoo]))
                        {
                            // The offline alert fires only when the stored status is exactly
                            // ContactStatus.Online. A buddy stored with another present status
                            // goes offline without an alert.
                            if (Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].Status == ContactStatus.Online)
                            {
                                if (Program.configInfo.AlertContactOffline.AlertMess)
                                {
                                    FrmStatusAlert frmAlert = new FrmStatusAlert(buddyid, Service.Yahoo, ContactStatus.Offline);
                                    frmAlert.Show();
                                }

                                if (mainForm.formConversation != null)
                                {
                                    if (mainForm.formConversation.Visible && mainForm.formConversation.WindowState != FormWindowState.Minimized)
                                        mainForm.formConversation.FocusInput();
                                    else
                                        mainForm.Activate();
                                }
                            }

                            Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].Status = ContactStatus.Offline;
                        }

                        Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].OnServer = true;
                        Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].NickName = "Offline";
                        // Avatar.Tag is cleared to null here, where the loaders set "0" or a file
                        // path. The contact is then passed to the main form's OfflineContacts.
                        Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]].Avatar.Tag = null;
                        mainForm.OfflineContacts(Program.contact[buddyid, Program.account[yahooID, Service.Yahoo]]);
                    }
                }
                catch (Exception ex)
                {
                    // Only the exception message is logged here, while several other handlers log
                    // the full exception text.
                    Program.SaveExceptionError("YahooConnection_OnOffBuddy", "Yahoo", ex.Message);
                }
            }
        }

        /// <summary>
        /// Adds each received buddy that is not yet in Program.contact for this account, with the
        /// default avatar, group "Others" and OnServer set. Existing contacts are not changed.
        /// </summary>
        private void YahooConnection_BuddyParse(ArrayList _buddyCol)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.BuddyItemEventHandler(YahooConnection_BuddyParse), new object[] { _buddyCol });
            else
            {
                for (int i = 0; i < _buddyCol.Count; i++)
                {
                    // Entries are read from the client by index, not from _buddyCol, so both must
                    // list the buddies in the same order.
                    YProfile data = YahooConnection.getAddress(i);

                    if (data.UserID != "")
                    {
                        if (!Program.contact.Contains(data.UserID, Program.account[yahooID, Service.Yahoo]))
                        {
                            ContactInfo y = new ContactInfo(Program.account[yahooID, Service.Yahoo], data.UserID, data.UserID + "@yahoo.com", data.UserID, data.StatusInfo, data.UserID, data.UserID, "Others", data);

                            y.Avatar = Resources.noavatar;
                            y.Avatar.Tag = "0";
                            y.OnServer = true;

                            Program.contact.Add(y);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Any login status event is treated as a wrong screen name or password: the service is
        /// closed and that message is shown.
        /// </summary>
        private void YahooConnection_LogInStatus(string status)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.LogInStatusEventHandler(YahooConnection_LogInStatus), new object[] { status });
            else
            {
                mainForm.ServiceOnClose(Service.Yahoo, yahooID);
                OMMessageBox frm = new OMMessageBox();
                frm.Show(Program.Language["IncorrectScreennameOrPass"],"Yahoo " + Program.Language["NetworkConnection"]);
            }
        }

        /// <summary>
        /// Routes an incoming message to its conversation tab, keyed ToFrom plus From. A page
        /// parked in tabItemCollection is moved back into tabConversation; a page already open
        /// stays in place; otherwise a new TabPageYahoo is created. Only the new-page branch passes
        /// yaUserInfo to incomingMessage. Each branch ends by calling SetStatusOnline(false) on the
        /// page's first control.
        /// </summary>
        private void YahooConnection_PersonMessage(YUserInfo yaUserInfo)
        {
            if (mainForm.InvokeRequired)
                mainForm.BeginInvoke(new LibYahoo.YahooClient.PersonMessageEventHandler(YahooConnection_PersonMessage), new object[] { yaUserInfo });
            else
            {
                try
                {
                    if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString())
                        && !mainForm.formConversation.tabConversation.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()))
                    {
                        // The page is added to tabConversation before its key is removed from
                        // tabItemCollection, so the same object moves between the two collections.
                        mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()]);
                        ((UsCtrTabpage)mainForm.formConversation.tabConversation.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()].Controls[0]).SetStatusOnline(false);
                        mainForm.formConversation.tabItemCollection.Items.RemoveByKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString());
                    }
                    else if (!mainForm.formConversation.tabItemCollection.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString())
                        && mainForm.formConversation.tabConversation.Items.ContainsKey(yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()))
                    {
                        ((UsCtrTabpage)mainForm.formConversation.tabConversation.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()].Controls[0]).SetStatusOnline(false);
                    }
                    else
                    {
                        // The page name must equal the ToFrom+From key used in the lookups, or
                        // later messages will not find it.
                        TabPageYahoo page = new TabPageYahoo(yaUserInfo.ToFrom.ToString(), yaUserInfo.From.ToString(), this.YahooConnection, "Yahoo", mainForm);
                        page.Name = yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString();
                        mainForm.formConversation.tabConversation.Items.Add(page);
                        page.incomingMessage(yaUserInfo);
                        ((UsCtrTabpage)mainForm.formConversation.tabConversation.Items[yaUserInfo.ToFrom.ToString() + yaUserInfo.From.ToString()].Controls[0]).SetStatusOnline(false);
                    }
                }
                catch (Exception ex)
                {
                    Program.SaveExceptionError("YahooConnection_PersonMessage --- ", "Yahoo", ex.Message);
                }
            }
        }

        /// <summary>
        /// Delivers a batch of offline messages in order, opening or reusing a tab for each and
        /// selecting it. After the last message, a separator line with the localized
        /// offline-messages text goes into the selected tab. The marshalling check is inside the
        /// try too, so any failure is logged.
        /// </summary>
        private void YahooConnection_PersonOfflineMessage(ArrayList messageCol)
        {
            try
            {
                if (mainForm.InvokeRequired)
                    mainForm.BeginInvoke(new LibYahoo.YahooClient.PersonOfflineMessageEventHandler(YahooConnection_PersonOfflineMessage), new object[] { messageCol });
                else
                {

                    for (int i = 0; i < messageCol.Count; i++)
                    {
                        LibYahoo.YUserInfo us = new LibYahoo.YUserInfo();
                        us = (LibYahoo.YUserInfo)messageCol[i];

                        if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString())
                            && !mainForm.formConversation.tabConversation.Items.ContainsKey(((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString()))
                        {
                            mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString()]);
                            mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString()];
                            mainForm.formConversation.tabItemCollection.Items.RemoveByKey(((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString());
                        }
                        else if (!mainForm.formConversation.tabItemCollection.Items.ContainsKey(((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString())
                            && mainForm.formConversation.tabConversation.Items.ContainsKey(((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString()))
                        {
                            mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString()];
                            // For a tab that is already open, the message is passed on only when
                            // the batch holds more than one message; a single offline message only
                            // selects that tab.
                            if (messageCol.Count > 1)
                            {
                                messageForm = (TabPageYahoo)mainForm.formConversation.tabConversation.Items[((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString()];
                                messageForm.incomingMessage(((LibYahoo.YUserInfo)messageCol[i]));
                                ((UsCtrTabpage)mainForm.formConversation.tabConversation.SelectedItem.Controls[0]).SetStatusOnline(false);
                            }
                        }
                        else
                        {
                            TabPageYahoo page = new TabPageYahoo(us.ToFrom.ToString(), us.From.ToString(), YahooConnection, "Yahoo", mainForm);
                            page.Name = ((LibYahoo.YUserInfo)messageCol[i]).ToFrom.ToString() + ((LibYahoo.YUserInfo)messageCol[i]).From.ToString();
                            mainForm.formConversation.tabConversation.Items.Add(page);
                            mainForm.formConversation.tabConversation.SelectedItem = page;
                            page.incomingMessage(((LibYahoo.YUserInfo)messageCol[i]));
                            ((UsCtrTabpage)mainForm.formConversation.tabConversation.SelectedItem.Controls[0]).SetStatusOnline(false);
                        }

                        // Tests for the last index. With three messages the separator is added
                        // when i is 2, to whichever tab the last message selected.
                        if (i == messageCol.Count - 1)
                            ((UsCtrTabpage)mainForm.formConversation.tabConversation.SelectedItem.Controls[0]).AddReceivedMessage("", "--------------------" + Program.Language["MessagesOffline"] + "-------------------");

                        // Checked for each message, but Show runs only while the window is hidden.
                        if (!mainForm.formConversation.Visible)
                            mainForm.formConversation.Show();
                    }
                }
            }

            catch (System.Exception ex)
            {
                Program.SaveExceptionError("YahooConnection_PersonOfflineMessage", "ServicesYahoo", ex.ToString());
            }
        }

        /// <summary>
        /// Opens or focuses the conversation tab for a contact, keyed account ID plus contact ID.
        /// The contact's service decides which chattingYahooAccount entry supplies the client:
        /// ServiceYahooJP for YahooJapan, ServiceYahoo for Yahoo. Contacts of any other service
        /// cause no action.
        /// </summary>
        public void Chat(ContactInfo ci)
        {
            AccountInfo ai = ci.AccountInfo;

            switch (ai.Service)
            {
                case Service.YahooJapan:
                    {
                        if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(ai.UserID + ci.UserID)
                            && !mainForm.formConversation.tabConversation.Items.ContainsKey(ai.UserID + ci.UserID))
                        {
                            mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[ai.UserID + ci.UserID]);
                            mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[ai.UserID + ci.UserID];
                            mainForm.formConversation.tabItemCollection.Items.RemoveByKey(ai.UserID + ci.UserID);
                        }
                        else if (!mainForm.formConversation.tabItemCollection.Items.ContainsKey(ai.UserID + ci.UserID)
                            && mainForm.formConversation.tabConversation.Items.ContainsKey(ai.UserID + ci.UserID))
                        {
                            mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[ai.UserID + ci.UserID];
                        }
                        else
                        {
                            // The cast requires chattingYahooAccount[ai.UserID] to hold a
                            // ServiceYahooJP; any other type throws InvalidCastException.
                            TabPageYahoo page = new TabPageYahoo(ai.UserID, ci.UserID, ((ServiceYahooJP)mainForm.chattingYahooAccount[ai.UserID]).YahooConnection, "YahooJapan", mainForm);
                            mainForm.formConversation.tabConversation.Items.Add(page);
                            page.Name = ai.UserID + ci.UserID;
                            mainForm.formConversation.tabConversation.SelectedItem = page;
                        }
                    }
                    break;
                case Service.Yahoo:
                    {
                        if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(ai.UserID + ci.UserID)
                            && !mainForm.formConversation.tabConversation.Items.ContainsKey(ai.UserID + ci.UserID))
                        {
                            mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[ai.UserID + ci.UserID]);
                            mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[ai.UserID + ci.UserID];
                            mainForm.formConversation.tabItemCollection.Items.RemoveByKey(ai.UserID + ci.UserID);
                        }
                        else if (!mainForm.formConversation.tabItemCollection.Items.ContainsKey(ai.UserID + ci.UserID)
                            && mainForm.formConversation.tabConversation.Items.ContainsKey(ai.UserID + ci.UserID))
                        {
                            mainForm.formConversation.tabConversation.SelectedItem = mainForm.formConversation.tabConversation.Items[ai.UserID + ci.UserID];
                        }
                        else
                        {
                            // The account's own ServiceYahoo entry supplies the client, so a tab
                            // talks through the connection of the account the contact belongs to.
                            TabPageYahoo page = new TabPageYahoo(ai.UserID, ci.UserID, ((ServiceYahoo)mainForm.chattingYahooAccount[ai.UserID]).YahooConnection, "Yahoo", mainForm);
                            mainForm.formConversation.tabConversation.Items.Add(page);
                            // Only Yahoo pages get Mail, set to the contact ID.
                            page.Mail = ci.UserID;
                            page.Name = ai.UserID + ci.UserID;
                            mainForm.formConversation.tabConversation.SelectedItem = page;
                        }
                    }
                    break;
            }
        }

        private delegate void ChatView();
	}
}
