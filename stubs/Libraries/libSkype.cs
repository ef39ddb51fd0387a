// Stand-in for libSkype (the Skype client API library, its Access object) and for the Skype desktop client it attaches to: the client signs in to the stand-in server's line protocol (network "skype") with what is typed into its login window.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using GARVAVIK.BaseModule;
using Microsoft.Win32;
using StandIn;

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

    /// <summary>Asking a user for authorization (budNotAuthorized) leaves them pending (bsPendingAuthorization) until they accept (bsFriend).</summary>
    public enum SkypeBuddyStatus
    {
        bsNeverBeenFriend = 0,
        bsDeletedFriend = 1,
        bsPendingAuthorization = 2,
        budNotAuthorized = 2,
        bsFriend = 3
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

    /// <summary>Tells that something came in for the user (a contact request).</summary>
    internal class IncomingMessage : IMessage
    {
        public SkypeMessageType Type { get { return SkypeMessageType.smsIncoming; } }
    }

    /// <summary>The signed-in user's own profile.</summary>
    public class Profile
    {
        private readonly Client client;

        internal Profile(Client client)
        {
            this.client = client;
        }

        /// <summary>Shown to the contacts beside the status.</summary>
        public string MoodText
        {
            get { return client.Mood; }
            set { client.SetMood(value ?? ""); }
        }

        public string FullName { get { return client.Nick; } }

        /// <summary>The accessor form of the indexed AvatarFileName property, as the callers write it: the picture becomes the user's avatar.</summary>
        public void set_AvatarFileName(int index, string fileName)
        {
            client.SetAvatar(fileName);
        }
    }

    public class User
    {
        private readonly Client client;
        internal bool blocked, authorized;
        internal SkypeBuddyStatus buddyStatus;
        internal string displayName = "";

        internal User(Client client, string handle)
        {
            this.client = client;
            Handle = handle;
            FullName = MoodText = Country = City = string.Empty;
        }

        public string Handle { get; private set; }
        public SkypeOnlineStatus OnlineStatus { get; internal set; }
        /// <summary>A blocked user does not see the signed-in user and cannot write to him.</summary>
        public bool Blocked { get { return blocked; } }

        /// <summary>Blocks (true) or unblocks (false) the user.</summary>
        public bool IsBlocked
        {
            set
            {
                blocked = value;
                client.Line.Block(Handle, value);
                client.Report(this);
            }
        }

        /// <summary>Set on a user who asks for authorization, it accepts (true) or refuses (false) him.</summary>
        public bool IsAuthorized
        {
            get { return authorized; }
            set { client.Authorize(this, value); }
        }

        /// <summary>budNotAuthorized adds the user to the list and asks him for authorization; bsDeletedFriend removes him.</summary>
        public SkypeBuddyStatus BuddyStatus
        {
            get { return buddyStatus; }
            set
            {
                if (value == SkypeBuddyStatus.budNotAuthorized)
                    client.Line.Add(Handle, Client.Group, "Please add me to your contacts.");
                else if (value == SkypeBuddyStatus.bsDeletedFriend)
                    client.Line.Remove(Handle);
                buddyStatus = value;
            }
        }

        /// <summary>The name the signed-in user gives this contact.</summary>
        public string DisplayName
        {
            get { return displayName; }
            set
            {
                displayName = value ?? "";
                client.Line.Rename(Handle, displayName);
            }
        }

        /// <summary>The user's own name.</summary>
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

    /// <summary>Chat messages, the newest first, counted from 1.</summary>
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

    /// <summary>
    /// The link to the Skype client of this machine. Connect starts the client when it is not
    /// running and attaches to it; the events come on the thread that called Connect.
    /// </summary>
    public class Access : IAccess
    {
        private readonly Client client = Client.Instance;

        /// <summary>A command sent to the client.</summary>
        public event _IAccessEvents_TextEventHandler Command;
        /// <summary>A raw notification from the client.</summary>
        public event _IAccessEvents_TextEventHandler Result;
        public event _IAccessEvents_MessageReceivedEventHandler MessageReceived;
        public event _IAccessEvents_ConnectionStatusChangedEventHandler ConnectionStatusChanged;
        public event _IAccessEvents_APIStatusChangedEventHandler APIStatusChanged;
        public event _IAccessEvents_UserStatusChangedEventHandler UserStatusChanged;
        /// <summary>A chat message came in (status smsMessageStatusReceived).</summary>
        public event _IAccessEvents_ChatMessageEventHandler ChatMessageReceived;

        public string CurrentUserHandle { get { return client.SignedIn ? client.Handle : null; } }

        public SkypeConnectionStatus ConnectionStatus
        {
            get { return client.SignedIn ? SkypeConnectionStatus.conLoggedIn : SkypeConnectionStatus.sccDisconnected; }
        }

        public Profile Profile { get { return client.Profile; } }

        public SkypeOnlineStatus CurrentUserStatus
        {
            get { return client.Status; }
            set { client.SetStatus(value); }
        }

        /// <summary>Attached at once to a signed-in client; otherwise "not available" until the user signs in to it.</summary>
        public void Connect()
        {
            client.Attach(this);
        }

        public void SendCommand(string command)
        {
            if (Command != null) Command(command);
            client.Command(command);
        }

        /// <summary>The user with this handle; one not met before is made.</summary>
        public User GetUser(string handle)
        {
            return client.GetUser(handle);
        }

        /// <summary>The users in the contact list, authorized or still pending.</summary>
        public UserCollection GetFriendList()
        {
            return new UserCollection(client.Users.FindAll(u => u.buddyStatus >= SkypeBuddyStatus.bsPendingAuthorization));
        }

        /// <summary>The messages that came in and are not read yet, the newest first.</summary>
        public ChatMessageCollection GetMissedChatMessageList()
        {
            client.Missed.RemoveAll(m => m.Status == SkypeChatMessageStatus.cmsRead);
            return new ChatMessageCollection(new List<ChatMessage>(client.Missed));
        }

        public UserCollection GetUsersWaitingForAuthorization()
        {
            return new UserCollection(new List<User>(client.Waiting));
        }

        /// <summary>Users whose handle, name or profile contains the text; waits for the server's answer.</summary>
        public UserCollection SearchForUser(string text)
        {
            return new UserCollection(client.Search(text));
        }

        public ChatMessage SendMessageA(string handle, string text)
        {
            client.Line.Message(handle, text);
            return new ChatMessage(client.GetUser(client.Handle ?? ""), text, SkypeChatMessageStatus.cmsRead);
        }

        internal void Raise(string result) { if (Result != null) Result(result); }
        internal void Raise(IMessage message) { if (MessageReceived != null) MessageReceived(message); }
        internal void Raise(SkypeConnectionStatus status) { if (ConnectionStatusChanged != null) ConnectionStatusChanged(status); }
        internal void Raise(SkypeAPIAttachmentStatus status) { if (APIStatusChanged != null) APIStatusChanged(status); }
        internal void Raise(SkypeOnlineStatus status) { if (UserStatusChanged != null) UserStatusChanged(status); }
        internal void Raise(ChatMessage message) { if (ChatMessageReceived != null) ChatMessageReceived(message); }
    }

    /// <summary>
    /// The stand-in Skype desktop client, one per process. Its windows (StandInWindow): the main
    /// form "tSkMainForm.UnicodeClass" (running in the tray, so never visible), and while nobody
    /// is signed in the login form, whose panel holds the user name combo box, the password box
    /// and the sign-in button; a refused sign-in shows a message window with an OK "Button". The
    /// server's address comes from the file named by HKCU (else HKLM) \Software\Skype\Phone
    /// SkypePath: "host port" (without it 127.0.0.1 5060). What the server sends is handled on
    /// the thread of the first Connect.
    /// </summary>
    internal class Client
    {
        internal static readonly Client Instance = new Client();
        internal const string Group = "Contacts";
        /// <summary>The status words sent to the server, by SkypeOnlineStatus number.</summary>
        private static readonly string[] Words = { "offline", "online", "away", "na", "dnd", "invisible", "skypeme" };

        internal readonly Profile Profile;
        internal LineClient Line = new LineClient();
        internal string Handle, Nick = "", Mood = "";
        internal SkypeOnlineStatus Status;
        internal bool SignedIn;
        internal readonly List<User> Users = new List<User>();
        internal readonly List<ChatMessage> Missed = new List<ChatMessage>();
        internal readonly List<User> Waiting = new List<User>();
        private readonly Dictionary<string, string> avatarFiles = new Dictionary<string, string>();

        private Access app;
        private bool attachPending;
        private SynchronizationContext ui;
        private StandInWindow main, login, error, userBox, passwordBox;

        /// <summary>Lines of the sign-in (list, waiting messages and requests) until the answer to a second MAIL.</summary>
        private List<string[]> signInLines;
        private int mailLines;
        private readonly ManualResetEvent listed = new ManualResetEvent(false);
        /// <summary>A request that waits for its answer (SEARCH, PROFILE): the line that ends it, and what came.</summary>
        private string awaited;
        private List<string[]> answer;
        private readonly AutoResetEvent answered = new AutoResetEvent(false);

        private Client()
        {
            Profile = new Profile(this);
        }

        internal User GetUser(string handle)
        {
            User user = Users.Find(u => string.Equals(u.Handle, handle, StringComparison.OrdinalIgnoreCase));
            if (user == null)
                Users.Add(user = new User(this, handle));
            return user;
        }

        internal void Attach(Access access)
        {
            if (main == null)
            {
                ui = SynchronizationContext.Current;
                main = new StandInWindow(null, "tSkMainForm.UnicodeClass", "Skype™", null) { Visible = false, Closing = Quit };
                ShowLogin("");
            }
            app = access;
            attachPending = !SignedIn;
            if (SignedIn)
                AttachNow();
            else
                Tell(a => a.Raise(SkypeAPIAttachmentStatus.apiAttachNotAvailable));
        }

        private void AttachNow()
        {
            attachPending = false;
            Tell(a => a.Raise(SkypeAPIAttachmentStatus.apiAttachSuccess));
            Tell(a => a.Raise("PROTOCOL 7"));
        }

        /// <summary>Raises an event of the attached Access. As with a COM event, what a handler throws stays with it.</summary>
        private void Tell(Action<Access> raise)
        {
            if (app == null)
                return;
            try
            {
                raise(app);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("libSkype event handler: " + e);
            }
        }

        private void ShowLogin(string user)
        {
            login = new StandInWindow(null, "TLoginForm.UnicodeClass", "Skype™ - Sign in", null);
            StandInWindow panel = new StandInWindow(login, "TPanel.UnicodeClass", "", null);
            userBox = new StandInWindow(panel, "TTntComboBox.UnicodeClass", user, null);
            passwordBox = new StandInWindow(panel, "TTntEdit.UnicodeClass", "", null);
            new StandInWindow(panel, "TTntButton.UnicodeClass", "Sign in", SignIn);
        }

        private void ShowError(string reason)
        {
            StandInWindow box = error = new StandInWindow(null, "TMessageForm.UnicodeClass", "Skype™ - Sign in failed: " + reason, null);
            new StandInWindow(box, "Button", "OK", box.Destroy);
        }

        /// <summary>The sign-in button: signs in with the typed user name and password.</summary>
        private void SignIn()
        {
            string host = "127.0.0.1";
            int port = 5060;
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\Skype\Phone") ?? Registry.LocalMachine.OpenSubKey(@"Software\Skype\Phone"))
            {
                object path = key == null ? null : key.GetValue("SkypePath");
                if (path != null && File.Exists(path.ToString()))
                {
                    string[] f = File.ReadAllText(path.ToString()).Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                    host = f[0];
                    port = int.Parse(f[1]);
                }
            }
            LineClient line = new LineClient();
            signInLines = new List<string[]>();
            mailLines = 0;
            listed.Reset();
            line.Received += Read;
            line.Closed += delegate { Post(() => Lost(line)); };
            string refused;
            try
            {
                line.Connect(host, port);
                refused = line.SignIn("skype", userBox.Text, passwordBox.Text) ? null : line.RefusedReason;
            }
            catch (SocketException e)
            {
                refused = e.Message;
            }
            if (refused != null)
            {
                line.Close();
                ShowError(refused);
                return;
            }
            line.Send("MAIL");
            listed.WaitOne(10000);
            List<string[]> lines;
            lock (listed)
            {
                lines = signInLines ?? new List<string[]>();
                signInLines = null;
            }
            Line = line;
            Handle = userBox.Text;
            SignedIn = true;
            Status = SkypeOnlineStatus.olOnline;
            Mood = "";
            Users.Clear();
            Missed.Clear();
            Waiting.Clear();
            login.Destroy();
            main.Text = "Skype™ - " + Handle;
            foreach (string[] l in lines)
                Receive(l, true);
            if (attachPending)
            {
                Tell(a => a.Raise(SkypeAPIAttachmentStatus.apiAttachAvailable));
                AttachNow();
            }
            Tell(a => a.Raise(SkypeConnectionStatus.conLoggedIn));
        }

        /// <summary>A line from the server, on the reader thread.</summary>
        private void Read(string command, string[] fields)
        {
            string[] l = new string[fields.Length + 1];
            l[0] = command;
            fields.CopyTo(l, 1);
            if (awaited != null && (command == "FOUND" || command == awaited || command == "ERR"))
            {
                answer.Add(l);
                if (command != "FOUND")
                    answered.Set();
                return;
            }
            lock (listed)
                if (signInLines != null)
                {
                    signInLines.Add(l);
                    if (command == "MAIL" && ++mailLines == 2)
                        listed.Set();
                    return;
                }
            Post(() => Receive(l, false));
        }

        private void Post(Action action)
        {
            if (ui != null)
                ui.Post(delegate { action(); }, null);
            else
                lock (this)
                    action();
        }

        private static string A(string[] l, int i)
        {
            return i < l.Length ? l[i] : "";
        }

        /// <summary>What the server sent; lines of the sign-in raise no events (the program reads the lists).</summary>
        private void Receive(string[] l, bool signingIn)
        {
            User u = l[0] == "LOGIN" ? null : GetUser(A(l, 1));
            switch (l[0])
            {
                case "LOGIN":
                    Nick = A(l, 2);
                    break;
                case "CONTACT":
                    u.displayName = A(l, 3);
                    u.blocked = A(l, 6) == "1";
                    if (u.buddyStatus != SkypeBuddyStatus.bsPendingAuthorization)
                        u.buddyStatus = SkypeBuddyStatus.bsFriend;
                    Presence(u, A(l, 4), A(l, 5), null, signingIn);
                    break;
                case "BLOCKED":
                    u.blocked = true;
                    break;
                case "PRESENCE":
                    Presence(u, A(l, 2), A(l, 3), A(l, 4), signingIn);
                    break;
                case "MSG":
                    ChatMessage message = new ChatMessage(u, A(l, 2), SkypeChatMessageStatus.smsMessageStatusReceived);
                    Missed.Insert(0, message);
                    if (!signingIn && Status != SkypeOnlineStatus.olOffline)
                        Tell(a => a.Raise(message));
                    break;
                case "ADDREQ":
                    if (!Waiting.Contains(u))
                        Waiting.Add(u);
                    if (!signingIn && Status != SkypeOnlineStatus.olOffline)
                        Tell(a => a.Raise(new IncomingMessage()));
                    break;
                case "ACCEPTED":
                case "DENIED":
                    u.buddyStatus = l[0] == "ACCEPTED" ? SkypeBuddyStatus.bsFriend : SkypeBuddyStatus.bsDeletedFriend;
                    Report(u);
                    break;
                case "AVATAR":
                    string file;
                    if (avatarFiles.TryGetValue(u.Handle, out file))
                    {
                        File.WriteAllBytes(file, Convert.FromBase64String(A(l, 2)));
                        Tell(a => a.Raise("USER " + u.Handle + " AVATAR 1 " + file));
                    }
                    break;
            }
        }

        /// <summary>A contact's status and mood (an offline contact keeps his last mood); told while the user is not offline.</summary>
        private void Presence(User u, string word, string text, string nick, bool quiet)
        {
            SkypeOnlineStatus status = StatusOf(word);
            bool changed = status != u.OnlineStatus;
            bool mood = status != SkypeOnlineStatus.olOffline && text != u.MoodText;
            u.OnlineStatus = status;
            if (mood)
                u.MoodText = text;
            if (!string.IsNullOrEmpty(nick))
                u.FullName = nick;
            if (quiet || Status == SkypeOnlineStatus.olOffline)
                return;
            if (changed)
                Report(u);
            if (mood)
                Tell(a => a.Raise("USER " + u.Handle + " MOOD_TEXT " + text));
        }

        private static SkypeOnlineStatus StatusOf(string word)
        {
            return (SkypeOnlineStatus)Math.Max(0, Array.IndexOf(Words, word));
        }

        /// <summary>Tells the program a contact's status (also after his block or authorization changed).</summary>
        internal void Report(User u)
        {
            Tell(a => a.Raise("USER " + u.Handle + " ONLINESTATUS " + Words[(int)u.OnlineStatus].ToUpperInvariant()));
        }

        /// <summary>The connection to the server ended without the user signing out: back to the login form.</summary>
        private void Lost(LineClient line)
        {
            if (line != Line || main == null)
                return;
            SignedIn = false;
            Line = new LineClient();
            main.Text = "Skype™";
            ShowLogin(Handle);
            Tell(a => a.Raise(SkypeConnectionStatus.conAttachingUninitialized));
        }

        /// <summary>Closing the main form quits the client.</summary>
        private void Quit()
        {
            LineClient line = Line;
            Line = new LineClient();
            SignedIn = false;
            line.SignOut();
            foreach (StandInWindow w in new[] { main, login, error })
                if (w != null)
                    w.Destroy();
            main = null;
            Tell(a => a.Raise(SkypeAPIAttachmentStatus.apiAttachNotAvailable));
            app = null;
        }

        /// <summary>The commands of the Skype API the program sends, answered as raw notifications.</summary>
        internal void Command(string text)
        {
            string[] w = text.Split(new[] { ' ' }, 6);
            if (!SignedIn)
                return;
            if (text == "GET CURRENTUSERHANDLE")
                Tell(a => a.Raise("CURRENTUSERHANDLE " + Handle));
            else if (w.Length == 3 && w[0] == "SET" && w[1] == "SILENT_MODE")
                Tell(a => a.Raise("SILENT_MODE " + w[2]));
            else if (w.Length == 6 && w[0] == "GET" && w[1] == "USER" && w[3] == "AVATAR")
            {
                // The picture is written to the file named, then told as "USER h AVATAR 1 file".
                avatarFiles[w[2]] = w[5];
                Line.RequestAvatar(w[2]);
            }
        }

        internal void SetStatus(SkypeOnlineStatus status)
        {
            Status = status;
            Line.SetStatus(Words[(int)status], Mood);
            Tell(a => a.Raise(status));
        }

        internal void SetMood(string mood)
        {
            Mood = mood;
            Line.SetStatus(Words[(int)Status], mood);
        }

        internal void SetAvatar(string fileName)
        {
            using (Image picture = Image.FromFile(fileName))
            using (MemoryStream png = new MemoryStream())
            {
                picture.Save(png, ImageFormat.Png);
                Line.SetAvatar(png.ToArray());
            }
        }

        internal void Authorize(User u, bool accept)
        {
            u.authorized = accept;
            if (Waiting.Remove(u))
                Line.Answer(u.Handle, accept, "");
        }

        internal List<User> Search(string text)
        {
            List<User> found = new List<User>();
            foreach (string[] l in Ask("SEARCHEND", "SEARCH", text))
                if (l[0] == "FOUND")
                {
                    User u = GetUser(l[1]);
                    u.FullName = A(l, 2);
                    u.OnlineStatus = StatusOf(A(l, 3));
                    found.Add(u);
                }
            foreach (User u in found)
            {
                string[] profile = Ask("PROFILE", "PROFILE", u.Handle).Find(l => l[0] == "PROFILE");
                for (int i = 3; profile != null && i + 1 < profile.Length; i += 2)
                    if (profile[i] == "Country")
                        u.Country = profile[i + 1];
                    else if (profile[i] == "City")
                        u.City = profile[i + 1];
            }
            return found;
        }

        /// <summary>Sends a request and waits (10 s at most) for the line that ends its answer.</summary>
        private List<string[]> Ask(string end, string command, string field)
        {
            lock (answered)
            {
                answer = new List<string[]>();
                awaited = end;
                Line.Send(command, field);
                if (Line.Connected)
                    answered.WaitOne(10000);
                awaited = null;
                return answer;
            }
        }
    }
}
