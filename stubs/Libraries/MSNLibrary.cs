// Stand-in for the MSN messenger library (namespaces MSNLibrary, MSNLibrary.Core, MSNLibrary.DataTransfer): called members only, working through the stand-in server's line protocol (StandIn.LineClient).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
using MSNLibrary.Core;

namespace MSNLibrary
{
    public enum PresenceStatus
    {
        Offline, Online, Busy, BRB, Away, InACall, Lunch, Idle, Hidden,
        BeRightBack = BRB, OnThePhone = InACall, Phone = InACall, OutToLunch = Lunch, AppearOffline = Hidden
    }
    public enum MSNLists { ForwardList = 1, AllowedList = 2, BlockedList = 4, ReverseList = 8 }
    /// <summary>0 means no proxy.</summary>
    public enum ProxyType { Socks4 = 4, Socks5 = 5 }
    public enum SignedOffReason { None, OtherClient }
    [Flags]
    public enum TextDecorations { None = 0, Bold = 1, Italic = 2, Underline = 4, Strikethrough = 8 }

    public class Credentials
    {
        /// <summary>
        /// Only Account and Password are read by this stub, for the LOGIN line; ClientID and
        /// ClientCode are never used, whereas the real MSN sign-in uses them to identify the
        /// client.
        /// </summary>
        public string ClientID, ClientCode, Account, Password;
    }

    public class ConnectivitySettings
    {
        public string Host;
        public int Port;
        /// <summary>
        /// The proxy fields are never read: SignIn connects straight to Host and Port, where the
        /// real library would go through the configured SOCKS proxy.
        /// </summary>
        public ProxyType ProxyType;
        public string ProxyHost, ProxyUsername, ProxyPassword;
        public int ProxyPort;
    }

    public class DisplayImage
    {
        public Image Image;
        /// <summary>Bytes of the picture, filled by a P2P transfer.</summary>
        internal MemoryStream Data = new MemoryStream();

        /// <summary>Builds Image from the transferred bytes.</summary>
        public void RetrieveImage()
        {
            if (Data.Length == 0) return;
            Data.Position = 0;
            Image = Image.FromStream(new MemoryStream(Data.ToArray()));
        }
    }

    public class Contact
    {
        public string Mail, Name;
        public DisplayImage DisplayImage;
        internal MSNLists Lists;
        public virtual PresenceStatus Status { get; set; }
        public bool Online { get { return Status != PresenceStatus.Offline; } }
        public bool OnForwardList { get { return (Lists & MSNLists.ForwardList) != 0; } }
        public bool OnAllowedList { get { return (Lists & MSNLists.AllowedList) != 0; } }
        public bool OnBlockedList { get { return (Lists & MSNLists.BlockedList) != 0; } }
        public bool Blocked { get { return OnBlockedList; } }
    }

    /// <summary>The signed-in user.</summary>
    public class Owner : Contact
    {
        internal Messenger Messenger;
        public Image InitImage;

        /// <summary>Setting it while signed in tells the server (Hidden/AppearOffline hides this user from the contacts).</summary>
        public override PresenceStatus Status
        {
            get { return base.Status; }
            set
            {
                base.Status = value;
                if (Messenger.Client != null)
                    Messenger.Client.SetStatus(Messenger.Word(value), "");
            }
        }
    }

    public class ContactList
    {
        internal Dictionary<string, Contact> contacts = new Dictionary<string, Contact>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The contact with that address, or null.</summary>
        public Contact this[string mail]
        {
            get { lock (contacts) { Contact c; return contacts.TryGetValue(mail, out c) ? c : null; } }
        }
        public IEnumerable<Contact> Forward { get { return OnList(MSNLists.ForwardList); } }
        public IEnumerable<Contact> Reverse { get { return OnList(MSNLists.ReverseList); } }

        /// <summary>The contact with that address, added (on no list, offline) when unknown.</summary>
        internal Contact Get(string mail)
        {
            lock (contacts)
            {
                Contact c;
                if (!contacts.TryGetValue(mail, out c))
                    contacts[mail] = c = new Contact { Mail = mail, Name = mail };
                return c;
            }
        }

