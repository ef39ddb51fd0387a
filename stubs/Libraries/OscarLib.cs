// Stand-in for the OSCAR (ICQ) client library, namespaces optlynxntc.OscarLib.*: called members only, local state; the server work comes later.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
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
        /// <summary>Group ID and item ID.</summary>
        public ushort ID, ItemID;
        public bool AwaitingAuthorization;
    }

    public class SSIGroup
    {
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
        public SSIBuddy[] GetBuddies() { return session.buddies.ToArray(); }

        // Edits go to the server, which answers with SSIEditComplete (comes later).
        public void AddGroup(string name, int index) { }
        public void ModifyBuddy(SSIBuddy buddy) { }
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

    /// <summary>One signed-in ICQ account.</summary>
    public class Session
    {
        readonly string password;
        internal readonly List<SSIBuddy> buddies = new List<SSIBuddy>();
        internal readonly List<SSIGroup> groups = new List<SSIGroup>();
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
        }

        /// <summary>Signs in at the login server host:port (server work comes later).</summary>
        public void Logon(string host, int port)
        {
            Host = host;
            Port = port;
        }

        /// <summary>Signs in through a SOCKS proxy.</summary>
        public void Logon(string proxyHost, int proxyPort, string proxyUser, string proxyPass, string host, int port, ProxySocket.ProxyTypes proxyType)
        {
            ProxyHost = proxyHost;
            ProxyPort = proxyPort;
            ProxyUser = proxyUser;
            ProxyPass = proxyPass;
            ProxyType = proxyType;
            Logon(host, port);
        }

        public void Logoff() { LoggedIn = false; }

        public void SetExtendedICQStatus(ICQFlags flags, ICQStatus status) { Flags = flags; Status = status; }
        public void SetAwayMessage(string message, Encoding encoding) { AwayMessage = message; }
        public void DropAwayMessage() { AwayMessage = null; }
        public void SetProfile(string profile, Encoding encoding) { Profile = profile; }
        public void SetBuddyIcon(string fileName) { BuddyIconFile = fileName; }

        // Requests to the server; the answers come back as the events above (comes later).
        public void RequestOfflineMessages() { }
        public void GetAliasICQ(string screenname) { }
        public void RequestUserInfo(string screenname, UserInfoRequest type) { }
        public void GetBuddyIcon(string screenname, IconInfo icon) { }
        public void ActivateBuddyList() { }
        public void AddBuddy(string screenname, ushort groupID, int index, string alias, string email, string comment, string sms, string soundFile, bool authorizationRequired) { }
        public void RemoveBuddy(ushort itemID) { }
        public void SendAuthorizationRequest(string screenname) { }
        public void SendAcceptOrDenieAuthorRequest(string screenname, Authorization answer, string reason) { }
        public void SearchUsersByEmail(string email) { }
        public void SendMessage(string screenname, string message, Encoding encoding, MessageFlags flags) { }
        public void SendTypingNotification(string screenname, TypingNotification tn) { }
        public void CreateChatRoom(string roomName, ushort exchange, string language, string charset) { }
        public void InviteToChatRoom(ChatRoomInfo room, string screenname, string message) { }
        public void LeaveChatRoom(ChatRoomInfo room) { }
        public void SendMessageToChatroom(ChatRoomInfo room, string message, Encoding encoding, string language) { }
        public void SendChatInvitation(string screenname, string message, ChatRoomInfo room) { }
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
    public delegate void FileTransferProgressHandler(Session sess, string cookie, uint bytesTransfered, uint bytesTotal);
    public delegate void FileTransferCompletedHandler(Session sess, string cookie);
    public delegate void FileTransferCancelledHandler(Session sess, string cookie, string reason);
}

namespace optlynxntc.OscarLib.Network.ProxySocket
{
    public static class ProxySocket
    {
        public enum ProxyTypes { Socks4, Socks5 }
    }
}
