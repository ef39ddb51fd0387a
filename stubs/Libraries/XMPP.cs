// Stand-in for the XMPP (Google Talk) client library, namespaces XMPP.*: called members only, local state; the server work comes later.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using XMPP.net;
using XMPP.protocol.client;
using XMPP.protocol.iq.roster;
using XMPP.protocol.iq.vcard;
using XMPP.Xml.Dom;

namespace XMPP.Xml.Dom
{
    /// <summary>An XML element of the stream with its child elements.</summary>
    public class Element
    {
        internal readonly List<Element> Children = new List<Element>();

        /// <summary>The first child of the given type, or null.</summary>
        public Element SelectSingleElement(Type type)
        {
            foreach (Element e in Children)
                if (type.IsInstanceOfType(e)) return e;
            return null;
        }
    }
}

namespace XMPP
{
    public delegate void ObjectHandler(object sender);
    public delegate void ErrorHandler(object sender, Exception ex);
    public delegate void OnXmppErrorHandler(object sender, Element e);
    public delegate void IqCB(object sender, IQ iq, object data);
    public delegate void MessageCB(object sender, XMPP.protocol.client.Message msg, object data);

    /// <summary>user@server/resource</summary>
    public class Jid
    {
        public readonly string User, Server, Resource;

        public Jid(string jid)
        {
            int slash = jid.IndexOf('/');
            if (slash >= 0) { Resource = jid.Substring(slash + 1); jid = jid.Substring(0, slash); }
            int at = jid.IndexOf('@');
            User = at >= 0 ? jid.Substring(0, at) : null;
            Server = jid.Substring(at + 1);
        }

        public string Bare { get { return User == null ? Server : User + "@" + Server; } }

        public override string ToString() { return Resource == null ? Bare : Bare + "/" + Resource; }
    }

    public class XmppClientConnection
    {
        public delegate void MessageHandler(object sender, XMPP.protocol.client.Message msg);
        public delegate void PresenceHandler(object sender, Presence pres);
        public delegate void RosterHandler(object sender, RosterItem item);

        /// <summary>XMPP domain of the account, and the host actually dialled.</summary>
        public string Server, ConnectServer;
        internal int Port = 5222;
        internal string Resource = "GARVAVIK";
        public bool UseStartTLS;
        public readonly ClientSocket ClientSocket = new ClientSocket();
        public string Status = "";
        public ShowType Show = ShowType.NONE;
        public Jid MyJID { get; private set; }
        public bool Authenticated { get; internal set; }
        public readonly IqGrabber IqGrabber;
        public readonly MessageGrabber MesagageGrabber = new MessageGrabber();
        public readonly RosterManager RosterManager;
        public readonly PresenceManager PresenceManager;
        internal string Username, Password;

        public event OnXmppErrorHandler OnAuthError;
        public event ErrorHandler OnError;
        public event ObjectHandler OnLogin, OnClose, OnRosterEnd;
        public event MessageHandler OnMessage;
        public event PresenceHandler OnPresence;
        public event RosterHandler OnRosterItem;

        public XmppClientConnection()
        {
            IqGrabber = new IqGrabber(this);
            RosterManager = new RosterManager(this);
            PresenceManager = new PresenceManager(this);
        }

        /// <summary>Signs in as username@Server at ConnectServer:Port (server work comes later).</summary>
        public void Open(string username, string password)
        {
            Username = username;
            Password = password;
            MyJID = new Jid(username + "@" + Server + "/" + Resource);
        }

        public void Close() { Authenticated = false; }

        /// <summary>Sends Show and Status.</summary>
        public void SendMyPresence() { }

        /// <summary>Writes the element to the stream (comes later).</summary>
        public void Send(Element e) { }
    }

    /// <summary>Sends IQs and hands each answer to its callback.</summary>
    public class IqGrabber
    {
        readonly XmppClientConnection conn;
        internal readonly Dictionary<IQ, KeyValuePair<IqCB, object>> Pending = new Dictionary<IQ, KeyValuePair<IqCB, object>>();
        internal IqGrabber(XmppClientConnection conn) { this.conn = conn; }

        public void SendIq(IQ iq, IqCB cb, object cbArg)
        {
            Pending[iq] = new KeyValuePair<IqCB, object>(cb, cbArg);
            conn.Send(iq);
        }
    }

