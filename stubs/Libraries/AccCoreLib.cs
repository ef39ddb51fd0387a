// Stand-in for AccCoreLib, AOL's AIM SDK (AccCore COM library): the session, interfaces and enums the program uses, with local state; the server work comes later.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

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
    public interface IAccParticipant { }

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

    public delegate void DAccEvents_OnUserChangeEventHandler(AccSession session, IAccUser oldUser, IAccUser newUser, AccUserProp property, AccResult hr);
    public delegate void DAccEvents_OnSessionChangeEventHandler(AccSession session, AccSessionProp property);
    public delegate void DAccEvents_ImEventHandler(AccSession session, IAccImSession imSession, IAccParticipant participant, IAccIm im);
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
    /// with AccSession or with IAccSession both bind. Changes made here are reported through
    /// the matching event at once.
    /// </summary>
    public class AccSession : IAccSession
    {
        private readonly Dictionary<AccSessionProp, object> properties = new Dictionary<AccSessionProp, object>();
        private readonly BuddyListImpl buddyList;
        private int lastTransId;

        public event DAccEvents_OnUserChangeEventHandler OnUserChange;
        public event DAccEvents_OnSessionChangeEventHandler OnSessionChange;
        public event DAccEvents_ImEventHandler BeforeImSend;
        public event DAccEvents_ImEventHandler BeforeImReceived;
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
        }

        public IAccBuddyList BuddyList { get { return buddyList; } }

        /// <summary>Where the session keeps its preferences.</summary>
        public IAccPreferencesHook PrefsHook { get; set; }

        /// <summary>Nothing is signed on while the session has no server to talk to.</summary>
        public void SignOff()
        {
        }

        public object get_Property(AccSessionProp property)
        {
            object value;
            return properties.TryGetValue(property, out value) ? value : null;
        }

        public void set_Property(AccSessionProp property, object value)
        {
            properties[property] = value;
            if (OnSessionChange != null) OnSessionChange(this, property);
        }

        public IAccImSession CreateImSession(string name, AccImSessionType type)
        {
            return new ImSession(this, name);
        }

        public IAccIm CreateIm(string text, object mimeType)
        {
            return new Im(text);
        }

        internal int NextTransId()
        {
            return ++lastTransId;
        }

        internal void RaiseBuddyAdded(IAccGroup group, IAccUser user, int position)
        {
            if (OnBuddyAdded != null) OnBuddyAdded(this, group, user, position, AccResult.ACCRESULT_SUCCESS);
        }

        internal void RaiseBuddyRemoved(IAccGroup group, IAccUser user)
        {
            if (OnBuddyRemoved != null) OnBuddyRemoved(this, group, user, AccResult.ACCRESULT_SUCCESS);
        }

        internal void RaiseUserProperty(IAccUser user, AccUserProp property, int transId, object value)
        {
            if (OnUserRequestPropertyResult != null) OnUserRequestPropertyResult(this, user, property, transId, AccResult.ACCRESULT_SUCCESS, value);
        }

        internal void RaiseBeforeImSend(IAccImSession imSession, IAccIm im)
        {
            if (BeforeImSend != null) BeforeImSend(this, imSession, null, im);
        }

        private class User : IAccUser
        {
            private readonly AccSession session;
            private readonly Dictionary<AccUserProp, object> properties = new Dictionary<AccUserProp, object>();

            public User(AccSession session, string name)
            {
                this.session = session;
                Name = name;
                properties[AccUserProp.ACCUSER_PROP_STATE] = AccUserState.ACCUSERSTATE_OFFLINE;
                properties[AccUserProp.ACCUSER_PROP_BLOCKED] = false;
            }

            public string Name { get; private set; }

            public object get_Property(AccUserProp property)
            {
                object value;
                return properties.TryGetValue(property, out value) ? value : null;
            }

            public void set_Property(AccUserProp property, object value)
            {
                properties[property] = value;
            }

            public int RequestProperty(AccUserProp property)
            {
                int transId = session.NextTransId();
                session.RaiseUserProperty(this, property, transId, get_Property(property));
                return transId;
            }
        }

        private class Group : IAccGroup
        {
            private readonly AccSession session;
            private readonly List<User> buddies = new List<User>();

            public Group(AccSession session, string name)
            {
                this.session = session;
                Name = name;
            }

            public string Name { get; private set; }
            public int BuddyCount { get { return buddies.Count; } }

            public IAccUser GetBuddyByIndex(int index)
            {
                return buddies[index];
            }

            internal IAccUser Find(string name)
            {
                return buddies.Find(b => string.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase));
            }

            public IAccUser InsertBuddy(string name, int position)
            {
                User user = new User(session, name);
                position = position < 0 || position > buddies.Count ? buddies.Count : position;
                buddies.Insert(position, user);
                session.RaiseBuddyAdded(this, user, position);
                return user;
            }

            public void RemoveBuddy(int index)
            {
                User user = buddies[index];
                buddies.RemoveAt(index);
                session.RaiseBuddyRemoved(this, user);
            }
        }

        private class BuddyListImpl : IAccBuddyList
        {
            private readonly AccSession session;
            private readonly List<Group> groups = new List<Group>();

            public BuddyListImpl(AccSession session)
            {
                this.session = session;
            }

            public int GroupCount { get { return groups.Count; } }

            public IAccGroup GetGroupByIndex(int index)
            {
                return groups[index];
            }

            public IAccUser GetBuddyByName(string name)
            {
                foreach (Group group in groups)
                {
                    IAccUser user = group.Find(name);
                    if (user != null) return user;
                }
                throw new COMException("No buddy named " + name, unchecked((int)0x80004005));
            }

            public IAccGroup InsertGroup(string name, int position)
            {
                Group group = new Group(session, name);
                position = position < 0 || position > groups.Count ? groups.Count : position;
                groups.Insert(position, group);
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

        private class ImSession : IAccImSession
        {
            private readonly AccSession session;

            public ImSession(AccSession session, string name)
            {
                this.session = session;
                Name = name;
            }

            public string Name { get; private set; }
            public AccSecondarySessionServiceId ServiceId { get { return AccSecondarySessionServiceId.ACCSESSSID_IM; } }
            public AccImInputState InputState { get; set; }

            public void SendIm(IAccIm im)
            {
                session.RaiseBeforeImSend(this, im);
            }
        }
    }
}
