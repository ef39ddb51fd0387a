// Stand-in for libSkype, the Skype client API library (its Access object), with the names and values the program uses and local state; the work with the stand-in client comes later.
using System;
using System.Collections;
using System.Collections.Generic;

namespace libSkype
{
    /// <summary>The numbers are the status codes of the Skype menu (Offline 0 ... SkypeMe 6).</summary>
    public enum SkypeOnlineStatus
    {
        olOffline = 0,
        solOffline = 0,
        olOnline = 1,
        olAway = 2,
        olNotAvailable = 3,
        olDND = 4,
        olInvisible = 5,
        olSkypeMe = 6
    }

    public enum SkypeConnectionStatus { conUnknown, sccDisconnected, conLoggedIn, conAttachingUninitialized }

    public enum SkypeAPIAttachmentStatus
    {
        apiAttachUnknown = -1,
        apiAttachSuccess = 0,
        apiAttachPendingAuthorization = 1,
        apiAttachRefused = 2,
        apiAttachNotAvailable = 3,
        apiAttachAvailable = 0x8001
    }

    /// <summary>Asking a user for authorization (budNotAuthorized) leaves them pending (bsPendingAuthorization).</summary>
    public enum SkypeBuddyStatus
    {
        bsDeletedFriend = 1,
        bsPendingAuthorization = 2,
        budNotAuthorized = 2
    }

    public enum SkypeMessageType { smsIncoming = 1 }

    public enum SkypeChatMessageStatus { smsMessageStatusReceived = 2, cmsRead = 3 }

    public interface IAccess
    {
        void SendCommand(string command);
    }

    public interface IMessage
    {
        SkypeMessageType Type { get; }
    }

    public class Profile
    {
        private readonly Dictionary<int, string> avatarFiles = new Dictionary<int, string>();

        public Profile()
        {
            MoodText = string.Empty;
            FullName = string.Empty;
        }

        public string MoodText { get; set; }
        public string FullName { get; internal set; }

        /// <summary>The accessor form of the indexed AvatarFileName property, as the callers write it.</summary>
        public void set_AvatarFileName(int index, string fileName)
        {
            avatarFiles[index] = fileName;
        }
    }

    public class User
    {
        internal User(string handle)
        {
            Handle = handle;
            DisplayName = FullName = MoodText = Country = City = string.Empty;
        }

        public string Handle { get; private set; }
        public SkypeOnlineStatus OnlineStatus { get; internal set; }
        /// <summary>The same flag as IsBlocked.</summary>
        public bool Blocked { get { return IsBlocked; } }
        public bool IsBlocked { get; set; }
        public bool IsAuthorized { get; set; }
        public SkypeBuddyStatus BuddyStatus { get; set; }
        public string DisplayName { get; set; }
        public string FullName { get; internal set; }
        public string MoodText { get; internal set; }
        public string Country { get; internal set; }
        public string City { get; internal set; }
    }

    public class UserCollection : IEnumerable<User>
    {
        private readonly List<User> users;

        internal UserCollection(List<User> users)
        {
            this.users = users;
        }

        public int Count { get { return users.Count; } }

