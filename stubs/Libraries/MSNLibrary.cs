// Stand-in for the MSN messenger library (namespaces MSNLibrary, MSNLibrary.Core, MSNLibrary.DataTransfer): called members only, local state; the server work comes later.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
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
        public string ClientID, ClientCode, Account, Password;
    }

    public class ConnectivitySettings
    {
        public string Host;
        public int Port;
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
        public PresenceStatus Status;
        public DisplayImage DisplayImage;
        internal MSNLists Lists;
        public bool Online { get { return Status != PresenceStatus.Offline; } }
        public bool OnForwardList { get { return (Lists & MSNLists.ForwardList) != 0; } }
        public bool OnAllowedList { get { return (Lists & MSNLists.AllowedList) != 0; } }
        public bool OnBlockedList { get { return (Lists & MSNLists.BlockedList) != 0; } }
        public bool Blocked { get { return OnBlockedList; } }
    }

    /// <summary>The signed-in user.</summary>
    public class Owner : Contact
    {
        public Image InitImage;
    }

    public class ContactList
    {
        internal Dictionary<string, Contact> contacts = new Dictionary<string, Contact>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The contact with that address, or null.</summary>
        public Contact this[string mail]
        {
            get { Contact c; return contacts.TryGetValue(mail, out c) ? c : null; }
        }
        public IEnumerable<Contact> Forward { get { return OnList(MSNLists.ForwardList); } }
        public IEnumerable<Contact> Reverse { get { return OnList(MSNLists.ReverseList); } }

        IEnumerable<Contact> OnList(MSNLists list)
        {
            foreach (Contact c in new List<Contact>(contacts.Values))
                if ((c.Lists & list) != 0) yield return c;
        }
    }

    public class Messenger
    {
        public readonly Credentials Credentials = new Credentials();
        public readonly ConnectivitySettings ConnectivitySettings = new ConnectivitySettings();
        public readonly SocketMessageProcessor NameserverProcessor = new SocketMessageProcessor();
        public readonly Nameserver Nameserver = new Nameserver();
        public readonly Owner Owner = new Owner();
        public readonly ContactList ContactList = new ContactList();
        public event ConversationCreatedEventHandler ConversationCreated;

        public bool Connected { get { return NameserverProcessor.Connected; } }

        /// <summary>Signs in at ConnectivitySettings.Host:Port with Credentials (server work comes later).</summary>
        public void Connect() { }

        public void Disconnect() { NameserverProcessor.Disconnect(); }

        /// <summary>A conversation started by this side; Initiator is this messenger.</summary>
        public Conversation CreateConversation()
        {
            Conversation c = new Conversation(this);
            if (ConversationCreated != null) ConversationCreated(this, new ConversationCreatedEventArgs(c, this));
            return c;
        }

        public DataTransfer.MSNSLPHandler GetMSNSLPHandler(string mail)
        {
            return new DataTransfer.MSNSLPHandler();
        }
    }

    /// <summary>The notification server side of a session.</summary>
    public class Nameserver
    {
        public event EventHandler SignedIn, SynchronizationCompleted;
        public event SignedOffEventHandler SignedOff;
        public event ContactStatusChangedEventHandler ContactStatusChanged;
        public event HandlerExceptionEventHandler ExceptionOccurred, AuthenticationError;
        public event MailChangedEventHandler MailboxChanged;
        public event MailboxStatusEventHandler MailboxStatusReceived;
        public event NewMailEventHandler NewMailReceived;
        public event ListMutatedAddedEventHandler ContactAdded;
        public event ContactChangedEventHandler ReverseAdded;

        // List changes are sent to the server, which answers with the events above (comes later).
        public void AddNewContact(string mail) { }
        public void AddContactToList(Contact contact, MSNLists list) { }
        public void RemoveContactFromList(Contact contact, MSNLists list) { }
        public void BlockContact(Contact contact) { }
        public void UnBlockContact(Contact contact) { }
    }

    public class Conversation
    {
        public readonly Messenger Messenger;
        public readonly Switchboard Switchboard = new Switchboard();
        public readonly SocketMessageProcessor SwitchboardProcessor = new SocketMessageProcessor();
        internal readonly List<string> Invited = new List<string>();

        public Conversation(Messenger messenger) { Messenger = messenger; }

        public void Invite(string mail) { if (!Invited.Contains(mail)) Invited.Add(mail); }
    }

    /// <summary>The chat server side of a conversation.</summary>
    public class Switchboard
    {
        public event TextMessageReceivedEventHandler TextMessageReceived;
        public event ContactChangedEventHandler ContactLeft, ContactJoined;
        public event UserTypingEventHandler UserTyping;
        public event HandlerExceptionEventHandler ExceptionOccurred;
        public event ErrorReceivedEventHandler ServerErrorReceived;

        // Sent through the switchboard connection (comes later).
        public void SendTextMessage(TextMessage message) { }
        public void SendTypingMessage() { }
        public void Close() { }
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
        public event EventHandler ConnectionEstablished;
        public event ProcessorExceptionEventHandler ConnectionException, ConnectingException;
        public bool Connected { get; internal set; }
        public void Disconnect() { Connected = false; }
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