        IEnumerable<Contact> OnList(MSNLists list)
        {
            List<Contact> all;
            lock (contacts)
                all = new List<Contact>(contacts.Values);
            foreach (Contact c in all)
                if ((c.Lists & list) != 0) yield return c;
        }
    }

    /// <summary>
    /// One MSN session on the stand-in server's line protocol (network "msn"). Connect signs in on a worker thread;
    /// the server's lines are turned into the events below on the reading thread (never the UI thread): SignedIn once
    /// the contact list is loaded, then SynchronizationCompleted, then ContactStatusChanged for each contact online.
    /// </summary>
    public class Messenger
    {
        /// <summary>The status words of the line protocol, by PresenceStatus value.</summary>
        static readonly string[] Words = { "offline", "online", "busy", "brb", "away", "inacall", "lunch", "idle", "invisible" };

        public readonly Credentials Credentials = new Credentials();
        public readonly ConnectivitySettings ConnectivitySettings = new ConnectivitySettings();
        public readonly SocketMessageProcessor NameserverProcessor = new SocketMessageProcessor();
        public readonly Nameserver Nameserver;
        public readonly Owner Owner = new Owner();
        public readonly ContactList ContactList = new ContactList();
        public event ConversationCreatedEventHandler ConversationCreated;

        internal StandIn.LineClient Client;
        readonly List<Conversation> conversations = new List<Conversation>();
        volatile bool listLoaded, signingOff;

        public Messenger()
        {
            Owner.Messenger = this;
            Nameserver = new Nameserver(this);
        }

        public bool Connected { get { return NameserverProcessor.Connected; } }

        internal string Word(PresenceStatus status) { return Words[(int)status]; }

        /// <summary>Signs in at ConnectivitySettings.Host:Port with Credentials; the events tell how it went.</summary>
        public void Connect()
        {
            Owner.Mail = Credentials.Account;
            listLoaded = signingOff = false;
            new Thread(SignIn) { IsBackground = true }.Start();
        }

        void SignIn()
        {
            StandIn.LineClient client = new StandIn.LineClient();
            client.Received += Received;
            client.Closed += Closed;
            try
            {
                client.Connect(ConnectivitySettings.Host, ConnectivitySettings.Port);
            }
            catch (Exception e)
            {
                NameserverProcessor.OnException(true, e);
                return;
            }
            NameserverProcessor.Connected = true;
            NameserverProcessor.OnConnectionEstablished();
            Client = client;
            if (client.SignIn("msn", Credentials.Account, Credentials.Password))
                return;
            Client = null;
            signingOff = true;
            client.Close();
            NameserverProcessor.Connected = false;
            if (client.RefusedReason == "no answer")
                NameserverProcessor.OnException(false, new IOException("no answer from the server"));
            else
                Nameserver.OnAuthenticationError(new UnauthorizedException());
        }

        /// <summary>Signs out; no event follows.</summary>
        public void Disconnect()
        {
            signingOff = true;
            if (Client != null)
                Client.SignOut();
            Client = null;
            Closed();
        }

        void Closed()
        {
            NameserverProcessor.Connected = false;
            lock (conversations)
                foreach (Conversation c in conversations)
                    c.SwitchboardProcessor.Connected = false;
            if (!signingOff && listLoaded)
                NameserverProcessor.OnException(false, new IOException("the server closed the connection"));
        }

        /// <summary>A conversation started by this side; Initiator is this messenger.</summary>
        public Conversation CreateConversation()
        {
            Conversation c = Open(new Conversation(this));
            if (ConversationCreated != null) ConversationCreated(this, new ConversationCreatedEventArgs(c, this));
            return c;
        }

        Conversation Open(Conversation c)
        {
            c.SwitchboardProcessor.Connected = true;
            lock (conversations)
            {
                conversations.RemoveAll(x => !x.SwitchboardProcessor.Connected);
                conversations.Add(c);
            }
            return c;
        }

        /// <summary>The newest open conversation with that contact, or null.</summary>
        Conversation With(string mail)
        {
            lock (conversations)
                return conversations.FindLast(c => c.SwitchboardProcessor.Connected && c.Invited.Exists(m => string.Equals(m, mail, StringComparison.OrdinalIgnoreCase)));
        }

