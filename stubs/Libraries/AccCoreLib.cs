// Stand-in for AccCoreLib, AOL's AIM SDK (AccCore COM library): the session, interfaces and enums the program uses, working through the stand-in server's line protocol (StandIn.LineClient, network "aim").
using System;
using System.Collections.Generic;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using StandIn;

namespace AccCoreLib
{
    /// <summary>Every error is below ACCRESULT_SUCCESS.</summary>
    public enum AccResult
    {
        ACCERR_TRANSLATOR_RECVIMJOINFAILURE = -7,
        ACCERR_TRANSLATOR_UNABLETOCONNECT = -6,
        ACCERR_TRANSLATOR_IMDOWNEDCHECKEDOUT = -5,
        ACCERR_TRANSLATOR_TRANSLATORERROR = -4,
        ACCERR_TRANSLATOR_SIGNINREJECTED = -3,
        ACCERR_NOTSIGNEDIN = -2,
        ACCRESULT_FAILURE = -1,
        ACCRESULT_SUCCESS = 0
    }

    /// <summary>The blocked flag has three spellings in the callers: the two names here and (AccUserProp)5.</summary>
    public enum AccUserProp
    {
        ACCUSER_PROP_STATE = 1,
        ACCUSER_PROP_PROFILE = 2,
        ACCUSER_PROP_BARTICON = 3,
        ACCUSER_PROP_BLOCKED = 5,
        UserProp_IsBlocked = 5
    }

    /// <summary>Offline is below online, and away is at or above online.</summary>
    public enum AccUserState { ACCUSERSTATE_OFFLINE = 0, ACCUSERSTATE_ONLINE = 1, ACCUSERSTATE_AWAY = 2 }
    public enum AccSessionState { ACCSTATE_OFFLINE = 0, ACCSTATE_ONLINE = 10 }
    public enum AccSessionProp { ACCSESSION_PROP_CONTACTLISTBART, ACCSESSION_PROP_PRIVACY, ACCSESSION_PROP_AWAYMESSAGE, ACCSESSION_PROP_BARTICON }
    public enum AccBartItemProp { ACCBARTITEM_PROP_TYPE, ACCBARTITEM_PROP_DATA, ACCBARTITEM_PROP_FILE_NAME }
    public enum AccBartItemType { ACCBARTITEMTYPE_BARTTYPE_BUDDYICON = 1 }
    public enum AccAlertType { ACCALERT_MAIL_STATUS = 1 }
    public enum AccImSessionType { ACCIMSESSTYPE_NORMALIM }
    public enum AccImInputState { ACCIMINPUTSTATE_EMPTY, ACCIMINPUTSTATE_ACTIVE, ACCIMINPUTSTATE_DONE }
    public enum AccSecondarySessionServiceId { ACCSESSSID_IM = 1 }
    public enum AccSecondarySessionState { ACCSESSST_RAWPENDING = 1 }
    public enum AccBuddyListProp { }

    public interface IAccSession { }

    /// <summary>The other side of an IM.</summary>
    public interface IAccParticipant
    {
        string Name { get; }
    }

    public interface IAccUser
    {
        string Name { get; }
        object get_Property(AccUserProp property);
        void set_Property(AccUserProp property, object value);
        /// <summary>Returns the transaction id that OnUserRequestPropertyResult carries.</summary>
        int RequestProperty(AccUserProp property);
    }

    public interface IAccGroup
    {
        string Name { get; }
        int BuddyCount { get; }
        IAccUser GetBuddyByIndex(int index);
        IAccUser InsertBuddy(string name, int position);
        void RemoveBuddy(int index);
    }

    public interface IAccBuddyList
    {
        int GroupCount { get; }
        IAccGroup GetGroupByIndex(int index);
        /// <summary>Throws when no group holds the name.</summary>
        IAccUser GetBuddyByName(string name);
        /// <summary>A position of -1 (or past the end) appends.</summary>
        IAccGroup InsertGroup(string name, int position);
    }

    public interface IAccIm
    {
        string Text { get; }
    }

    public interface IAccImSession
    {
        AccSecondarySessionServiceId ServiceId { get; }
        AccImInputState InputState { get; set; }
        void SendIm(IAccIm im);
    }

    public interface IAccAlert
    {
        AccAlertType type { get; }
        object get_Property(int property);
    }