        public IEnumerator<User> GetEnumerator()
        {
            return users.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class ChatMessage
    {
        internal ChatMessage(User from, string body, SkypeChatMessageStatus status)
        {
            MessageFrom = from;
            Body = body;
            Status = status;
            Timestamp = DateTime.Now;
        }

        public DateTime Timestamp { get; private set; }
        public User MessageFrom { get; private set; }
        public SkypeChatMessageStatus Status { get; set; }
        public string Body { get; private set; }
    }

    /// <summary>Chat messages counted from 1, as the COM collection is.</summary>
    public class ChatMessageCollection
    {
        private readonly List<ChatMessage> messages;

        internal ChatMessageCollection(List<ChatMessage> messages)
        {
            this.messages = messages;
        }

        public int Count { get { return messages.Count; } }

        public ChatMessage this[int index] { get { return messages[index - 1]; } }
    }

    public delegate void _IAccessEvents_TextEventHandler(string text);
    public delegate void _IAccessEvents_MessageReceivedEventHandler(IMessage message);
    public delegate void _IAccessEvents_ConnectionStatusChangedEventHandler(SkypeConnectionStatus status);
    public delegate void _IAccessEvents_APIStatusChangedEventHandler(SkypeAPIAttachmentStatus status);
    public delegate void _IAccessEvents_UserStatusChangedEventHandler(SkypeOnlineStatus status);
    public delegate void _IAccessEvents_ChatMessageEventHandler(ChatMessage message);
    public delegate void _IAccessEvents_OnlineStatusChangedEventHandler(User user, SkypeOnlineStatus status);

    /// <summary>
    /// The link to the Skype client. It holds the users it has been told about; until it is
    /// attached to a client it has no own handle and reports itself disconnected.
    /// </summary>
    public class Access : IAccess
    {
        private readonly Dictionary<string, User> users = new Dictionary<string, User>(StringComparer.OrdinalIgnoreCase);
        private readonly List<ChatMessage> missedMessages = new List<ChatMessage>();
        private readonly List<User> waitingForAuthorization = new List<User>();
        private readonly Profile profile = new Profile();
        private SkypeOnlineStatus currentUserStatus = SkypeOnlineStatus.olOffline;

        /// <summary>A command sent to the client.</summary>
        public event _IAccessEvents_TextEventHandler Command;
        /// <summary>A raw notification from the client.</summary>
        public event _IAccessEvents_TextEventHandler Result;
        public event _IAccessEvents_MessageReceivedEventHandler MessageReceived;
        public event _IAccessEvents_ConnectionStatusChangedEventHandler ConnectionStatusChanged;
        public event _IAccessEvents_APIStatusChangedEventHandler APIStatusChanged;
        public event _IAccessEvents_UserStatusChangedEventHandler UserStatusChanged;
        /// <summary>A contact's presence changed.</summary>
        public event _IAccessEvents_OnlineStatusChangedEventHandler OnlineStatusChanged;
        public event _IAccessEvents_ChatMessageEventHandler ChatMessageReceived;
        public event _IAccessEvents_ChatMessageEventHandler ChatMessageSent;

        public Access()
        {
            ConnectionStatus = SkypeConnectionStatus.sccDisconnected;
        }

        public string CurrentUserHandle { get; private set; }
        public SkypeConnectionStatus ConnectionStatus { get; private set; }
        public Profile Profile { get { return profile; } }

        public SkypeOnlineStatus CurrentUserStatus
        {
            get { return currentUserStatus; }
            set
            {
                currentUserStatus = value;
                if (UserStatusChanged != null) UserStatusChanged(value);
            }
        }

        /// <summary>Asks to attach to the client; with no client running the answer is "not available".</summary>
        public void Connect()
        {
            if (APIStatusChanged != null) APIStatusChanged(SkypeAPIAttachmentStatus.apiAttachNotAvailable);
        }

        public void SendCommand(string command)
        {
            if (Command != null) Command(command);
        }

        /// <summary>The user with this handle; one not met before is made.</summary>
        public User GetUser(string handle)
        {
            User user;
            if (!users.TryGetValue(handle, out user))
            {
                user = new User(handle);
                users.Add(handle, user);
            }
            return user;
        }

        /// <summary>Users added to the list, authorized or still pending.</summary>
        public UserCollection GetFriendList()
        {
            List<User> friends = new List<User>();
            foreach (User user in users.Values)
                if (user.BuddyStatus >= SkypeBuddyStatus.bsPendingAuthorization) friends.Add(user);
            return new UserCollection(friends);
        }

        public ChatMessageCollection GetMissedChatMessageList()
        {
            return new ChatMessageCollection(new List<ChatMessage>(missedMessages));
        }

        public UserCollection GetUsersWaitingForAuthorization()
        {
            return new UserCollection(new List<User>(waitingForAuthorization));
        }

        /// <summary>Known users whose handle or full name contains the text, ignoring case.</summary>
        public UserCollection SearchForUser(string text)
        {
            List<User> found = new List<User>();
            foreach (User user in users.Values)
                if (user.Handle.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0 || user.FullName.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0)
                    found.Add(user);
            return new UserCollection(found);
        }

        public ChatMessage SendMessageA(string handle, string text)
        {
            ChatMessage message = new ChatMessage(CurrentUserHandle == null ? null : GetUser(CurrentUserHandle), text, SkypeChatMessageStatus.cmsRead);
            if (ChatMessageSent != null) ChatMessageSent(message);
            return message;
        }
    }
}