        /// <summary>
        /// The mail argument is ignored, and each call returns a new handler tied to no contact or
        /// connection, unlike the real library, whose handler belongs to the peer-to-peer session
        /// with that contact.
        /// </summary>
        public DataTransfer.MSNSLPHandler GetMSNSLPHandler(string mail)
        {
            return new DataTransfer.MSNSLPHandler();
        }

        static PresenceStatus Parse(string word)
        {
            int i = Array.IndexOf(Words, word);
            return i <= 0 || i == (int)PresenceStatus.Hidden ? PresenceStatus.Offline : (PresenceStatus)i;
        }

        void Received(string command, string[] f)
        {
            try
            {
                Handle(command, f);
            }
            catch (Exception)
            {
                // A fault in one event handler must not end the reading of the connection.
            }
        }

        void Handle(string command, string[] f)
        {
            Contact c;
            switch (command)
            {
                case "LOGIN":
                    if (f[0] == "OK")
                        Owner.Name = f[1];
                    break;
                case "CONTACT":     // id group nick status text blocked
                    c = ContactList.Get(f[0]);
                    c.Name = f[2];
                    c.Lists |= MSNLists.ForwardList | (f[5] == "1" ? MSNLists.BlockedList : MSNLists.AllowedList);
                    c.Status = Parse(f[3]);
                    if (!listLoaded)
                        break;
                    // The answer to ADD: the new contact, then its presence (a new entry starts offline).
                    Nameserver.OnContactAdded(c, MSNLists.ForwardList);
                    if (c.Online)
                        Nameserver.OnContactStatusChanged(c, PresenceStatus.Offline);
                    break;
                case "BLOCKED":
                    c = ContactList.Get(f[0]);
                    c.Lists = (c.Lists | MSNLists.BlockedList) & ~MSNLists.AllowedList;
                    break;
                case "LISTEND":
                    listLoaded = true;
                    Nameserver.OnSignedIn();
                    Nameserver.OnSynchronizationCompleted();
                    foreach (Contact contact in ContactList.Forward)
                        if (contact.Online)
                            Nameserver.OnContactStatusChanged(contact, PresenceStatus.Offline);
                    break;
                case "MAIL":
                    Nameserver.OnMailboxStatus(int.Parse(f[0]));
                    break;
                case "PRESENCE":    // id status text nick
                    c = ContactList[f[0]];
                    if (c == null)
                        break;
                    PresenceStatus old = c.Status;
                    c.Name = f[3];
                    c.Status = Parse(f[1]);
                    Nameserver.OnContactStatusChanged(c, old);
                    break;
                case "MSG":         // from text
                    c = ContactList.Get(f[0]);
                    Conversation conversation = With(c.Mail);
                    if (conversation == null)
                    {
                        conversation = Open(new Conversation(this));
                        conversation.Invite(c.Mail);
                        if (ConversationCreated != null) ConversationCreated(this, new ConversationCreatedEventArgs(conversation, null));
                    }
                    // Color and Font are fixed because the line protocol carries only the text,
                    // while a real MSN message carries the sender's font, colour and decorations.
                    conversation.Switchboard.OnTextMessage(c, new TextMessage(f[1]) { Color = Color.Black, Font = "" });
                    break;
                case "TYPING":      // from 1|0; only into an open conversation
                    conversation = With(f[0]);
                    if (conversation != null && f[1] == "1")
                        conversation.Switchboard.OnUserTyping(ContactList.Get(f[0]));
                    break;
                case "ADDREQ":      // from message
                    c = ContactList.Get(f[0]);
                    c.Lists |= MSNLists.ReverseList;
                    Nameserver.OnReverseAdded(c);
                    break;
                case "LOGOUT":
                    signingOff = true;
                    NameserverProcessor.Connected = false;
                    Nameserver.OnSignedOff(SignedOffReason.OtherClient);
                    break;
            }
        }
    }