    public interface IAccBartItem
    {
        object get_Property(AccBartItemProp property);
        int RequestProperty(AccBartItemProp property);
    }

    public interface IAccSecondarySession
    {
        void Accept();
    }

    /// <summary>Preference store the SDK reads and writes through.</summary>
    public interface IAccPreferencesHook
    {
        object GetChildSpecifiers(string specifier);
        object GetDefaultValue(string specifier);
        object GetValue(string specifier);
        void Reset(string specifier);
        void SetValue(string specifier, object value);
    }

    public delegate void DAccEvents_OnStateChangeEventHandler(AccSession session, AccSessionState state, AccResult hr);
    public delegate void DAccEvents_OnUserChangeEventHandler(AccSession session, IAccUser oldUser, IAccUser newUser, AccUserProp property, AccResult hr);
    public delegate void DAccEvents_OnSessionChangeEventHandler(AccSession session, AccSessionProp property);
    public delegate void DAccEvents_ImEventHandler(AccSession session, IAccImSession imSession, IAccParticipant participant, IAccIm im);
    public delegate void DAccEvents_OnInputStateChangeEventHandler(AccSession session, IAccImSession imSession, string userName, AccImInputState state);
    public delegate void DAccEvents_OnAlertReceivedEventHandler(AccSession session, IAccAlert alert);
    public delegate void DAccEvents_OnBuddyListChangeEventHandler(AccSession session, IAccBuddyList buddyList, AccBuddyListProp property);
    public delegate void DAccEvents_OnBuddyAddedEventHandler(AccSession session, IAccGroup group, IAccUser user, int position, AccResult hr);
    public delegate void DAccEvents_OnBuddyRemovedEventHandler(AccSession session, IAccGroup group, IAccUser user, AccResult hr);
    public delegate void DAccEvents_OnImSendResultEventHandler(AccSession session, IAccImSession imSession, IAccParticipant participant, IAccIm im, AccResult hr);
    public delegate void DAccEvents_OnUserRequestPropertyResultEventHandler(AccSession session, IAccUser user, AccUserProp property, int transId, AccResult hr, object value);
    public delegate void DAccEvents_OnBartItemRequestPropertyResultEventHandler(AccSession session, IAccBartItem item, AccBartItemProp property, int transId, AccResult hr, object value);
    public delegate void DAccEvents_OnSecondarySessionEventHandler(AccSession session, IAccSecondarySession secondarySession, int value);
    public delegate void DAccEvents_OnSecondarySessionStateChangeEventHandler(AccSession session, IAccSecondarySession secondarySession, AccSecondarySessionState state, AccResult hr);

    /// <summary>
    /// One AIM session. The events pass the session first as AccSession, so handlers declared
    /// with AccSession or with IAccSession both bind. As with the COM object, events are raised
    /// on the thread that created the session (through a hidden window of that thread, whose
    /// messages it must pump), after the call that caused them has returned; an exception a
    /// handler throws stays in that handler's event.
    /// SignOn reads the server from the preferences "aimcc.connect.host.address" and
    /// "aimcc.connect.host.port" of PrefsHook.
    /// </summary>
    public class AccSession : IAccSession
    {
        private readonly Dictionary<AccSessionProp, object> properties = new Dictionary<AccSessionProp, object>();
        private readonly Dictionary<string, User> users = new Dictionary<string, User>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<User, int> iconRequests = new Dictionary<User, int>();
        private readonly BuddyListImpl buddyList;
        /// <summary>The hidden window of each thread that creates sessions.</summary>
        [ThreadStatic]
        private static Control threadInvoker;
        private readonly Control invoker;
        private LineClient client;
        private bool listDone;
        private int lastTransId;

