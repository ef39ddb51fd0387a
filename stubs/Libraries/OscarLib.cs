// Stand-in for the OSCAR (ICQ) client library, namespaces optlynxntc.OscarLib.*: called members only, working through the stand-in server (StandIn.LineClient).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using StandIn;
using optlynxntc.OscarLib.ChatHelper;
using optlynxntc.OscarLib.Network.ProxySocket;

namespace optlynxntc.OscarLib
{
    [Flags]
    public enum Capabilities { Chat = 1, SendFileRendezvous = 2, BuddyIcon = 4, BUDDYLIST_TRANSFER = 8, XtraZ = 16, RTFMsgs = 32 }
    [Flags]
    public enum ICQFlags { WebAware = 1 }
    /// <summary>The status word a buddy's UserInfo.ICQUserStatus carries; the upper-case names are the same values.</summary>
    public enum ICQStatus : ushort
    {
        Online = 0x0000, Away = 0x0001, DoNotDisturb = 0x0002, NotAvailable = 0x0004, Occupied = 0x0010, FreeForChat = 0x0020, Invisible = 0x0100,
        ICQ = Online, STATUS_ONLINE = Online, AWAY = Away, STATUS_AFK = Away, N_A = NotAvailable, INVISIBLE = Invisible, STATUS_INVISIBLE = Invisible
    }
    public enum MessageFlags { Auto = 1 }
    public enum UserInfoRequest { InfoRequest = 1 }
    public enum UndeliverableMessageReason { }
    public enum TypingNotification { Finished, Started, Stop }
    public enum Authorization { Denied, Granted }
    /// <summary>Values 1-14; 15 (IncorrectPassword | IncorrectScreennameOrPassword) stays free.</summary>
    public enum LoginErrorCode
    {
        ThisScreennameIsInvalid = 1, ServiceTemporarilyUnavailable, YourAccountIsSuspendedForID_Mismatch, MismachedAccount,
        RateLimitExceeded, CantReachBOSServer, IncorrectPassword, IncorrectScreennameOrPassword, ThisScreennameIsDeleted,
        AccountExpired, Unknown_4, CantReachAuthServer, LoggingOnTooFast, CantRegisterWhenLoginICQ
    }
    public enum ServerErrorCode
    {
        AmbiguousrSNAC = 1, ClientSendingTooFast, InsufficientRights, InvalidSnac, InvalidSnacHeader, ListOverflow, NetworkFailure,
        YouWereSignedOff, NoMatch, NotOnAOL, NotSupportedByClient, NotSupportedByServer, ObsoleteSnac, OscarIssueUnsupportFunction,
        ReceiverBlockedYou, ReceiverWarningLevelTooHigh, RefusedByClient, ReplyToBig, RequestDenied, ServerNotResponding, ServiceUnknown,
        TooManyResponseLost, regIssueCanNotAdded, RegIssueExistInList, regIssueReachLimit, regIssueNotExistThisContact,
        regIssueMUstAskForAuthorize, SenderWarningTooHigh, ServerQueueFull, ServerRateLimited, UnknownError, UnknownMessageChannel,
        UnknownRendezvousChannel, UnknownSnacFamily, UnrequestedChatRoomInformation, UserUnavailable, ICQServerNotResponding
    }

    public class NotLoggedInException : Exception { }

    public class IconInfo { }

    public class UserInfo
    {
        public string ScreenName;
        public IconInfo Icon;
        public ushort ICQUserStatus;
    }

    public class UserInfoResponse
    {
        public UserInfo Info;
        public string AwayMessage;
    }

    public class IM
    {
        public string ScreenName, Message;
    }

    public class ICQInfo
    {
        public string Nickname;
    }

    /// <summary>A contact on the server-stored list.</summary>
    public class SSIBuddy
    {
        public string Name, Email, DisplayName;
        /// <summary>ID: the buddy's group; ItemID: the buddy's own item.</summary>
        public ushort ID, ItemID;
        public bool AwaitingAuthorization;
    }

    public class SSIGroup
    {
        public string Name;
        public ushort ID;
        /// <summary>Item IDs of the buddies in the group.</summary>
        public ushort[] Children = new ushort[0];
    }