    /// <summary>The notification server side of a session.</summary>
    public class Nameserver
    {
        readonly Messenger messenger;
        public event EventHandler SignedIn, SynchronizationCompleted;
        public event SignedOffEventHandler SignedOff;
        public event ContactStatusChangedEventHandler ContactStatusChanged;
        /// <summary>
        /// ExceptionOccurred is never raised in this stub; only AuthenticationError fires, after a
        /// refused sign-in, whereas the real library reports handler faults through
        /// ExceptionOccurred.
        /// </summary>
        public event HandlerExceptionEventHandler ExceptionOccurred, AuthenticationError;
        public event MailChangedEventHandler MailboxChanged;
        public event MailboxStatusEventHandler MailboxStatusReceived;
        /// <summary>
        /// MailboxChanged and NewMailReceived are never raised here; only MailboxStatusReceived
        /// fires, once for each MAIL line from the server, while the real library also reports new
        /// and changed mail.
        /// </summary>
        public event NewMailEventHandler NewMailReceived;
        public event ListMutatedAddedEventHandler ContactAdded;
        public event ContactChangedEventHandler ReverseAdded;

        internal Nameserver(Messenger messenger) { this.messenger = messenger; }

        /// <summary>Adds the address to the forward list; the server's answer raises ContactAdded.</summary>
        public void AddNewContact(string mail)
        {
            if (messenger.Client != null) messenger.Client.Add(mail, "", "");
        }

        /// <summary>Forward list: added as by AddNewContact. Allowed list: an add request of the contact is accepted. Blocked list: blocked.</summary>
        public void AddContactToList(Contact contact, MSNLists list)
        {
            if (list == MSNLists.BlockedList)
                BlockContact(contact);
            else if (list == MSNLists.ForwardList)
                AddNewContact(contact.Mail);
            else if (list == MSNLists.AllowedList && messenger.Client != null)
            {
                if ((contact.Lists & MSNLists.ReverseList) != 0)
                    messenger.Client.Answer(contact.Mail, true, "");
                if (!contact.OnBlockedList)
                    contact.Lists |= MSNLists.AllowedList;
            }
        }

        public void RemoveContactFromList(Contact contact, MSNLists list)
        {
            if (list == MSNLists.BlockedList)
                UnBlockContact(contact);
            else if (messenger.Client != null)
            {
                // The server keeps one list: a contact it no longer holds is not allowed either.
                if (list == MSNLists.ForwardList)
                {
                    messenger.Client.Remove(contact.Mail);
                    contact.Lists &= ~MSNLists.AllowedList;
                }
                contact.Lists &= ~list;
            }
        }

        /// <summary>Blocks (or unblocks) the contact; ContactStatusChanged follows so that its look is redrawn.</summary>
        public void BlockContact(Contact contact) { Block(contact, true); }
        public void UnBlockContact(Contact contact) { Block(contact, false); }

        void Block(Contact contact, bool block)
        {
            if (messenger.Client == null)
                return;
            messenger.Client.Block(contact.Mail, block);
            contact.Lists = block ? (contact.Lists | MSNLists.BlockedList) & ~MSNLists.AllowedList
                : (contact.Lists & ~MSNLists.BlockedList) | MSNLists.AllowedList;
            if (contact.OnForwardList)
                OnContactStatusChanged(contact, contact.Status);
        }

        internal void OnSignedIn() { if (SignedIn != null) SignedIn(messenger, EventArgs.Empty); }
        internal void OnSynchronizationCompleted() { if (SynchronizationCompleted != null) SynchronizationCompleted(messenger, EventArgs.Empty); }
        internal void OnSignedOff(SignedOffReason reason) { if (SignedOff != null) SignedOff(messenger, new SignedOffEventArgs(reason)); }
        internal void OnAuthenticationError(Exception e) { if (AuthenticationError != null) AuthenticationError(messenger, new ExceptionEventArgs(e)); }
        internal void OnMailboxStatus(int unread) { if (MailboxStatusReceived != null) MailboxStatusReceived(messenger, new MailboxStatusEventArgs(unread)); }
        internal void OnContactAdded(Contact c, MSNLists list) { if (ContactAdded != null) ContactAdded(messenger, new ListMutateEventArgs(c, list)); }
        internal void OnReverseAdded(Contact c) { if (ReverseAdded != null) ReverseAdded(messenger, new ContactEventArgs(c)); }
        internal void OnContactStatusChanged(Contact c, PresenceStatus old)
        {
            if (ContactStatusChanged != null) ContactStatusChanged(messenger, new ContactStatusChangeEventArgs(c, old));
        }
    }