        public event DAccEvents_OnStateChangeEventHandler OnStateChange;
        public event DAccEvents_OnUserChangeEventHandler OnUserChange;
        public event DAccEvents_OnSessionChangeEventHandler OnSessionChange;
        public event DAccEvents_ImEventHandler BeforeImSend;
        public event DAccEvents_ImEventHandler BeforeImReceived;
        public event DAccEvents_OnInputStateChangeEventHandler OnInputStateChange;
        public event DAccEvents_OnAlertReceivedEventHandler OnAlertReceived;
        public event DAccEvents_OnBuddyListChangeEventHandler OnBuddyListChange;
        public event DAccEvents_OnBuddyAddedEventHandler OnBuddyAdded;
        public event DAccEvents_OnBuddyRemovedEventHandler OnBuddyRemoved;
        public event DAccEvents_OnImSendResultEventHandler OnImSendResult;
        public event DAccEvents_OnUserRequestPropertyResultEventHandler OnUserRequestPropertyResult;
        public event DAccEvents_OnBartItemRequestPropertyResultEventHandler OnBartItemRequestPropertyResult;
        public event DAccEvents_OnSecondarySessionEventHandler OnNewSecondarySession;
        public event DAccEvents_OnSecondarySessionEventHandler OnSecondarySessionChange;
        public event DAccEvents_OnSecondarySessionStateChangeEventHandler OnSecondarySessionStateChange;

        public AccSession()
        {
            buddyList = new BuddyListImpl(this);
            if (threadInvoker == null)
            {
                threadInvoker = new Control();
                threadInvoker.CreateControl();
            }
            invoker = threadInvoker;
        }

        public IAccBuddyList BuddyList { get { return buddyList; } }

        /// <summary>Where the session keeps its preferences.</summary>
        public IAccPreferencesHook PrefsHook { get; set; }

        /// <summary>The screen name SignOn signs in.</summary>
        public string Identity { get; set; }

        /// <summary>
        /// Starts signing Identity on. OnStateChange tells the outcome: ACCSTATE_ONLINE once the
        /// buddy list is in, or ACCSTATE_OFFLINE with the error (SIGNINREJECTED for a wrong
        /// password, FAILURE for an unknown screen name, UNABLETOCONNECT when no server answers).
        /// </summary>
        public void SignOn(string password)
        {
            string host = Convert.ToString(PrefsHook.GetValue("aimcc.connect.host.address"));
            int port = Convert.ToInt32(PrefsHook.GetValue("aimcc.connect.host.port"));
            string name = Identity;
            LineClient c = new LineClient();
            client = c;
            listDone = false;
            c.Received += (cmd, f) => Post(() => Receive(c, cmd, f));
            c.Closed += () => Post(() => Offline(c, AccResult.ACCRESULT_SUCCESS));
            new Thread(() =>
            {
                AccResult hr = AccResult.ACCRESULT_SUCCESS;
                try
                {
                    c.Connect(host, port);
                    if (!c.SignIn("aim", name, password))
                        hr = c.RefusedReason == "wrong password" ? AccResult.ACCERR_TRANSLATOR_SIGNINREJECTED
                            : c.RefusedReason == "unknown user" ? AccResult.ACCRESULT_FAILURE : AccResult.ACCERR_TRANSLATOR_UNABLETOCONNECT;
                }
                catch (SocketException)
                {
                    hr = AccResult.ACCERR_TRANSLATOR_UNABLETOCONNECT;
                }
                if (hr != AccResult.ACCRESULT_SUCCESS)
                    Post(() => Offline(c, hr));
            }) { IsBackground = true }.Start();
        }

        /// <summary>Signs off; no event follows.</summary>
        public void SignOff()
        {
            LineClient c = client;
            client = null;
            if (c != null)
                c.SignOut();
        }

        public object get_Property(AccSessionProp property)
        {
            object value;
            return properties.TryGetValue(property, out value) ? value : null;
        }

        /// <summary>
        /// PRIVACY "true" makes the user invisible; otherwise an AWAYMESSAGE makes him away with it,
        /// and none makes him available. BARTICON takes the bytes of the own buddy icon.
        /// </summary>
        public void set_Property(AccSessionProp property, object value)
        {
            properties[property] = value;
            if (client != null)
            {
                if (property == AccSessionProp.ACCSESSION_PROP_BARTICON)
                    client.SetAvatar((byte[])value);
                else if (property == AccSessionProp.ACCSESSION_PROP_PRIVACY || property == AccSessionProp.ACCSESSION_PROP_AWAYMESSAGE)
                {
                    string away = get_Property(AccSessionProp.ACCSESSION_PROP_AWAYMESSAGE) as string;
                    if (string.Equals(Convert.ToString(get_Property(AccSessionProp.ACCSESSION_PROP_PRIVACY)), "true", StringComparison.OrdinalIgnoreCase))
                        client.SetStatus("invisible", "");
                    else
                        client.SetStatus(away == null ? "online" : "away", away ?? "");
                }
            }
            Post(() => { if (OnSessionChange != null) OnSessionChange(this, property); });
        }