    /// <summary>The server-stored contact list of a session.</summary>
    public class SSIManager
    {
        readonly Session session;
        public SSIManager(Session session) { this.session = session; }

        public List<SSIBuddy> Buddies { get { return session.buddies; } }
        public List<SSIGroup> Groups { get { return session.groups; } }
        public SSIBuddy[] GetBuddies() { lock (session.buddies) return session.buddies.ToArray(); }

        /// <summary>Adds an empty group on the server (ID: the next free one).</summary>
        public void AddGroup(string name, int index)
        {
            session.Group(name);
            session.client.Send("ADDGROUP", name);
        }

        /// <summary>Stores the buddy's DisplayName on the server.</summary>
        public void ModifyBuddy(SSIBuddy buddy)
        {
            session.client.Rename(buddy.Name, buddy.DisplayName);
            session.EditComplete();
        }
    }

    public delegate void LoginCompletedHandler(Session sess);
    public delegate void ErrorMessageHandler(Session sess, ServerErrorCode error);
    public delegate void WarningMessageHandler(Session sess, ServerErrorCode error);
    public delegate void LoginFailedHandler(Session sess, LoginErrorCode error);
    public delegate void UserStatusReceivedHandler(Session sess, UserInfo userinfo);
    public delegate void UserInfoReceivedHandler(Session sess, UserInfoResponse info);
    public delegate void UndeliverableMessageHandler(Session sess, ushort channel, UserInfo userinfo, ushort numbermissed, UndeliverableMessageReason reason);
    public delegate void MasterGroupItemReceivedHandler(Session sess, int numgroups);
    public delegate void BuddyItemReceivedHandler(Session sess, SSIBuddy buddy);
    public delegate void GroupItemReceivedHandler(Session sess, SSIGroup group);
    public delegate void ContactListFinishedHandler(Session sess);
    public delegate void MessageReceivedHandler(Session sess, IM message);
    public delegate void MessageAcceptedHandler(Session sess, ushort channel, string screenname);
    public delegate void SearchByEmailResultsHandler(Session sess, string email, string[] results);
    public delegate void UserOfflineHandler(Session sess, UserInfo userinfo);
    public delegate void TypingNotificationHandler(Session sess, string screenname, TypingNotification tn);
    public delegate void MessageOfTheDayReceivedHandler(Session sess, ushort type, string message);
    public delegate void SSIEditCompleteHandler(Session sess);
    public delegate void BuddyIconDownloadCompletedHandler(Session sess, string screenname, Stream icon);
    public delegate void BuddyIconDownloadFailedHandler(Session sess, string screenname, string reason);
    public delegate void PopupMessageHandler(Session sess, int width, int height, int delay, string url, string message);
    public delegate void ChatRoomCreatedHandler(Session sess, ChatRoomInfo room);
    public delegate void ChatRoomMessageReceivedHandler(Session sess, ChatRoomInfo room, UserInfo sender, string message, Encoding encoding, string language);
    public delegate void ChatRoomUserJoinedHandler(Session sess, ChatRoomInfo room, UserInfo user);
    public delegate void ChatRoomUserLeftHandler(Session sess, ChatRoomInfo room, UserInfo user);
    public delegate void BuddyIconUploadCompletedHandler(Session sess);
    public delegate void BuddyIconUploadFailedHandler(Session sess, string reason);
    public delegate void InformationMessageHandler(Session sess, string message);
    public delegate void LoginStatusUpdateHandler(Session sess, string message, double percent);
    public delegate void AuthorizationRequestResponeHandler(Session sess, Authorization answer, string screenname);
    public delegate void AuthorizationRequestHandler(Session sess, string screenname, string reason);
    public delegate void ICQAccountInforHandler(Session sess, ICQInfo info);

    /// <summary>One ICQ account, signed in through the stand-in server's line protocol (network "icq").</summary>
    public class Session
    {
        /// <summary>The server's status words and the ICQ status each stands for.</summary>
        static readonly string[] Words = { "online", "away", "dnd", "na", "occupied", "ffc", "invisible" };
        static readonly ICQStatus[] Codes = { ICQStatus.Online, ICQStatus.Away, ICQStatus.DoNotDisturb, ICQStatus.NotAvailable, ICQStatus.Occupied, ICQStatus.FreeForChat, ICQStatus.Invisible };