    public class Conversation
    {
        public readonly Messenger Messenger;
        public readonly Switchboard Switchboard;
        public readonly SocketMessageProcessor SwitchboardProcessor = new SocketMessageProcessor();
        internal readonly List<string> Invited = new List<string>();

        public Conversation(Messenger messenger)
        {
            Messenger = messenger;
            Switchboard = new Switchboard(this);
        }

        public void Invite(string mail) { lock (Invited) if (!Invited.Contains(mail)) Invited.Add(mail); }
    }

    /// <summary>The chat server side of a conversation: messages and typing notices go to each invited contact.</summary>
    public class Switchboard
    {
        readonly Conversation conversation;
        public event TextMessageReceivedEventHandler TextMessageReceived;
        /// <summary>
        /// None of these four events is ever raised in this stub, whereas a real switchboard
        /// reports each contact that joins or leaves, and its errors.
        /// </summary>
        public event ContactChangedEventHandler ContactLeft, ContactJoined;
        public event UserTypingEventHandler UserTyping;
        public event HandlerExceptionEventHandler ExceptionOccurred;
        public event ErrorReceivedEventHandler ServerErrorReceived;

        internal Switchboard(Conversation conversation) { this.conversation = conversation; }

        public void SendTextMessage(TextMessage message)
        {
            // Only Text goes out, to each invited address in turn; Font, Color and Decorations are
            // dropped, where the real library sends them with the message.
            StandIn.LineClient client = conversation.Messenger.Client;
            if (client != null)
                foreach (string mail in conversation.Invited.ToArray())
                    client.Message(mail, message.Text);
        }

        public void SendTypingMessage()
        {
            StandIn.LineClient client = conversation.Messenger.Client;
            if (client != null)
                foreach (string mail in conversation.Invited.ToArray())
                    client.Typing(mail, true);
        }

        /// <summary>
        /// Close sends nothing to the server and Disconnect only clears the Connected flag, so the
        /// conversation is just skipped by Messenger's lookup and removed at the next Open, whereas
        /// the real library leaves the switchboard session.
        /// </summary>
        public void Close() { conversation.SwitchboardProcessor.Disconnect(); }

        internal void OnTextMessage(Contact sender, TextMessage message)
        {
            if (TextMessageReceived != null) TextMessageReceived(this, new TextMessageEventArgs(sender, message));
        }

        internal void OnUserTyping(Contact contact)
        {
            if (UserTyping != null) UserTyping(this, new ContactEventArgs(contact));
        }
    }

    public class TextMessage
    {
        public string Text, Font;
        public Color Color;
        public TextDecorations Decorations;
        public TextMessage(string text) { Text = text; }
    }

    public class UnauthorizedException : Exception { }

    public class ExceptionEventArgs : EventArgs
    {
        public readonly Exception Exception;
        public ExceptionEventArgs(Exception e) { Exception = e; }
    }
    public class MSNErrorEventArgs : EventArgs { }
    public class SignedOffEventArgs : EventArgs
    {
        public readonly SignedOffReason SignedOffReason;
        public SignedOffEventArgs(SignedOffReason reason) { SignedOffReason = reason; }
    }
    public class ContactEventArgs : EventArgs
    {
        public readonly Contact Contact;
        public ContactEventArgs(Contact contact) { Contact = contact; }
    }
    public class ContactStatusChangeEventArgs : ContactEventArgs
    {
        public readonly PresenceStatus OldStatus;
        public ContactStatusChangeEventArgs(Contact contact, PresenceStatus oldStatus) : base(contact) { OldStatus = oldStatus; }
    }
    public class ListMutateEventArgs : ContactEventArgs
    {
        public readonly MSNLists AffectedList;
        public ListMutateEventArgs(Contact contact, MSNLists list) : base(contact) { AffectedList = list; }
    }
    public class ConversationCreatedEventArgs : EventArgs
    {
        public readonly Conversation Conversation;
        /// <summary>Who started it: null when the other side did.</summary>
        public readonly object Initiator;
        public ConversationCreatedEventArgs(Conversation conversation, object initiator) { Conversation = conversation; Initiator = initiator; }
    }
    public class MailChangedEventArgs : EventArgs
    {
        public readonly int Count;
        public MailChangedEventArgs(int count) { Count = count; }
    }
    public class MailboxStatusEventArgs : EventArgs
    {
        public readonly int InboxUnread;
        public MailboxStatusEventArgs(int inboxUnread) { InboxUnread = inboxUnread; }
    }
    public class NewMailEventArgs : EventArgs
    {
        public readonly string FromEmail;
        public NewMailEventArgs(string fromEmail) { FromEmail = fromEmail; }
    }
    public class TextMessageEventArgs : EventArgs
    {
        public readonly Contact Sender;
        public readonly TextMessage Message;
        public TextMessageEventArgs(Contact sender, TextMessage message) { Sender = sender; Message = message; }
    }