    /// <summary>Hands the messages from a JID to a callback.</summary>
    public class MessageGrabber
    {
        internal class Entry { public Jid Jid; public IComparer Comparer; public MessageCB Callback; public object Data; }
        internal readonly List<Entry> Entries = new List<Entry>();

        public void Add(Jid jid, IComparer comparer, MessageCB cb, object cbArg)
        {
            Entries.Add(new Entry { Jid = jid, Comparer = comparer, Callback = cb, Data = cbArg });
        }

        public void Remove(Jid jid)
        {
            Entries.RemoveAll(e => e.Comparer.Compare(e.Jid, jid) == 0);
        }
    }

    public class RosterManager
    {
        readonly XmppClientConnection conn;
        internal RosterManager(XmppClientConnection conn) { this.conn = conn; }

        public void AddRosterItem(Jid jid)
        {
            RosterIq iq = new RosterIq();
            iq.Type = IqType.set;
            RosterItem item = new RosterItem();
            item.Jid = jid;
            iq.Query.AddRosterItem(item);
            conn.Send(iq);
        }
    }

    public class PresenceManager
    {
        readonly XmppClientConnection conn;
        internal PresenceManager(XmppClientConnection conn) { this.conn = conn; }

        public void Subcribe(Jid jid)
        {
            Presence p = new Presence();
            p.Type = PresenceType.subscribe;
            p.To = jid;
            conn.Send(p);
        }
    }
}

namespace XMPP.net
{
    /// <summary>0 means no proxy.</summary>
    public enum SocketProxyType { Socks4 = 4, Socks5 = 5 }

    public class ClientSocket
    {
        public SocketProxyType ProxyType;
        public string ProxyHost, ProxyUsername, ProxyPassword;
        public int ProxyPort;
    }
}

namespace XMPP.Collections
{
    public class BareJidComparer : IComparer
    {
        public int Compare(object x, object y)
        {
            return string.Compare(((Jid)x).Bare, ((Jid)y).Bare, StringComparison.OrdinalIgnoreCase);
        }
    }
}

namespace XMPP.protocol.client
{
    public enum ShowType { NONE = -1, dnd = 3 }
    public enum PresenceType { available, subscribe, subscribed, unsubscribe, unsubscribed, error, unavailable }
    public enum MessageType { normal, chat, error }
    public enum IqType { get, set, result }

    public class Presence : Element
    {
        public PresenceType Type;
        public Jid From, To;
        public string Status = "";
        public ShowType Show = ShowType.NONE;
    }

    public class Delay
    {
        public DateTime Stamp;
    }

    public class Message : Element
    {
        public MessageType Type;
        public Jid From, To;
        public string Body;
        public XMPP.protocol.extensions.chatstates.Chatstate Chatstate;
        /// <summary>When an offline message was sent; null for live ones.</summary>
        public Delay XDelay;
    }

    public class IQ : Element
    {
        public IqType Type;
        public Jid From;
        internal Jid To;
        public Vcard Vcard { get; internal set; }
    }
}

namespace XMPP.protocol.iq.roster
{
    public enum SubscriptionType { none, both, remove }

    public class RosterItem
    {
        public Jid Jid;
        public string Name;
        public SubscriptionType Subscription;
    }

    public class Roster : Element
    {
        internal readonly List<RosterItem> Items = new List<RosterItem>();
        public void AddRosterItem(RosterItem item) { Items.Add(item); }
    }

    public class RosterIq : IQ
    {
        public readonly Roster Query = new Roster();
    }
}

namespace XMPP.protocol.iq.vcard
{
    public class Photo
    {
        public readonly Image Image;
        internal readonly ImageFormat Format;
        public Photo(Image image, ImageFormat format) { Image = image; Format = format; }
    }

    public class Vcard
    {
        public Photo Photo;
    }

    public class VcardIq : IQ
    {
        public VcardIq(IqType type, Vcard vcard) { Type = type; Vcard = vcard; }
        public VcardIq(IqType type, Jid to) { Type = type; To = to; }
    }
}

namespace XMPP.protocol.x.data
{
    /// <summary>A data form (jabber:x:data) carried in a message.</summary>
    public class Data : Element { }
}

namespace XMPP.protocol.extensions.chatstates
{
    public enum Chatstate { None, active, gone }
}