        readonly string password;
        internal readonly LineClient client = new LineClient();
        internal readonly List<SSIBuddy> buddies = new List<SSIBuddy>();
        internal readonly List<SSIGroup> groups = new List<SSIGroup>();
        /// <summary>What the server last said of each contact: {status word, text}.</summary>
        readonly Dictionary<string, string[]> presence = new Dictionary<string, string[]>();
        readonly List<string> found = new List<string>();
        ushort lastID;
        bool listDone, activated, loggingOff;
        internal string Host, ProxyHost, ProxyUser, ProxyPass;
        internal int Port, ProxyPort;
        internal ProxySocket.ProxyTypes? ProxyType;
        internal ICQFlags Flags;
        internal ICQStatus Status;
        internal string AwayMessage, Profile, BuddyIconFile;

        public readonly string ScreenName;
        public Capabilities ClientCapabilities { internal get; set; }
        public bool LoggedIn { get; internal set; }
        public readonly SSIManager SSI;

        /// <summary>
        /// This stub never raises MasterGroupItemReceived, UndeliverableMessage, MessageAccepted,
        /// MessageOfTheDayReceived, PopupMessage, StatusUpdate, LoginStatusUpdate,
        /// BuddyIconUploadFailed or any chat room event, while the real session raises them when
        /// the matching server packets arrive.
        /// </summary>
        public event LoginCompletedHandler LoginCompleted;
        public event ErrorMessageHandler ErrorMessage;
        public event WarningMessageHandler WarningMessage;
        public event LoginFailedHandler LoginFailed;
        public event UserStatusReceivedHandler UserStatusReceived;
        public event UserInfoReceivedHandler UserInfoReceived;
        public event UndeliverableMessageHandler UndeliverableMessage;
        public event MasterGroupItemReceivedHandler MasterGroupItemReceived;
        public event BuddyItemReceivedHandler BuddyItemReceived;
        public event GroupItemReceivedHandler GroupItemReceived;
        public event ContactListFinishedHandler ContactListFinished;
        public event MessageReceivedHandler MessageReceived;
        public event MessageAcceptedHandler MessageAccepted;
        public event SearchByEmailResultsHandler SearchByEmailResults;
        public event UserOfflineHandler UserOffline;
        public event TypingNotificationHandler TypingNotification;
        public event MessageOfTheDayReceivedHandler MessageOfTheDayReceived;
        public event SSIEditCompleteHandler SSIEditComplete;
        public event BuddyIconDownloadCompletedHandler BuddyIconDownloadCompleted;
        public event BuddyIconDownloadFailedHandler BuddyIconDownloadFailed;
        public event PopupMessageHandler PopupMessage;
        public event ChatRoomCreatedHandler ChatRoomCreated;
        public event ChatRoomMessageReceivedHandler ChatRoomMessageReceived;
        public event ChatRoomUserJoinedHandler ChatRoomUserJoined;
        public event ChatRoomUserLeftHandler ChatRoomUserLeft;
        public event BuddyIconUploadCompletedHandler BuddyIconUploadCompleted;
        public event BuddyIconUploadFailedHandler BuddyIconUploadFailed;
        public event InformationMessageHandler StatusUpdate;
        public event LoginStatusUpdateHandler LoginStatusUpdate;
        public event AuthorizationRequestResponeHandler AuthorizationRequestRespone;
        public event AuthorizationRequestHandler AuthorizationRequest;
        public event ICQAccountInforHandler ICQAccountInfo;

        public Session(string screenname, string password)
        {
            ScreenName = screenname;
            this.password = password;
            SSI = new SSIManager(this);
            client.Received += Received;
            client.Closed += Closed;
        }

        /// <summary>Signs in at the server host:port; the answer comes as LoginCompleted (then the list) or LoginFailed.</summary>
        public void Logon(string host, int port)
        {
            Host = host;
            Port = port;
            new Thread(Connect) { IsBackground = true }.Start();
        }

