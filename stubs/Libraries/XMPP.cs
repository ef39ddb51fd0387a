// Stand-in for the XMPP (Google Talk) client library, namespaces XMPP.*: called members only, working through the stand-in server's line protocol (StandIn.LineClient, network "gtalk").
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Threading;
using XMPP.net;
using XMPP.protocol.client;
using XMPP.protocol.extensions.chatstates;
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
        public int Port = 5222;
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

        StandIn.LineClient client;
        bool listEnded, presenceSent;
        /// <summary>The contacts with a two-way subscription: bare JID -> nick.</summary>
        readonly Dictionary<string, string> roster = new Dictionary<string, string>();
        /// <summary>The last status word and text the server gave for each contact.</summary>
        readonly Dictionary<string, string[]> seen = new Dictionary<string, string[]>();

        public XmppClientConnection()
        {
            IqGrabber = new IqGrabber(this);
            RosterManager = new RosterManager(this);
            PresenceManager = new PresenceManager(this);
        }

        /// <summary>Signs in as username@Server at ConnectServer:Port on a thread of its own; the events tell how it went.</summary>
        public void Open(string username, string password)
        {
            Username = username;
            Password = password;
            MyJID = new Jid(username + "@" + Server + "/" + Resource);
            client = new StandIn.LineClient();
            client.Received += Received;
            client.Closed += delegate
            {
                Authenticated = false;
                OnClose?.Invoke(this);
            };
            new Thread(delegate ()
            {
                try { client.Connect(ConnectServer, Port); }
                catch (Exception ex)
                {
                    OnError?.Invoke(this, ex);
                    return;
                }
                client.Send("LOGIN", "gtalk", MyJID.Bare, password);
            }) { IsBackground = true }.Start();
        }

        public void Close()
        {
            if (client != null) client.SignOut();
        }

        /// <summary>Sends Show and Status; the first time also hands on the presences of the contacts already online.</summary>
        public void SendMyPresence()
        {
            if (client == null) return;
            client.SetStatus(Show == ShowType.dnd ? "busy" : "online", Status);
            if (presenceSent) return;
            presenceSent = true;
            foreach (string id in new List<string>(roster.Keys))
                if (seen.ContainsKey(id) && seen[id][0] != "offline")
                    RaisePresence(id);
        }

        /// <summary>Writes the element to the server as the line protocol's command.</summary>
        public void Send(Element e)
        {
            if (client == null) return;
            if (e is XMPP.protocol.client.Message m)
                client.Message(m.To.Bare, m.Body);
            else if (e is Presence p)
            {
                if (p.Type == PresenceType.subscribe)
                    client.Add(p.To.Bare, "Others", "");
                else if (p.Type == PresenceType.subscribed)
                {
                    client.Answer(p.To.Bare, true, "Others");
                    AddToRoster(p.To.Bare, null);
                }
                else if (p.Type == PresenceType.unsubscribed)
                    client.Answer(p.To.Bare, false, "");
            }
            else if (e is RosterIq r)
            {
                foreach (RosterItem item in r.Query.Items)
                    if (item.Subscription == SubscriptionType.remove)
                    {
                        client.Remove(item.Jid.Bare);
                        roster.Remove(item.Jid.Bare);
                    }
            }
            else if (e is VcardIq v)
            {
                if (v.Type == IqType.get)
                    client.RequestAvatar(v.To.Bare);
                else if (v.Vcard != null && v.Vcard.Photo != null && v.Vcard.Photo.Image != null)
                    using (MemoryStream png = new MemoryStream())
                    {
                        v.Vcard.Photo.Image.Save(png, ImageFormat.Png);
                        client.SetAvatar(png.ToArray());
                    }
            }
        }

        void AddToRoster(string id, string nick)
        {
            roster[id] = nick;
            RosterItem item = new RosterItem();
            item.Jid = new Jid(id);
            item.Name = nick;
            item.Subscription = SubscriptionType.both;
            OnRosterItem?.Invoke(this, item);
        }

        void RaisePresence(string id)
        {
            Presence p = new Presence();
            p.From = new Jid(id);
            string[] s = seen.ContainsKey(id) ? seen[id] : new[] { "offline", "" };
            p.Type = s[0] == "offline" ? PresenceType.unavailable : PresenceType.available;
            p.Show = s[0] == "busy" ? ShowType.dnd : ShowType.NONE;
            p.Status = s[1];
            OnPresence?.Invoke(this, p);
        }

        void RaiseMessage(XMPP.protocol.client.Message m)
        {
            m.Type = MessageType.chat;
            m.To = MyJID;
            foreach (MessageGrabber.Entry g in MesagageGrabber.Matching(m.From))
                g.Callback(this, m, g.Data);
            OnMessage?.Invoke(this, m);
        }

        /// <summary>A line from the server, on the reader thread.</summary>
        void Received(string cmd, string[] f)
        {
            string id = f.Length > 0 ? f[0] : "";
            switch (cmd)
            {
                case "LOGIN":
                    if (id == "OK")
                    {
                        Authenticated = true;
                        OnLogin?.Invoke(this);
                    }
                    else
                    {
                        OnAuthError?.Invoke(this, new Element());
                        client.Close();
                    }
                    break;
                case "CONTACT":     // id group nick status text blocked
                    seen[id] = new[] { f[3], f[4] };
                    if (!listEnded)
                        AddToRoster(id, f[2]);
                    else if (presenceSent && roster.ContainsKey(id))
                        RaisePresence(id);
                    break;
                case "LISTEND":
                    listEnded = true;
                    OnRosterEnd?.Invoke(this);
                    break;
                case "PRESENCE":    // id status text nick
                    seen[id] = new[] { f[1], f[2] };
                    if (presenceSent && roster.ContainsKey(id))
                        RaisePresence(id);
                    break;
                case "MSG":
                    XMPP.protocol.client.Message m = new XMPP.protocol.client.Message();
                    m.From = new Jid(id);
                    m.Body = f[1];
                    m.Chatstate = Chatstate.active;
                    RaiseMessage(m);
                    break;
                case "ADDREQ":
                    // Someone already in the list asks back (he accepted this user's request): granted at once.
                    if (roster.ContainsKey(id))
                        client.Answer(id, true, "");
                    else
                    {
                        Presence p = new Presence();
                        p.Type = PresenceType.subscribe;
                        p.From = new Jid(id);
                        OnPresence?.Invoke(this, p);
                    }
                    break;
                case "ACCEPTED":
                    if (!roster.ContainsKey(id))
                        AddToRoster(id, null);
                    break;
                case "DENIED":
                    Presence d = new Presence();
                    d.Type = PresenceType.unsubscribed;
                    d.From = new Jid(id);
                    OnPresence?.Invoke(this, d);
                    break;
                case "AVATAR":      // id base64-png: the answer to a vCard get, or a contact's new picture
                    if (!IqGrabber.Answer(id, Convert.FromBase64String(f[1])) && presenceSent && roster.ContainsKey(id))
                        RaisePresence(id);
                    break;
                case "ERR":         // command [id] reason
                    if (id == "AVATAR" && f.Length > 2)
                        IqGrabber.Answer(f[1], null);
                    break;
            }
        }
    }

    /// <summary>Sends IQs and hands each answer to its callback.</summary>
    public class IqGrabber
    {
        readonly XmppClientConnection conn;
        /// <summary>The callbacks of the vCard gets waiting for their answer, by bare JID, oldest first.</summary>
        readonly Dictionary<string, Queue<KeyValuePair<IqCB, object>>> pending = new Dictionary<string, Queue<KeyValuePair<IqCB, object>>>();
        internal IqGrabber(XmppClientConnection conn) { this.conn = conn; }

        public void SendIq(IQ iq, IqCB cb, object cbArg)
        {
            lock (pending)
            {
                string id = iq.To.Bare;
                if (!pending.ContainsKey(id))
                    pending[id] = new Queue<KeyValuePair<IqCB, object>>();
                pending[id].Enqueue(new KeyValuePair<IqCB, object>(cb, cbArg));
            }
            conn.Send(iq);
        }

        /// <summary>Hands a vCard answer (null: an error) to the oldest waiting callback for id; false when none waits.</summary>
        internal bool Answer(string id, byte[] png)
        {
            KeyValuePair<IqCB, object> cb;
            lock (pending)
            {
                if (!pending.ContainsKey(id) || pending[id].Count == 0)
                    return false;
                cb = pending[id].Dequeue();
            }
            IQ iq = new IQ();
            iq.From = new Jid(id);
            iq.Type = png == null ? IqType.error : IqType.result;
            if (png != null)
            {
                iq.Vcard = new Vcard();
                iq.Vcard.Photo = new Photo(Image.FromStream(new MemoryStream(png)), ImageFormat.Png);
            }
            cb.Key(conn, iq, cb.Value);
            return true;
        }
    }

    /// <summary>Hands the messages from a JID to a callback.</summary>
    public class MessageGrabber
    {
        internal class Entry { public Jid Jid; public IComparer Comparer; public MessageCB Callback; public object Data; }
        readonly List<Entry> entries = new List<Entry>();

        public void Add(Jid jid, IComparer comparer, MessageCB cb, object cbArg)
        {
            lock (entries)
                entries.Add(new Entry { Jid = jid, Comparer = comparer, Callback = cb, Data = cbArg });
        }

        public void Remove(Jid jid)
        {
            lock (entries)
                entries.RemoveAll(e => e.Comparer.Compare(e.Jid, jid) == 0);
        }

        internal List<Entry> Matching(Jid from)
        {
            lock (entries)
                return entries.FindAll(e => e.Comparer.Compare(e.Jid, from) == 0);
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
    public enum IqType { get, set, result, error }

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
        public Vcard Vcard;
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