        public IAccImSession CreateImSession(string name, AccImSessionType type)
        {
            return new ImSession(this, name);
        }

        public IAccIm CreateIm(string text, object mimeType)
        {
            return new Im(text);
        }

        private void Post(Action action)
        {
            invoker.BeginInvoke(new MethodInvoker(() => Raise(action)));
        }

        private static void Raise(Action action)
        {
            try
            {
                action();
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("AccCoreLib: an event handler failed: " + e);
            }
        }

        private User GetUser(string name)
        {
            User user;
            if (!users.TryGetValue(name, out user))
                users[name] = user = new User(this, name);
            return user;
        }

        private void Offline(LineClient c, AccResult hr)
        {
            if (client != c)
                return;
            client = null;
            c.Close();
            if (OnStateChange != null) OnStateChange(this, AccSessionState.ACCSTATE_OFFLINE, hr);
        }

        /// <summary>One line from the server, on the session's thread.</summary>
        private void Receive(LineClient c, string command, string[] f)
        {
            if (client != c)
                return;
            User user = command == "CONTACT" || command == "BLOCKED" || command == "PRESENCE" || command == "MSG" || command == "TYPING" || command == "AVATAR" ? GetUser(f[0]) : null;
            switch (command)
            {
                case "GROUP":
                    buddyList.Find(f[0], true);
                    break;
                case "CONTACT":
                    user.Blocked = f[5] == "1";
                    user.Presence(f[3], f[4]);
                    Group group = buddyList.Find(f[1], true);
                    if (!group.Buddies.Contains(user))
                        group.Buddies.Add(user);
                    if (listDone)
                    {
                        if (OnBuddyAdded != null) OnBuddyAdded(this, group, user, group.Buddies.IndexOf(user), AccResult.ACCRESULT_SUCCESS);
                        user.Show();
                    }
                    break;
                case "BLOCKED":
                    user.Blocked = true;
                    break;
                case "LISTEND":
                    listDone = true;
                    if (OnStateChange != null) OnStateChange(this, AccSessionState.ACCSTATE_ONLINE, AccResult.ACCRESULT_SUCCESS);
                    foreach (User buddy in new List<User>(users.Values))
                        buddy.Show();
                    break;
                case "MAIL":
                    if (OnAlertReceived != null) OnAlertReceived(this, new MailAlert(int.Parse(f[0])));
                    break;
                case "PRESENCE":
                    user.Presence(f[1], f[2]);
                    user.Show();
                    break;
                case "MSG":
                    if (BeforeImReceived != null) BeforeImReceived(this, new ImSession(this, user.Name), user, new Im(f[1]));
                    break;
                case "TYPING":
                    if (OnInputStateChange != null)
                        OnInputStateChange(this, new ImSession(this, user.Name), user.Name, f[1] == "1" ? AccImInputState.ACCIMINPUTSTATE_ACTIVE : AccImInputState.ACCIMINPUTSTATE_EMPTY);
                    break;
                case "AVATAR":
                    User old = user.Copy();
                    user.Icon = new BartItem(this, Convert.FromBase64String(f[1]));
                    int transId;
                    if (iconRequests.TryGetValue(user, out transId))
                    {
                        iconRequests.Remove(user);
                        RaiseUserProperty(user, AccUserProp.ACCUSER_PROP_BARTICON, transId, user.Icon);
                    }
                    else if (OnUserChange != null)
                        OnUserChange(this, old, user, AccUserProp.ACCUSER_PROP_BARTICON, AccResult.ACCRESULT_SUCCESS);
                    break;
                case "ERR":
                    // A buddy the server does not know leaves the list again, with the failure.
                    if (f[0] == "ADD" && f.Length > 1)
                        foreach (Group g in buddyList.Groups)
                        {
                            User failed = g.Buddies.Find(b => string.Equals(b.Name, f[1], StringComparison.OrdinalIgnoreCase));
                            if (failed == null)
                                continue;
                            g.Buddies.Remove(failed);
                            if (OnBuddyRemoved != null) OnBuddyRemoved(this, g, failed, AccResult.ACCRESULT_FAILURE);
                        }
                    break;
            }
        }