        /// <summary>Signs in through a SOCKS proxy (the stand-in keeps its settings and connects straight to the server).</summary>
        public void Logon(string proxyHost, int proxyPort, string proxyUser, string proxyPass, string host, int port, ProxySocket.ProxyTypes proxyType)
        {
            ProxyHost = proxyHost;
            ProxyPort = proxyPort;
            ProxyUser = proxyUser;
            ProxyPass = proxyPass;
            ProxyType = proxyType;
            Logon(host, port);
        }

        void Connect()
        {
            try
            {
                client.Connect(Host, Port);
            }
            catch (SocketException)
            {
                LoginFailed?.Invoke(this, LoginErrorCode.CantReachAuthServer);
                return;
            }
            if (client.SignIn("icq", ScreenName, password))
                return;
            client.Close();
            // Only the refusal texts "wrong password" and "unknown user" get codes of their own;
            // any other refusal is reported as CantReachAuthServer, whereas the real library
            // passes on the error code the server sent.
            LoginFailed?.Invoke(this, client.RefusedReason == "wrong password" ? LoginErrorCode.IncorrectPassword
                : client.RefusedReason == "unknown user" ? LoginErrorCode.IncorrectScreennameOrPassword : LoginErrorCode.CantReachAuthServer);
        }

        public void Logoff()
        {
            loggingOff = true;
            LoggedIn = false;
            client.SignOut();
        }

        public void SetExtendedICQStatus(ICQFlags flags, ICQStatus status)
        {
            Flags = flags;
            Status = status;
            SendStatus();
        }

        public void SetAwayMessage(string message, Encoding encoding)
        {
            // The encoding argument is ignored here, in SetProfile and in SendMessage, and the
            // text goes to the server as it is, unlike the real library, which encodes the text
            // with it.
            AwayMessage = message;
            SendStatus();
        }

        public void DropAwayMessage()
        {
            AwayMessage = null;
            SendStatus();
        }

        void SendStatus() => client.SetStatus(Words[Math.Max(Array.IndexOf(Codes, Status), 0)], AwayMessage);

        public void SetProfile(string profile, Encoding encoding)
        {
            Profile = profile;
            client.SetProfile("Profile", profile);
        }

        public void SetBuddyIcon(string fileName)
        {
            BuddyIconFile = fileName;
            client.SetAvatar(File.ReadAllBytes(fileName));
            // Completion is reported at once, on the caller's thread, with no answer from the
            // server, and a file that cannot be read throws from File.ReadAllBytes instead of
            // raising BuddyIconUploadFailed; the real library reports the outcome when the server
            // answers the upload.
            BuddyIconUploadCompleted?.Invoke(this);
        }

        /// <summary>The server hands on what waited for this account when it signs in; nothing is left to ask for.</summary>
        public void RequestOfflineMessages() { }

        /// <summary>Asks for the user's nickname: ICQAccountInfo.</summary>
        public void GetAliasICQ(string screenname) { client.RequestProfile(screenname); }

        /// <summary>Answers (UserInfoReceived) with the status and away text the server last gave for the contact.</summary>
        public void RequestUserInfo(string screenname, UserInfoRequest type)
        {
            // The answer is raised on the caller's thread before this method returns, built from
            // the cached presence with "offline" for an unknown contact; the real library asks the
            // server and raises UserInfoReceived when the reply arrives.
            string[] p;
            lock (presence)
                if (!presence.TryGetValue(screenname, out p))
                    p = new[] { "offline", "" };
            UserInfoReceived?.Invoke(this, new UserInfoResponse { Info = Info(screenname, p[0]), AwayMessage = p[1] });
        }

        public void GetBuddyIcon(string screenname, IconInfo icon) { client.RequestAvatar(screenname); }

        /// <summary>From now on the contacts' presence is reported; the ones online are reported at once (from another thread).</summary>
        public void ActivateBuddyList()
        {
            activated = true;
            List<string> online = new List<string>();
            lock (presence)
                foreach (KeyValuePair<string, string[]> p in presence)
                    if (p.Value[0] != "offline")
                        online.Add(p.Key);
            ThreadPool.QueueUserWorkItem(delegate
            {
                foreach (string id in online)
                    Presence(id);
            });
        }