    public delegate void SignedOffEventHandler(object sender, SignedOffEventArgs e);
    public delegate void ContactStatusChangedEventHandler(object sender, ContactStatusChangeEventArgs e);
    public delegate void ConversationCreatedEventHandler(object sender, ConversationCreatedEventArgs e);
    public delegate void MailChangedEventHandler(object sender, MailChangedEventArgs e);
    public delegate void MailboxStatusEventHandler(object sender, MailboxStatusEventArgs e);
    public delegate void NewMailEventHandler(object sender, NewMailEventArgs e);
    public delegate void ListMutatedAddedEventHandler(object sender, ListMutateEventArgs e);
    public delegate void ContactChangedEventHandler(object sender, ContactEventArgs e);
    public delegate void TextMessageReceivedEventHandler(object sender, TextMessageEventArgs e);
    public delegate void UserTypingEventHandler(object sender, ContactEventArgs e);
}

namespace MSNLibrary.Core
{
    public delegate void ProcessorExceptionEventHandler(object sender, ExceptionEventArgs e);
    public delegate void HandlerExceptionEventHandler(object sender, ExceptionEventArgs e);
    public delegate void ErrorReceivedEventHandler(object sender, MSNErrorEventArgs e);

    /// <summary>One server connection (nameserver or switchboard).</summary>
    public class SocketMessageProcessor
    {
        volatile bool connected;
        public event EventHandler ConnectionEstablished;
        public event ProcessorExceptionEventHandler ConnectionException, ConnectingException;
        public bool Connected { get { return connected; } internal set { connected = value; } }
        public void Disconnect() { Connected = false; }

        internal void OnConnectionEstablished() { if (ConnectionEstablished != null) ConnectionEstablished(this, EventArgs.Empty); }

        /// <summary>connecting: the connection could not be made; otherwise an open one failed.</summary>
        internal void OnException(bool connecting, Exception e)
        {
            ProcessorExceptionEventHandler handler = connecting ? ConnectingException : ConnectionException;
            if (handler != null) handler(this, new ExceptionEventArgs(e));
        }
    }
}

namespace MSNLibrary.DataTransfer
{
    /// <summary>Starts peer-to-peer transfers with one contact.</summary>
    public class MSNSLPHandler
    {
        /// <summary>Asks the contact for its display picture; the bytes go into image (transfer comes later).</summary>
        public P2PTransferSession SendInvitation(string ownerMail, string contactMail, DisplayImage image)
        {
            // ownerMail and image are ignored, nothing is requested from the contact, no bytes
            // reach image.Data and TransferFinished is never raised, so RetrieveImage finds an
            // empty stream and leaves Image unset; the real library fetches the picture and raises
            // TransferFinished when it has arrived.
            return new P2PTransferSession(new P2PMessageSession(contactMail));
        }
    }

    public class P2PMessageSession
    {
        public readonly string RemoteContact;
        public P2PMessageSession(string remoteContact) { RemoteContact = remoteContact; }
    }

    public class P2PTransferSession
    {
        public event EventHandler TransferFinished;
        public object ClientData;
        public readonly P2PMessageSession MessageSession;
        public P2PTransferSession(P2PMessageSession messageSession) { MessageSession = messageSession; }
    }
}
