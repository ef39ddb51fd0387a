using System;
using System.Windows.Forms;
using GARVAVIK.Services;
using XMPP;
using XMPP.protocol.client;

namespace GARVAVIK
{
    /// <summary>
    /// A contact asks to add this account (or, for ICQ, an authorization is to be asked for). Yes
    /// and No answer through the network that opened the form; Yes closes it with OK.
    /// </summary>
    public partial class FrmAddRequest : Form
    {
        private MethodInvoker accept;
        private MethodInvoker deny;

        #region "Constructor"
        /// <summary>Yahoo: accepting also puts the buddy in the list ("Others").</summary>
        public FrmAddRequest(LibYahoo.YahooClient yahooClient, ServiceYahoo service, string buddy)
        {
            Setting(buddy + " wants to add you to the contact list.");
            accept = delegate
            {
                yahooClient.AccessBuddy(buddy, "Others", "");
                service.YahooConnection_AccessBuddy(buddy, "Others");
            };
            deny = delegate { service.YahooConnection_DenyBuddy(buddy, ""); };
        }

        /// <summary>Yahoo Japan, the same way as Yahoo.</summary>
        public FrmAddRequest(LibYahoo.YahooClient yahooClient, ServiceYahooJP service, string buddy)
        {
            Setting(buddy + " wants to add you to the contact list.");
            accept = delegate
            {
                yahooClient.AccessBuddy(buddy, "Others", "");
                service.YahooConnection_AccessBuddy(buddy, "Others");
            };
            deny = delegate { service.YahooConnection_DenyBuddy(buddy, ""); };
        }

        /// <summary>Google Talk: a subscription request; accepting also subscribes back.</summary>
        public FrmAddRequest(XmppClientConnection connection, Jid from)
        {
            Setting(from.Bare + " wants to add you to the contact list.");
            accept = delegate
            {
                SendPresence(connection, from, PresenceType.subscribed);
                connection.RosterManager.AddRosterItem(from);
                connection.PresenceManager.Subcribe(from);
            };
            deny = delegate { SendPresence(connection, from, PresenceType.unsubscribed); };
        }

        /// <summary>MSN: someone added this account; accepting adds them, refusing blocks them.</summary>
        public FrmAddRequest(ServiceMSN service, MSNLibrary.Contact contact)
        {
            Setting(contact.Name + " (" + contact.Mail + ") has added you to the contact list. Add and allow this contact?");
            accept = delegate { service.AddContact(contact.Mail, ""); };
            deny = delegate { service.BlockUnBlockContact(contact); };
        }

        /// <summary>
        /// ICQ. request: the contact asks for this account's authorization (grant or deny).
        /// Otherwise the contact needs an authorization request: again (reRequest) or for a
        /// contact just added, which No takes back out of the list.
        /// </summary>
        public FrmAddRequest(ServiceICQ service, string screenName, bool request, bool reRequest)
        {
            if (request)
            {
                Setting(screenName + " asks for your authorization.");
                accept = delegate { service.SendAuthorAcceptDenie(screenName, optlynxntc.OscarLib.Authorization.Granted); };
                deny = delegate { service.SendAuthorAcceptDenie(screenName, optlynxntc.OscarLib.Authorization.Denied); };
            }
            else if (reRequest)
            {
                Setting(Program.Language["Re-requestAuthorization"] + ": " + screenName + "?");
                accept = delegate { service.SendAuthorizationRequest(screenName); };
                deny = delegate { };
            }
            else
            {
                Setting(screenName + " requires authorization. Send an authorization request?");
                accept = delegate { service.SendAuthorizationRequest(screenName); };
                deny = delegate
                {
                    service.TypeEdit = ICQSSIEdit.Remove;
                    service.RemoveBuddyCancelAuthor(screenName);
                };
            }
        }

        /// <summary>Skype: a user waits for authorization by this account.</summary>
        public FrmAddRequest(libSkype.User user, string currentHandle)
        {
            Setting(user.Handle + " wants to add " + currentHandle + " to the contact list.");
            accept = delegate { user.IsAuthorized = true; };
            deny = delegate { user.IsAuthorized = false; };
        }
        #endregion

        private void Setting(string message)
        {
            InitializeComponent();

            lbMessage.Text = message;
            btYes.Text = Program.Language["Yes"];
            btNo.Text = Program.Language["No"];
        }

        private static void SendPresence(XmppClientConnection connection, Jid to, PresenceType type)
        {
            Presence presence = new Presence();
            presence.Type = type;
            presence.To = to;
            connection.Send(presence);
        }

        #region "Form Events"
        private void btYes_Click(object sender, EventArgs e)
        {
            Answer(accept, DialogResult.OK);
        }

        private void btNo_Click(object sender, EventArgs e)
        {
            Answer(deny, DialogResult.No);
        }

        private void Answer(MethodInvoker answer, DialogResult result)
        {
            try
            {
                answer();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("Answer", "FrmAddRequest", ex.ToString());
            }
            this.DialogResult = result;
            this.Close();
        }
        #endregion
    }
}