        /// <summary>Adds the buddy to the group on the server, which asks the buddy for authorization; the server's answer adds it here (BuddyItemReceived, SSIEditComplete).</summary>
        public void AddBuddy(string screenname, ushort groupID, int index, string alias, string email, string comment, string sms, string soundFile, bool authorizationRequired)
        {
            SSIGroup g = groups.Find(x => x.ID == groupID);
            client.Add(screenname, g == null ? "Others" : g.Name, comment);
        }

        public void RemoveBuddy(ushort itemID)
        {
            SSIBuddy b;
            lock (buddies)
            {
                b = buddies.Find(x => x.ItemID == itemID);
                if (b == null)
                    return;
                buddies.Remove(b);
                SSIGroup g = groups.Find(x => x.ID == b.ID);
                if (g != null)
                    g.Children = Array.FindAll(g.Children, x => x != itemID);
            }
            lock (presence)
                presence.Remove(b.Name);
            client.Remove(b.Name);
            EditComplete();
        }

        /// <summary>Asks the buddy again to authorize this account.</summary>
        public void SendAuthorizationRequest(string screenname)
        {
            SSIBuddy b = Buddy(screenname);
            SSIGroup g = b == null ? null : groups.Find(x => x.ID == b.ID);
            client.Add(screenname, g == null ? "Others" : g.Name, "");
        }

        public void SendAcceptOrDenieAuthorRequest(string screenname, Authorization answer, string reason)
        {
            if (!LoggedIn)
                throw new NotLoggedInException();
            client.Answer(screenname, answer == Authorization.Granted, answer == Authorization.Granted ? null : reason);
        }

        /// <summary>Searches the users (number, nickname or profile): SearchByEmailResults.</summary>
        public void SearchUsersByEmail(string email) { client.Search(email); }

        /// <summary>
        /// The MessageFlags are ignored as well, so an automatic reply goes out like any other
        /// message.
        /// </summary>
        public void SendMessage(string screenname, string message, Encoding encoding, MessageFlags flags) { client.Message(screenname, message); }

        public void SendTypingNotification(string screenname, TypingNotification tn) { client.Typing(screenname, tn == OscarLib.TypingNotification.Started); }

        // The stand-in server keeps no ICQ chat rooms.
        public void CreateChatRoom(string roomName, ushort exchange, string language, string charset) { }
        /// <summary>
        /// Inviting, leaving and sending to a room do nothing either, so no chat room event ever
        /// fires; the real library sends each of these requests to the server.
        /// </summary>
        public void InviteToChatRoom(ChatRoomInfo room, string screenname, string message) { }
        public void LeaveChatRoom(ChatRoomInfo room) { }
        public void SendMessageToChatroom(ChatRoomInfo room, string message, Encoding encoding, string language) { }
        public void SendChatInvitation(string screenname, string message, ChatRoomInfo room) { }

        /// <summary>The group of that name; a new one is added to the list and reported (GroupItemReceived).</summary>
        internal SSIGroup Group(string name)
        {
            SSIGroup g = groups.Find(x => x.Name == name);
            if (g != null)
                return g;
            groups.Add(g = new SSIGroup { Name = name, ID = (ushort)(groups.Count + 1) });
            GroupItemReceived?.Invoke(this, g);
            return g;
        }

        SSIBuddy Buddy(string name)
        {
            lock (buddies)
                return buddies.Find(x => x.Name == name);
        }

        /// <summary>The server has taken the list edit (it sends no answer of its own).</summary>
        internal void EditComplete() => ThreadPool.QueueUserWorkItem(delegate { SSIEditComplete?.Invoke(this); });

        static UserInfo Info(string id, string word)
        {
            int i = Array.IndexOf(Words, word);
            return new UserInfo { ScreenName = id, Icon = new IconInfo(), ICQUserStatus = word == "offline" ? (ushort)0xFFFF : (ushort)(i < 0 ? ICQStatus.Online : Codes[i]) };
        }

        void Presence(string id)
        {
            string[] p;
            lock (presence)
                p = presence[id];
            if (p[0] == "offline")
                UserOffline?.Invoke(this, Info(id, p[0]));
            else
                UserStatusReceived?.Invoke(this, Info(id, p[0]));
        }

        void Received(string cmd, string[] f)
        {
            try
            {
                Line(cmd, f);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("OscarLib: " + cmd + ": " + e);
            }
        }