        private void RaiseUserProperty(User user, AccUserProp property, int transId, object value)
        {
            if (OnUserRequestPropertyResult != null) OnUserRequestPropertyResult(this, user, property, transId, AccResult.ACCRESULT_SUCCESS, value);
        }

        private class User : IAccUser, IAccParticipant
        {
            private readonly AccSession session;
            /// <summary>What the server last said: state and status text.</summary>
            private AccUserState serverState;
            private string text = "";
            /// <summary>What the program has been told.</summary>
            private AccUserState state;
            private string shownText = "";
            public bool Blocked;
            public BartItem Icon;

            public User(AccSession session, string name)
            {
                this.session = session;
                Name = name;
            }

            public string Name { get; private set; }

            public User Copy()
            {
                return (User)MemberwiseClone();
            }

            public void Presence(string status, string statusText)
            {
                serverState = status == "offline" ? AccUserState.ACCUSERSTATE_OFFLINE : status == "online" ? AccUserState.ACCUSERSTATE_ONLINE : AccUserState.ACCUSERSTATE_AWAY;
                text = statusText ?? "";
            }

            /// <summary>Tells the program of a change of state or status text; a blocked user shows offline.</summary>
            public void Show()
            {
                AccUserState now = Blocked ? AccUserState.ACCUSERSTATE_OFFLINE : serverState;
                if (!session.listDone || (now == state && text == shownText))
                    return;
                User old = Copy();
                AccUserProp property = now == state ? AccUserProp.ACCUSER_PROP_PROFILE : AccUserProp.ACCUSER_PROP_STATE;
                state = now;
                shownText = text;
                if (session.OnUserChange != null) session.OnUserChange(session, old, this, property, AccResult.ACCRESULT_SUCCESS);
            }

            public object get_Property(AccUserProp property)
            {
                switch (property)
                {
                    case AccUserProp.ACCUSER_PROP_STATE: return state;
                    case AccUserProp.ACCUSER_PROP_BLOCKED: return Blocked;
                    case AccUserProp.ACCUSER_PROP_BARTICON: return Icon;
                    case AccUserProp.ACCUSER_PROP_PROFILE: return new Im(shownText);
                }
                return null;
            }

            /// <summary>Only BLOCKED can be set: the server blocks or unblocks the user.</summary>
            public void set_Property(AccUserProp property, object value)
            {
                if (property != AccUserProp.ACCUSER_PROP_BLOCKED)
                    throw new COMException("Read-only property", unchecked((int)0x80004005));
                Blocked = (bool)value;
                if (session.client != null)
                    session.client.Block(Name, Blocked);
                session.Post(Show);
            }

            /// <summary>The PROFILE of a user is the status text he shows (his away message).</summary>
            public int RequestProperty(AccUserProp property)
            {
                int transId = ++session.lastTransId;
                if (property == AccUserProp.ACCUSER_PROP_BARTICON && Icon == null && session.client != null)
                {
                    session.iconRequests[this] = transId;
                    session.client.RequestAvatar(Name);
                }
                else
                {
                    object value = get_Property(property);
                    session.Post(() => session.RaiseUserProperty(this, property, transId, value));
                }
                return transId;
            }
        }

        private class Group : IAccGroup
        {
            private readonly AccSession session;
            public readonly List<User> Buddies = new List<User>();

            public Group(AccSession session, string name)
            {
                this.session = session;
                Name = name;
            }

            public string Name { get; private set; }
            public int BuddyCount { get { return Buddies.Count; } }

            public IAccUser GetBuddyByIndex(int index)
            {
                return Buddies[index];
            }

            /// <summary>The buddy is in the list at once; OnBuddyAdded follows when the server has added him.</summary>
            public IAccUser InsertBuddy(string name, int position)
            {
                User user = session.GetUser(name);
                if (!Buddies.Contains(user))
                    Buddies.Insert(position < 0 || position > Buddies.Count ? Buddies.Count : position, user);
                if (session.client != null)
                    session.client.Add(name, Name, "");
                return user;
            }

            public void RemoveBuddy(int index)
            {
                User user = Buddies[index];
                Buddies.RemoveAt(index);
                if (session.client != null)
                    session.client.Remove(user.Name);
                session.Post(() => { if (session.OnBuddyRemoved != null) session.OnBuddyRemoved(session, this, user, AccResult.ACCRESULT_SUCCESS); });
            }
        }

        private class BuddyListImpl : IAccBuddyList
        {
            private readonly AccSession session;
            public readonly List<Group> Groups = new List<Group>();

            public BuddyListImpl(AccSession session)
            {
                this.session = session;
            }

            public int GroupCount { get { return Groups.Count; } }

            public IAccGroup GetGroupByIndex(int index)
            {
                return Groups[index];
            }

            public Group Find(string name, bool add)
            {
                Group group = Groups.Find(g => string.Equals(g.Name, name, StringComparison.OrdinalIgnoreCase));
                if (group == null && add)
                    Groups.Add(group = new Group(session, name));
                return group;
            }

            public IAccUser GetBuddyByName(string name)
            {
                foreach (Group group in Groups)
                {
                    User user = group.Buddies.Find(b => string.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase));
                    if (user != null) return user;
                }
                throw new COMException("No buddy named " + name, unchecked((int)0x80004005));
            }

            public IAccGroup InsertGroup(string name, int position)
            {
                Group group = Find(name, false);
                if (group == null)
                {
                    group = new Group(session, name);
                    Groups.Insert(position < 0 || position > Groups.Count ? Groups.Count : position, group);
                    if (session.client != null)
                        session.client.Send("ADDGROUP", name);
                }
                return group;
            }
        }

        private class Im : IAccIm
        {
            public Im(string text)
            {
                Text = text;
            }

            public string Text { get; private set; }
        }

        private class MailAlert : IAccAlert
        {
            private readonly int unread;

            public MailAlert(int unread)
            {
                this.unread = unread;
            }

            public AccAlertType type { get { return AccAlertType.ACCALERT_MAIL_STATUS; } }

            /// <summary>1001 is the number of unread mails.</summary>
            public object get_Property(int property)
            {
                return property == 1001 ? (object)unread : null;
            }
        }

        private class BartItem : IAccBartItem
        {
            private readonly AccSession session;
            private readonly byte[] data;

            public BartItem(AccSession session, byte[] data)
            {
                this.session = session;
                this.data = data;
            }

            public object get_Property(AccBartItemProp property)
            {
                switch (property)
                {
                    case AccBartItemProp.ACCBARTITEM_PROP_TYPE: return AccBartItemType.ACCBARTITEMTYPE_BARTTYPE_BUDDYICON;
                    case AccBartItemProp.ACCBARTITEM_PROP_DATA: return data;
                }
                return null;
            }

            public int RequestProperty(AccBartItemProp property)
            {
                int transId = ++session.lastTransId;
                object value = get_Property(property);
                session.Post(() => { if (session.OnBartItemRequestPropertyResult != null) session.OnBartItemRequestPropertyResult(session, this, property, transId, AccResult.ACCRESULT_SUCCESS, value); });
                return transId;
            }
        }

        private class ImSession : IAccImSession
        {
            private readonly AccSession session;
            private readonly string name;
            private AccImInputState inputState;

            public ImSession(AccSession session, string name)
            {
                this.session = session;
                this.name = name;
            }

            public AccSecondarySessionServiceId ServiceId { get { return AccSecondarySessionServiceId.ACCSESSSID_IM; } }

            /// <summary>Any state but EMPTY tells the other side that text is being entered.</summary>
            public AccImInputState InputState
            {
                get { return inputState; }
                set
                {
                    inputState = value;
                    if (session.client != null)
                        session.client.Typing(name, value != AccImInputState.ACCIMINPUTSTATE_EMPTY);
                }
            }

            public void SendIm(IAccIm im)
            {
                User user = session.GetUser(name);
                if (session.BeforeImSend != null) session.BeforeImSend(session, this, user, im);
                AccResult hr = session.client != null ? AccResult.ACCRESULT_SUCCESS : AccResult.ACCERR_NOTSIGNEDIN;
                if (session.client != null)
                    session.client.Message(name, im.Text);
                session.Post(() => { if (session.OnImSendResult != null) session.OnImSendResult(session, this, user, im, hr); });
            }
        }
    }
}