        /// <summary>One line from the server (on the reader thread).</summary>
        void Line(string cmd, string[] f)
        {
            string id = f.Length > 0 ? f[0] : "", text = f.Length > 1 ? f[1] : "";
            switch (cmd)
            {
                case "LOGIN":
                    if (id != "OK")
                        return;
                    LoggedIn = true;
                    LoginCompleted?.Invoke(this);
                    break;
                case "GROUP":
                    Group(id);
                    break;
                case "CONTACT":
                    SSIBuddy b = Buddy(id);
                    bool added = b == null;
                    if (added)
                    {
                        SSIGroup g = Group(text);
                        b = new SSIBuddy { Name = id, ID = g.ID, ItemID = ++lastID, AwaitingAuthorization = listDone };
                        lock (buddies)
                            buddies.Add(b);
                        Array.Resize(ref g.Children, g.Children.Length + 1);
                        g.Children[g.Children.Length - 1] = b.ItemID;
                    }
                    b.DisplayName = f[2];
                    lock (presence)
                        presence[id] = new[] { f[3], f[4] };
                    if (added)
                        BuddyItemReceived?.Invoke(this, b);
                    if (added && listDone)
                        SSIEditComplete?.Invoke(this);
                    if (activated && f[3] != "offline")
                        Presence(id);
                    break;
                case "LISTEND":
                    listDone = true;
                    ContactListFinished?.Invoke(this);
                    break;
                case "PRESENCE":
                    lock (presence)
                        presence[id] = new[] { text, f[2] };
                    if (activated && Buddy(id) != null)
                        Presence(id);
                    break;
                case "MSG":
                    MessageReceived?.Invoke(this, new IM { ScreenName = id, Message = text });
                    break;
                case "TYPING":
                    TypingNotification?.Invoke(this, id, text == "1" ? OscarLib.TypingNotification.Started : OscarLib.TypingNotification.Finished);
                    break;
                case "ADDREQ":
                    AuthorizationRequest?.Invoke(this, id, text);
                    break;
                case "ACCEPTED":
                case "DENIED":
                    SSIBuddy asked = Buddy(id);
                    if (asked != null && cmd == "ACCEPTED")
                        asked.AwaitingAuthorization = false;
                    AuthorizationRequestRespone?.Invoke(this, cmd == "ACCEPTED" ? Authorization.Granted : Authorization.Denied, id);
                    break;
                case "PROFILE":
                    if (id == ScreenName)
                        ICQAccountInfo?.Invoke(this, new ICQInfo { Nickname = text });
                    break;
                case "AVATAR":
                    BuddyIconDownloadCompleted?.Invoke(this, id, new MemoryStream(Convert.FromBase64String(text)));
                    break;
                case "FOUND":
                    found.Add(id);
                    break;
                case "SEARCHEND":
                    SearchByEmailResults?.Invoke(this, id, found.ToArray());
                    found.Clear();
                    break;
                case "ERR":
                    if (id == "ADD")
                        WarningMessage?.Invoke(this, ServerErrorCode.regIssueNotExistThisContact);
                    else if (id == "AVATAR")
                        BuddyIconDownloadFailed?.Invoke(this, text, f.Length > 2 ? f[2] : "");
                    break;
                case "LOGOUT":
                    LoggedIn = false;
                    ErrorMessage?.Invoke(this, ServerErrorCode.YouWereSignedOff);
                    break;
            }
        }

        void Closed()
        {
            if (!LoggedIn || loggingOff)
                return;
            LoggedIn = false;
            ErrorMessage?.Invoke(this, ServerErrorCode.NetworkFailure);
        }
    }
}

namespace optlynxntc.OscarLib.ChatHelper
{
    public class ChatRoomInfo
    {
        public string DisplayName;
    }
}

namespace optlynxntc.OscarLib.Files
{
    // ServiceICQ imports this namespace and uses none of its types; a namespace needs one to exist.
    public delegate void FileTransferCompletedHandler(Session sess, string cookie);
}

namespace optlynxntc.OscarLib.Network.ProxySocket
{
    public static class ProxySocket
    {
        public enum ProxyTypes { Socks4, Socks5 }
    }
}
