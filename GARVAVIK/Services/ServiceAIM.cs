/*
 * Wraps one AIM account's AccCoreLib session for the messenger's main form. The constructor sets
 * the server host and port, attaches the session event handlers and signs on, and from then on the
 * library drives the class through those handlers. The handlers copy server state into the shared
 * Program.contact store, into the FrmMain contact tree tvContacts (whose node layout depends on
 * mainForm.SortType) and into conversation tabs of mainForm.formConversation. Public methods let
 * the UI change status, block, add or remove buddies, send IMs and typing notices, set the icon
 * and log out. State shared across calls includes the last IM session, a typing flag that IM
 * traffic sets, a group field that add and list events reuse, and a mail counter that is static
 * and so shared by every instance.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using AccCoreLib;
using System.Runtime.InteropServices;
using System.IO;

namespace GARVAVIK.Services
{
    public class ServiceAIM 
    {
        /// <summary>
        /// The password is used once, by SignOn in the constructor. accountAIM is the key for every
        /// Program.account lookup and is part of every tab and tree-node key, so it must match the
        /// name the account was registered under.
        /// </summary>
        private string accountAIM, passAIM;
        private FrmMain mainForm;
        /// <summary>
        /// PreserveSig = false makes the marshaller turn a failing HRESULT into a thrown exception
        /// and hand the out parameter back as the result.
        /// </summary>
        [DllImport("acccore.dll", EntryPoint = "#111", PreserveSig = false)]
        private static extern void AccCreateSession(
        [MarshalAs(UnmanagedType.LPStruct)] Guid riid,
        [MarshalAs(UnmanagedType.IDispatch)] out object session);
        /// <summary>
        /// The library session. It is created in the constructor and every public method calls
        /// through it. Most of those methods catch and log what it throws; LogOut does not.
        /// </summary>
        private AccSession aSession = null;
        /// <summary>
        /// Buddy-list group most recently touched. s_OnBuddyListChange and DisplayBuddyLocations
        /// leave it at the last group they visit, and s_OnBuddyAdded sets it to the new buddy's
        /// group. AddContact inserts into it whenever the list has more than one group.
        /// </summary>
        private IAccGroup group = null;
        /// <summary>
        /// Last IM session seen. Sending, receiving and sendMessAIM each overwrite it.
        /// </summary>
        private IAccImSession ims = null;
        /// <summary>
        /// Tab that showed the most recently received IM. When s_OnUserChange has to create a
        /// contact for a stranger, it attaches that contact to this tab's ci.
        /// </summary>
        private GARVAVIK.Controls.TabPageAIM messageForm = null;

        /// <summary>
        /// Value taken from the latest mail-status alert. LogOut resets it to 0.
        /// </summary>
        public int newMail = 0;

        /// <summary>
        /// Stays 0 until an IM is sent or received through this instance, and then stays 1.
        /// SendTypingNotify returns early while it is 0, so no typing notices go out before the
        /// first message.
        /// </summary>
        private int intNumTyping = 0;
        /// <summary>
        /// Name of the last user whose buddy icon could not be decoded from the cached property.
        /// aSession_OnBartItemRequestPropertyResult sends later icon data to that user, or to
        /// pbAvatar if the name is the account itself. Only one name is kept, so a second failure
        /// before the data arrives redirects it.
        /// </summary>
        private string strContacIconFail;

        /// <summary>
        /// Current account status. It is Connecting during sign-on, Available or Offline after
        /// s_OnStateChange, and whatever SetStatusAccount last applied. Status exposes it.
        /// </summary>
        [NonSerialized]
        private AIMAccountStatus status;
        /// <summary>
        /// Block state read back from the server after the last BlockContact call. BlockState
        /// exposes it.
        /// </summary>
        [NonSerialized]
        private AIMBlockContact _block;
        /// <summary>
        /// Set to Add after a buddy addition succeeds. Type exposes it.
        /// </summary>
        [NonSerialized]
        private AIMType _type;

        /// <summary>
        /// Keeps the account and the main form, creates the session with its preference hook
        /// (which holds the server of the AIM settings page), attaches the session event handlers
        /// below and starts signing on; s_OnStateChange gets the outcome. Errors are reported to
        /// the user rather than thrown to the caller.
        /// </summary>
        public ServiceAIM(FrmMain _mainForm, string _accountAIM, string _passAIM)
        {
            // Anything thrown below lands in the catch: missing settings, a non-numeric port that
            // int.Parse rejects (for example "abc" throws FormatException), or a library error.
            // The user then sees the message text in a box instead of an exception.
            try
            {
                this.mainForm = _mainForm;
                this.accountAIM = _accountAIM;
                this.passAIM = _passAIM;
                this.aSession = new AccSession();
                // The hook is installed first because the host and port are written through it at
                // 73–75, and those values must be in place before SignOn runs.
                this.aSession.PrefsHook = new PreHooks();
                // All handlers are attached before SignOn so the events it triggers, the first
                // being the state change to online or offline, reach this instance.
                this.aSession.OnStateChange += s_OnStateChange;
                this.aSession.OnUserChange += s_OnUserChange;
                this.aSession.OnSessionChange += aSession_OnSessionChange;
                this.aSession.BeforeImSend += s_BeforeImSend;
                this.aSession.BeforeImReceived += s_BeforeImReceived;
                this.aSession.OnInputStateChange += s_OnInputStateChange;
                this.aSession.OnAlertReceived += s_OnAlertReceived;
                this.aSession.OnBuddyListChange += s_OnBuddyListChange;
                this.aSession.OnBuddyAdded += s_OnBuddyAdded;
                this.aSession.OnBuddyRemoved += s_OnBuddyRemoved;
                this.aSession.OnImSendResult += s_OnImSendResult;
                this.aSession.OnUserRequestPropertyResult += s_OnUserRequestPropertyResult;
                this.aSession.OnBartItemRequestPropertyResult += aSession_OnBartItemRequestPropertyResult;
                this.aSession.OnNewSecondarySession += s_OnNewSecondarySession;
                this.aSession.OnSecondarySessionChange += s_OnSecondarySessionChange;
                this.aSession.OnSecondarySessionStateChange += s_OnSecondarySessionStateChange;

                // Sign-on needs both the AIM host and port.
                if (string.IsNullOrEmpty(Program.configInfo.PageAIM.AuHost) || string.IsNullOrEmpty(Program.configInfo.PageAIM.AuPort))
                    throw new Exception(Program.Language["CantNotConnectToServerPlease"]);
                // The host and port are written as library preferences. The port goes in as an
                // int, and the host as the configured string.
                IAccPreferencesHook prefs = this.aSession.PrefsHook;
                prefs.SetValue("aimcc.connect.host.address", Program.configInfo.PageAIM.AuHost);
                prefs.SetValue("aimcc.connect.host.port", int.Parse(Program.configInfo.PageAIM.AuPort));
                this.aSession.Identity = accountAIM;
                // Stays Connecting until s_OnStateChange moves it to Available or Offline.
                this.status = AIMAccountStatus.Connecting;
                // The password is handed over here. The result does not come back from this call;
                // it arrives later through s_OnStateChange.
                this.aSession.SignOn(passAIM);
            }
            catch (Exception ex)
            {
                OMMessageBox msgBox = new OMMessageBox();
                msgBox.Show(mainForm, ex.Message, "AIM" + Program.Language["Service"]);
                // The account is marked Disconnected and closed only if Program.account knows it.
                // An account that was never registered gets the message box alone.
                if (Program.account.Contains(Service.AIM, _accountAIM))
                {
                    Program.account[_accountAIM, Service.AIM].ConnectionState = ConnectionState.Disconnected;
                    mainForm.ServiceOnClose(Service.AIM, _accountAIM);
                }
            }
        }

        /// <summary>
        /// Online: the service joins chattingAIMAccount, the account is Connected and the buddy
        /// list is shown; the contacts' states follow as user changes. Offline: the reason, if it
        /// is an error, is shown and the service is closed.
        /// </summary>
        private void s_OnStateChange(AccSession session, AccSessionState state, AccResult hr)
        {
            if (state == AccSessionState.ACCSTATE_ONLINE)
            {
                // The guard keeps an existing entry for this account name instead of adding a
                // second one.
                if (!mainForm.chattingAIMAccount.ContainsKey(accountAIM))
                    mainForm.chattingAIMAccount.Add(accountAIM, this);
                Program.account[accountAIM, Service.AIM].ConnectionState = ConnectionState.Connected;
                status = AIMAccountStatus.Available;
                // Index 0 is the sign-on mode. Every buddy starts Offline and the tree is built in
                // mode 0, and the presence events that follow set real states.
                DisplayBuddyLocations(0);
                // Uploads the configured avatar only after the session is online. An empty avatar
                // path leaves the icon unchanged.
                SetBuddyIcon();
            }
            else if (state == AccSessionState.ACCSTATE_OFFLINE)
            {
                status = AIMAccountStatus.Offline;
                // The service is closed first and any reason is shown after. ErrorReturn gives
                // null for a clean sign-off, so a normal logout shows no box.
                mainForm.ServiceOnClose(Service.AIM, accountAIM);
                string strMess = ErrorReturn(hr);
                if (strMess != null)
                {
                    OMMessageBox msgBox = new OMMessageBox();
                    msgBox.Show(mainForm, strMess, "AIM" + Program.Language["Service"]);
                }
            }
        }
        
        /// <summary>
        /// Turns a library result into a user message. It returns null for success and for any code
        /// not listed below, so callers use null to mean "nothing to show". Example:
        /// ACCERR_TRANSLATOR_SIGNINREJECTED gives Program.Language["PasswordInvalid"].
        /// ACCERR_NOTSIGNEDIN is the only case with fixed English text rather than a language
        /// lookup.
        /// </summary>
        private string ErrorReturn(AccResult accResult)
        {
            string strMessError = null;
            AccResult hr = accResult;
            if (hr == AccResult.ACCRESULT_SUCCESS)
            {
                return strMessError = null;
            }
            switch (hr)
            {
                case AccResult.ACCRESULT_FAILURE:
                    strMessError = Program.Language["UserInvalid"];
                    break;
                case AccResult.ACCERR_TRANSLATOR_SIGNINREJECTED:
                    strMessError = Program.Language["PasswordInvalid"];
                    break;
                case AccResult.ACCERR_TRANSLATOR_TRANSLATORERROR:
                    strMessError = Program.Language["CouldNotLoginUserHasLimited"];
                    break;
                case AccResult.ACCERR_NOTSIGNEDIN:
                    strMessError = "User is not login";
                    break;
                case AccResult.ACCERR_TRANSLATOR_IMDOWNEDCHECKEDOUT:
                    strMessError = Program.Language["YouCannotChatWithBlockedContact"];
                    break;
                case AccResult.ACCERR_TRANSLATOR_UNABLETOCONNECT:
                    strMessError = Program.Language["CannotConnectToServer"];
                    break;
                // An unlisted failure code returns null, so callers treat it like success and show
                // nothing.
                default:
                    return strMessError;
            }
            return strMessError;
        }

        #region EVENTS

        /// <summary>
        /// Reacts to a buddy's presence change, using the old and new user snapshots. A change from
        /// online to offline either marks a blocked buddy with the block icon and stops, or raises
        /// the offline alert and marks the contact Offline. A change to online or above raises the
        /// online alert when the buddy was offline. It then either updates the buddy through
        /// BuddyStatus or, if the buddy is not on the server list, creates a new contact for it.
        /// </summary>
        private void s_OnUserChange(AccCoreLib.AccSession session, IAccUser oldUser, IAccUser newUser, AccUserProp property, AccResult hr)
        {
            AccUserState oldState = (AccUserState)oldUser.get_Property(AccUserProp.ACCUSER_PROP_STATE);
            AccUserState newState = (AccUserState)newUser.get_Property(AccUserProp.ACCUSER_PROP_STATE);
            // Every presence change also asks for the buddy's icon. The answer arrives in
            // s_OnUserRequestPropertyResult, which stores it as the contact's avatar.
            newUser.RequestProperty(AccUserProp.ACCUSER_PROP_BARTICON);
          
            if (newState == AccUserState.ACCUSERSTATE_OFFLINE)
            {
                // The >= test relies on the enum order. ONLINE and every state numbered above it
                // count as present, so only a real online-to-offline change goes further.
                if (oldState >= AccUserState.ACCUSERSTATE_ONLINE) {
                    // This comparison ignores case, so the account's own offline event skips
                    // alerts and block handling. It still reaches the status update at 211.
                    if (oldUser.Name.ToLower() != accountAIM.ToLower()) {
                        if ((bool)newUser.get_Property(AccUserProp.ACCUSER_PROP_BLOCKED)) {
                            string gtemp = "";
                            switch (mainForm.SortType)
                            {
                                case (int)SortType.Service:
                                    gtemp = "AIM";
                                    break;
                                case (int)SortType.Status:
                                    gtemp = Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].Status.ToString();
                                    break;
                                case (int)SortType.Group:
                                    gtemp = Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].Group;
                                    break;
                                default:
                                    mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ImageKey = "AIM_block";
                                    mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].SelectedImageKey = "AIM_block";
                                    break;
                            }
                            if (mainForm.tvContacts.Nodes.ContainsKey(gtemp))
                            {
                                // In status sort the existence check uses the recorded status
                                // name; a contact that was online sits under "Online".
                                if (mainForm.SortType == (int)SortType.Status)
                                    gtemp = "Online";
                                mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ImageKey = "AIM_block";
                                mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].SelectedImageKey = "AIM_block";
                            }
                            // A blocked buddy is marked Offline but not passed to OfflineContacts.
                            // It keeps its tree position with the block icon.
                            if (Program.contact.Contains(oldUser.Name, Program.account[accountAIM, Service.AIM]))
                                Program.contact[oldUser.Name, Program.account[accountAIM, Service.AIM]].Status = ContactStatus.Offline;
                            return;
                        }

                        // The offline pop-up appears only when the user turned it on.
                        if (Program.configInfo.AlertContactOffline.AlertMess)
                        {
                            FrmStatusAlert aler = new FrmStatusAlert(newUser.Name, Service.AIM, ContactStatus.Offline);
                            aler.Show();
                        }

                        // The else belongs to the inner if. When formConversation exists, the
                        // visible one is activated, otherwise the main form is. When
                        // formConversation is null, neither is activated.
                        if (mainForm.formConversation != null)
                            if (mainForm.formConversation.Visible)
                                mainForm.formConversation.Activate();
                            else
                                mainForm.Activate();
                    }
                    // Reached for any buddy that was online, including the account's own name.
                    // OnServer is set and the contact is handed to the main form's
                    // OfflineContacts.
                    if (Program.contact.Contains(oldUser.Name, Program.account[accountAIM, Service.AIM]))
                    {
                        Program.contact[oldUser.Name, Program.account[accountAIM, Service.AIM]].Status = ContactStatus.Offline;

                        Program.contact[oldUser.Name, Program.account[accountAIM, Service.AIM]].OnServer = true;   
                        mainForm.OfflineContacts(Program.contact[oldUser.Name, Program.account[accountAIM, Service.AIM]]);
                    }
                }
            }
            else if (newState >= AccUserState.ACCUSERSTATE_ONLINE)
            {
                // This check compares case-sensitively. Events about the account itself are
                // skipped.
                if (newUser.Name != accountAIM)
                {
                    if (oldState == AccUserState.ACCUSERSTATE_OFFLINE)
                    {
                        if (Program.configInfo.AlertContactOnline.AlertMess)
                        {
                            FrmStatusAlert aler = new FrmStatusAlert(newUser.Name, Service.AIM, ContactStatus.Online);
                            aler.Show();
                        }

                        if (mainForm.formConversation != null)
                            if (mainForm.formConversation.Visible)
                                mainForm.formConversation.Activate();
                            else
                                mainForm.Activate();
                    }

                    // GetBuddyByName serves as a membership test. If it throws, the user is not on
                    // the server list and the catch creates a contact for it.
                    IAccBuddyList buddyList = aSession.BuddyList;
                    try {
                        buddyList.GetBuddyByName(newUser.Name);
                        // The profile request feeds the "name ( profile )" tree label built in
                        // s_OnUserRequestPropertyResult.
                        newUser.RequestProperty(AccUserProp.ACCUSER_PROP_PROFILE);
                        BuddyStatus(session, oldUser, newUser, property, hr);
                    }
                    catch (Exception) {
                        string _Block = "UnBlock";
                        // The arguments follow the new-contact form in DisplayBuddyLocations: the
                        // screen name twice, the marker "UnBlock", group "Others" and the library
                        // user object. This contact is created Online, not Offline.
                        ContactInfo contact = new ContactInfo(Program.account[accountAIM, Service.AIM], newUser.Name, "", newUser.Name, _Block, "", "", "Others", newUser);
                        contact.OnServer = true;
                        contact.Status = ContactStatus.Online;
                        Program.contact.Add(contact);
                        // The new contact is attached to the tab of the last received IM, which is
                        // the usual source of a message from a stranger.
                        messageForm.ci = contact;
                    } 

                }
            }
        }

        /// <summary>
        /// Remembers the IM session and allows typing notices from now on. The outgoing IM itself
        /// is left unchanged.
        /// </summary>
        private void s_BeforeImSend(AccCoreLib.IAccSession session, AccCoreLib.IAccImSession imSession, AccCoreLib.IAccParticipant recipient, AccCoreLib.IAccIm im)
        {
            ims = imSession;
            intNumTyping = 1;
        }

        /// <summary>
        /// Same as for sending: a received IM also turns typing notices on. The IM is shown in the
        /// sender's tab, keyed account + sender as FrmMain.Chat keys it: an open tab, a tab kept in
        /// tabItemCollection, or a new one; the conversation window is shown if it is hidden.
        /// </summary>
        private void s_BeforeImReceived(AccCoreLib.IAccSession session, AccCoreLib.IAccImSession imSession, AccCoreLib.IAccParticipant recipient, AccCoreLib.IAccIm im)
        {
            ims = imSession;
            intNumTyping = 1;
            try
            {
                // The tab key follows FrmMain.Chat: account then sender, with no separator.
                // Example: account "me" and sender "bob" give "mebob".
                string key = accountAIM + recipient.Name;
                string name = recipient.Name;
                // The label prefers the stored contact's ScreenName and falls back to the raw
                // sender name when the contact is unknown or the ScreenName is empty.
                if (Program.contact.Contains(recipient.Name, Program.account[accountAIM, Service.AIM]) && !string.IsNullOrEmpty(Program.contact[recipient.Name, Program.account[accountAIM, Service.AIM]].ScreenName))
                    name = Program.contact[recipient.Name, Program.account[accountAIM, Service.AIM]].ScreenName;
                // A tab that was closed but kept in tabItemCollection is moved back into
                // tabConversation and removed from the store. That keeps one tab per key, with its
                // history.
                if (mainForm.formConversation.tabItemCollection.Items.ContainsKey(key) && !mainForm.formConversation.tabConversation.Items.ContainsKey(key))
                {
                    mainForm.formConversation.tabConversation.Items.Add(mainForm.formConversation.tabItemCollection.Items[key]);
                    mainForm.formConversation.tabItemCollection.Items.RemoveByKey(key);
                }
                if (mainForm.formConversation.tabConversation.Items.ContainsKey(key))
                    messageForm = (GARVAVIK.Controls.TabPageAIM)mainForm.formConversation.tabConversation.Items[key];
                else
                {
                    messageForm = new GARVAVIK.Controls.TabPageAIM(this, mainForm, accountAIM, recipient.Name, name);
                    messageForm.Title = name + " (AIM)";
                    messageForm.Name = key;
                    mainForm.formConversation.tabConversation.Items.Add(messageForm);
                    // Only a newly created tab is selected. A message for a tab that is already
                    // open does not switch the user's current tab.
                    mainForm.formConversation.tabConversation.SelectedItem = messageForm;
                }
                messageForm.AddMessage(name, im.Text);
                if (!mainForm.formConversation.Visible)
                    mainForm.formConversation.Show();
            }
            catch (Exception oExc)
            {
                // Failures are logged rather than shown, so a broken incoming message never raises
                // a box.
                Program.SaveExceptionError("s_BeforeImReceived", "Service AIM", oExc.ToString());
            }
        }

        /// <summary>
        /// The sender's tab, if open, shows that he is typing until his input is empty again.
        /// </summary>
        private void s_OnInputStateChange(AccSession session, IAccImSession imSession, string userName, AccImInputState state)
        {
            // Only a tab that is already open reacts; a typing notice never opens one. Any input
            // state other than EMPTY counts as typing.
            if (mainForm.formConversation.tabConversation.Items.ContainsKey(accountAIM + userName))
                ((UsCtrTabpage)mainForm.formConversation.tabConversation.Items[accountAIM + userName].Controls[0]).SetStatusOnline(state != AccImInputState.ACCIMINPUTSTATE_EMPTY);
        }

        /// <summary>
        /// Static, so the last value seen is shared by every ServiceAIM instance. LogOut resets it.
        /// </summary>
        private static int oldMail = 0;
        private void s_OnAlertReceived(AccCoreLib.IAccSession session,AccCoreLib.IAccAlert alert)
        {
            if (alert.type == AccAlertType.ACCALERT_MAIL_STATUS)
            {
                // The raw alert value is cast to int and published as newMail. Trace: a first
                // alert of 3 with oldMail 0 shows "Youhave"+"3"+"UnreadMessage". A next alert of 5
                // shows 5−3=2 with "NewEmail". A later 4 shows nothing, and oldMail becomes 4.
                newMail = (int)alert.get_Property(1001);
                // A value of 0 or less leaves oldMail unchanged, so the next positive value is
                // compared with the last positive one.
                if (newMail > 0)
                {
                    if (oldMail == 0)
                    {
                        // BeginInvoke queues the pop-up on the main form's UI thread and returns
                        // without waiting. The alert can therefore come from any thread.
                        mainForm.BeginInvoke(new mailAlertDelegate(mailAlert), new object[] { Program.Language["Youhave"] + newMail.ToString() + Program.Language["UnreadMessage"] });
                    }
                    else
                    {
                        if (newMail > oldMail)
                        {
                            int Sub = newMail - oldMail;
                            mainForm.BeginInvoke(new mailAlertDelegate(mailAlert), new object[] { Program.Language["Youhave"] + Sub.ToString() + Program.Language["NewEmail"] });
                        }
                    }

                    oldMail = newMail;
                }
            }
        }
        
        private delegate void mailAlertDelegate(string str);
        /// <summary>
        /// Runs on the UI thread through BeginInvoke. It shows the pop-up only when e-mail alerts
        /// are turned on in the settings.
        /// </summary>
        private void mailAlert(string str)
        {
            if (Program.configInfo.AlertReceiveEmail.AlertMess)
            {
                FrmEmailAlert emailalert = new FrmEmailAlert(Service.AIM, accountAIM, str);
                emailalert.Show();
            }
        }
        
        /// <summary>
        /// Walks every group and buddy of the server list. Its lasting effect is that group ends at
        /// the last group, or stays unchanged when the list has no groups. AddContact later inserts
        /// into that group.
        /// </summary>
        private void s_OnBuddyListChange(AccCoreLib.IAccSession session, AccCoreLib.IAccBuddyList buddyList, AccCoreLib.AccBuddyListProp property)
        {
            IAccBuddyList buddyLists = aSession.BuddyList;
            for (int i = 0; i < buddyLists.GroupCount; i++)
            {
                group = buddyLists.GetGroupByIndex(i);
               
                for (int l = 0; l < group.BuddyCount; l++)
                {
                    IAccUser buddys = group.GetBuddyByIndex(l);         
                }
            }
        }
        
        /// <summary>
        /// Only successful additions are handled here. The group is remembered and the list is
        /// rebuilt with index 1, so buddies already known keep their state while the new one starts
        /// Offline.
        /// </summary>
        private void s_OnBuddyAdded(AccCoreLib.IAccSession session, AccCoreLib.IAccGroup _group, AccCoreLib.IAccUser user, int position, AccCoreLib.AccResult hr)
        {
            if (hr == AccResult.ACCRESULT_SUCCESS)
            {
                group = _group;
                DisplayBuddyLocations(1);
                _type = AIMType.Add;
            }

        }
        
        /// <summary>
        /// Handles the result of a removal. A result below ACCRESULT_SUCCESS, which relies on
        /// numeric enum order, shows the failure box and drops the buddy from the tree and the
        /// contact store. Among other results, only ACCERR_TRANSLATOR_RECVIMJOINFAILURE does the
        /// same with a fixed English message. A successful removal matches no case and changes
        /// nothing here.
        /// </summary>
        private void s_OnBuddyRemoved(AccCoreLib.IAccSession session, AccCoreLib.IAccGroup group, AccCoreLib.IAccUser user, AccCoreLib.AccResult hr)
        {
            if (hr < AccResult.ACCRESULT_SUCCESS)
            {
                OMMessageBox msgBox = new OMMessageBox();
                msgBox.Show(mainForm, Program.Language["CanNotAddContact"], "AIM" + Program.Language["Service"]);
                string gtemp = "";
                switch (mainForm.SortType)
                {
                    case (int)SortType.Service:
                        gtemp = "AIM";
                        break;
                    case (int)SortType.Status:
                        // In status sort, Away and every other non-Offline status are looked up
                        // under the "Online" node.
                        if (Program.contact[user.Name, Program.account[accountAIM, Service.AIM]].Status == ContactStatus.Offline)
                        {
                            gtemp = "Offline";
                        }
                        else
                        {
                            gtemp = "Online";
                        }
                        break;
                    case (int)SortType.Group:
                        gtemp = Program.contact[user.Name, Program.account[accountAIM, Service.AIM]].Group;
                        break;
                    // In the default sort the node is at the root. It is removed there and the
                    // method returns before the grouped lookup.
                    default:
                        if (mainForm.tvContacts.Nodes.ContainsKey(user.Name + "@" + accountAIM + ".AIM"))
                        {
                            mainForm.tvContacts.Nodes[user.Name + "@" + accountAIM + ".AIM"].Remove();
                            if (Program.contact.Contains(user.Name, Program.account[accountAIM, Service.AIM]))
                            {
                                Program.contact.Remove(Program.contact[user.Name, Program.account[accountAIM, Service.AIM]]);
                            }
                        }
                        return;
                }
                if (mainForm.tvContacts.Nodes[gtemp].Nodes.ContainsKey(user.Name + "@" + accountAIM + ".AIM"))
                {
                    mainForm.tvContacts.Nodes[gtemp].Nodes[user.Name + "@" + accountAIM + ".AIM"].Remove();
                    // The contact is removed only when its tree node was found. A buddy with no
                    // node stays in Program.contact.
                    if (Program.contact.Contains(user.Name, Program.account[accountAIM, Service.AIM]))
                    {
                        Program.contact.Remove(Program.contact[user.Name, Program.account[accountAIM, Service.AIM]]);
                    }
                }

            }
            else
            {
                switch (hr)
                {
                    case AccResult.ACCERR_TRANSLATOR_RECVIMJOINFAILURE:
                        OMMessageBox msgBox = new OMMessageBox();
                        // This overload gets no owner window, unlike the other boxes in this
                        // class, which pass mainForm.
                        msgBox.Show("Cannot add contact, please check Screenname try again.", "AIM" + Program.Language["Service"]);
                        string gtemp = "";
                        switch (mainForm.SortType)
                        {
                            case (int)SortType.Service:
                                gtemp = "AIM";
                                break;
                            case (int)SortType.Status:
                                if (Program.contact[user.Name, Program.account[accountAIM, Service.AIM]].Status == ContactStatus.Offline)
                                {
                                    gtemp = "Offline";
                                }
                                else
                                {
                                    gtemp = "Online";
                                }
                                break;
                            case (int)SortType.Group:
                                gtemp = Program.contact[user.Name, Program.account[accountAIM, Service.AIM]].Group;
                                break;
                            default:
                                if (mainForm.tvContacts.Nodes.ContainsKey(user.Name + "@" + accountAIM + ".AIM"))
                                {
                                    mainForm.tvContacts.Nodes[user.Name + "@" + accountAIM + ".AIM"].Remove();
                                    if (Program.contact.Contains(user.Name, Program.account[accountAIM, Service.AIM]))
                                    {
                                        Program.contact.Remove(Program.contact[user.Name, Program.account[accountAIM, Service.AIM]]);
                                    }
                                }
                                return;
                        }
                        if (mainForm.tvContacts.Nodes[gtemp].Nodes.ContainsKey(user.Name + "@" + accountAIM + ".AIM"))
                        {
                            mainForm.tvContacts.Nodes[gtemp].Nodes[user.Name + "@" + accountAIM + ".AIM"].Remove();
                            if (Program.contact.Contains(user.Name, Program.account[accountAIM, Service.AIM]))
                            {
                                Program.contact.Remove(Program.contact[user.Name, Program.account[accountAIM, Service.AIM]]);
                            }
                        }
                        break;
                }
            }
        }
        
        /// <summary>
        /// A failed send is both shown and logged. Successful sends and unmapped codes produce null
        /// and do nothing.
        /// </summary>
        private void s_OnImSendResult(AccCoreLib.IAccSession session, AccCoreLib.IAccImSession imSession, AccCoreLib.IAccParticipant recipient, AccCoreLib.IAccIm im, AccCoreLib.AccResult hr)
        {
            string strMess = ErrorReturn(hr);
            if (strMess != null)
            {
                OMMessageBox msgBox = new OMMessageBox();
                msgBox.Show(mainForm, strMess, "AIM" + Program.Language["Service"]);
                Program.SaveExceptionError("OnIMSendResult", "Service AIM", strMess);
            }
        }
        
        /// <summary>
        /// Receives answers to property requests. Errors are shown in a box. A profile becomes the
        /// tree label, and a buddy icon becomes the contact's avatar, with a retry through the raw
        /// data when decoding fails.
        /// </summary>
        private void s_OnUserRequestPropertyResult(AccCoreLib.IAccSession session, AccCoreLib.IAccUser user, AccCoreLib.AccUserProp property, int transId, AccCoreLib.AccResult hr, object propertyValue)
        {
            string strMess = ErrorReturn(hr);
            
            if (strMess != null)
            {
                OMMessageBox msgBox = new OMMessageBox();
                msgBox.Show(mainForm, strMess, "AIM" + Program.Language["Service"]);
            }
            else
            {
                if (property == AccUserProp.ACCUSER_PROP_PROFILE)
                {
                    IAccIm objRequestResult = (IAccIm)propertyValue;
                    string chatScreen = null;
                    if (objRequestResult != null)
                    {
                        // The profile arrives as HTML. Example: "<b>Hi</b> &amp; bye" becomes "Hi
                        // & bye", and bob's node text becomes "bob ( Hi & bye )". A profile that
                        // is empty after stripping and trimming leaves the label as it was.
                        if (!string.IsNullOrEmpty(HTMLConvert(objRequestResult.Text).Trim()))
                        {
                            chatScreen = HTMLConvert(objRequestResult.Text).Trim();
                            
                            string gtemp1 = "";
                            switch (mainForm.SortType)
                            {
                                case (int)SortType.Service:
                                    gtemp1 = "AIM";
                                    break;
                                case (int)SortType.Status:
                                    // In status sort the node name is the stored status's
                                    // ToString. This assumes a node of that exact name exists
                                    // under the tree root.
                                    gtemp1 = Program.contact[user.Name, Program.account[accountAIM, Service.AIM]].Status.ToString();
                                    break;
                                case (int)SortType.Group:
                                    gtemp1 = Program.contact[user.Name, Program.account[accountAIM, Service.AIM]].Group;
                                    break;
                                default:
                                    mainForm.tvContacts.Nodes[user.Name + "@" + accountAIM + ".AIM"].Text = user.Name + " ( " + chatScreen + " )";
                                    return;
                            }
                            mainForm.tvContacts.Nodes[gtemp1].Nodes[user.Name + "@" + accountAIM + ".AIM"].Text = user.Name + " ( " + chatScreen + " )";
                            return;
                        }
                    }
                }
                else if (property == AccUserProp.ACCUSER_PROP_BARTICON)
                {
                    if (propertyValue != null)
                    {
                        // The icon is read again from the user's cached property. propertyValue
                        // only has to be non-null.
                        IAccBartItem contactIcon = (IAccBartItem)user.get_Property(AccUserProp.ACCUSER_PROP_BARTICON);
                        if (contactIcon != null)
                        {
                            try
                            {
                                // Only buddy-icon items are decoded. Other item types are ignored
                                // without a retry.
                                if ((AccBartItemType)contactIcon.get_Property(AccBartItemProp.ACCBARTITEM_PROP_TYPE) == AccBartItemType.ACCBARTITEMTYPE_BARTTYPE_BUDDYICON)
                                {
                                    byte[] byteAva = (byte[])contactIcon.get_Property(AccBartItemProp.ACCBARTITEM_PROP_DATA);
                                    Stream stream1 = new MemoryStream(byteAva, 0, byteAva.Length);
                                    Image imageContact = Image.FromStream(stream1);

                                    // The account's own icon is not stored among the contacts.
                                    // Other users' images replace the avatar and refresh the
                                    // conversation window.
                                    if (user.Name != accountAIM)
                                    {
                                        Program.contact[user.Name, Program.account[accountAIM, Service.AIM]].Avatar = imageContact;
                                        mainForm.formConversation.refreshAvata();
                                    }
                                }
                            }
                            catch (Exception)
                            {
                                // Decoding failed, so the user is remembered and the raw data is
                                // requested. The bytes then arrive in
                                // aSession_OnBartItemRequestPropertyResult, which uses this name
                                // to choose the target.
                                strContacIconFail = user.Name;
                                contactIcon.RequestProperty(AccBartItemProp.ACCBARTITEM_PROP_DATA);
                            }
                        }
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// When the session's contact-list item changes, its file name is requested. The answer
        /// reaches aSession_OnBartItemRequestPropertyResult, which acts only on DATA, so a
        /// file-name answer has visible effect only when it carries an error.
        /// </summary>
        private void aSession_OnSessionChange(AccSession session, AccSessionProp prop)
        {
            if (prop == AccSessionProp.ACCSESSION_PROP_CONTACTLISTBART)
            {
                IAccBartItem myBartIcon = (IAccBartItem)session.get_Property(AccSessionProp.ACCSESSION_PROP_CONTACTLISTBART);
                myBartIcon.RequestProperty(AccBartItemProp.ACCBARTITEM_PROP_FILE_NAME);
            }
        }
        
        /// <summary>
        /// Receives raw item data requested after a failed icon decode. The image goes to pbAvatar
        /// when strContacIconFail is the account, and otherwise to that contact's avatar. The name
        /// is not cleared, so any later DATA result goes to the same target.
        /// </summary>
        private void aSession_OnBartItemRequestPropertyResult(AccCoreLib.IAccSession session, AccCoreLib.IAccBartItem bartItem, AccCoreLib.AccBartItemProp property, int transId, AccCoreLib.AccResult hr, object propertyValue)
        {
            string strMess = ErrorReturn(hr);
            if (strMess != null)
            {
                OMMessageBox msgBox = new OMMessageBox();
                msgBox.Show(mainForm, strMess, "AIM" + Program.Language["Service"]);
            }
            else if (property == AccBartItemProp.ACCBARTITEM_PROP_DATA)
            {
                // This assumes the DATA value is a byte array. Image.FromStream throws for bytes
                // that are not an image, and no catch here handles that.
                byte[] byteAva = (byte[])propertyValue;
                Stream stream1 = new MemoryStream(byteAva, 0, byteAva.Length);
                Image newImage = Image.FromStream(stream1);
                if (!string.IsNullOrEmpty(strContacIconFail))
                {
                    if (strContacIconFail == accountAIM) mainForm.pbAvatar.Image = newImage;
                    if (strContacIconFail != accountAIM) Program.contact[strContacIconFail, Program.account[accountAIM, Service.AIM]].Avatar = newImage;
                }
            }
        }

        /// <summary>
        /// Attached in the constructor; it takes no action.
        /// </summary>
        private void s_OnNewSecondarySession(AccCoreLib.IAccSession session, AccCoreLib.IAccSecondarySession secondarySession, int serviceId)
        {
        }
        
        /// <summary>
        /// Attached in the constructor; it takes no action.
        /// </summary>
        private void s_OnSecondarySessionChange(AccCoreLib.IAccSession session, AccCoreLib.IAccSecondarySession secondarySession, int property)
        {
        }
        
        private void s_OnSecondarySessionStateChange(AccCoreLib.IAccSession session, AccCoreLib.IAccSecondarySession secondarySession, AccCoreLib.AccSecondarySessionState state, AccCoreLib.AccResult hr)
        {
            // Every secondary session that reaches the raw-pending state is accepted at once,
            // without asking the user.
            if (state == AccSecondarySessionState.ACCSESSST_RAWPENDING)
            {
                secondarySession.Accept();
            }
        }
        
        /// <summary>
        /// Order matters. The session signs off, the main form closes the account, and then local
        /// state is cleared. Both mail counters go back to 0, so after the next sign-on the first
        /// positive alert is reported in full as unread mail.
        /// </summary>
        public void LogOut()
        {
            aSession.SignOff();
            mainForm.ServiceOnClose(Service.AIM, accountAIM);
            status = AIMAccountStatus.Offline;
            newMail = oldMail = 0;
        }

        
        /// <summary>
        /// Rebuilds the local contact set from the server buddy list. At sign-on (index 0) every
        /// buddy starts Offline; the change events that follow set the real state. After an add
        /// (any other index) the buddies already known keep their state. Existing entries are
        /// updated in place, and the block marker is stored in NickName. New buddies go to "Others"
        /// with the marker as the fifth constructor argument. index 0 builds the tree with mode 0,
        /// any other value with mode 1. Like s_OnBuddyListChange, it leaves group at the last
        /// group. If anything throws, the error is logged and the tree is not built.
        /// </summary>
        private void DisplayBuddyLocations(int index)
        {          
            try
            {                
                IAccBuddyList buddyLists = aSession.BuddyList;
                for (int i = 0; i < buddyLists.GroupCount; i++)
                {
                    group = buddyLists.GetGroupByIndex(i);
                    for (int l = 0; l < group.BuddyCount; l++)
                    {                        
                        IAccUser buddys = group.GetBuddyByIndex(l);
                        // The requested state arrives later as presence change events. Those are
                        // what move each buddy out of the Offline state set below.
                        buddys.RequestProperty(AccUserProp.ACCUSER_PROP_STATE);
                        string _Block = "UnBlock";
                        // The server's blocked flag becomes the marker "Blocked" or "UnBlock",
                        // stored as NickName for known contacts.
                        if ((bool)buddys.get_Property(AccUserProp.ACCUSER_PROP_BLOCKED)) _Block = "Blocked"; else _Block = "UnBlock";
                        if (Program.contact.Contains(buddys.Name, Program.account[accountAIM, Service.AIM]))
                        {
                            if (index == 0)
                                Program.contact[buddys.Name, Program.account[accountAIM, Service.AIM]].Status = ContactStatus.Offline;
                            Program.contact[buddys.Name, Program.account[accountAIM, Service.AIM]].ScreenName = buddys.Name;
                            Program.contact[buddys.Name, Program.account[accountAIM, Service.AIM]].OnServer = true;
                            Program.contact[buddys.Name, Program.account[accountAIM, Service.AIM]].Tag = buddys;
                            Program.contact[buddys.Name, Program.account[accountAIM, Service.AIM]].NickName = _Block;
                        }
                        else
                        {
                            ContactInfo contact = new ContactInfo(Program.account[accountAIM, Service.AIM], buddys.Name.ToString(), "", buddys.Name, _Block, "", "", "Others", buddys);
                            contact.OnServer = true;
                            contact.Status = ContactStatus.Offline;
                            contact.Tag = buddys;
                            Program.contact.Add(contact);
                        }
                    }
                }
                if (index == 0)
                    mainForm.CreatTreeNode(0, Program.account[accountAIM, Service.AIM]);
                else
                    mainForm.CreatTreeNode(1, Program.account[accountAIM, Service.AIM]);
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("DisplayBuddyLocation", "Service AIM", oExc.ToString());
            }
        }

        /// <summary>
        /// Applies an online or away state to a buddy on the server list, after s_OnUserChange has
        /// checked membership. A mapped error in hr is shown and nothing changes. Otherwise the
        /// contact is marked Online and OnServer, and the tree node under the current sort gets its
        /// icon, text and colour.
        /// </summary>
        private void BuddyStatus(AccCoreLib.AccSession session, IAccUser oldUser, IAccUser newUser, AccUserProp property, AccResult hr)
        {
            try
            {
                string strMess = ErrorReturn(hr);
                if (strMess != null)
                {
                    OMMessageBox msgBox = new OMMessageBox();
                    msgBox.Show(mainForm, strMess, "AIM" + Program.Language["Service"]);
                    return;
                }
                AccUserState _state = (AccUserState)oldUser.get_Property(AccUserProp.ACCUSER_PROP_STATE);
                AccUserState _state2 = (AccUserState)newUser.get_Property(AccUserProp.ACCUSER_PROP_STATE);
                
                if (Program.contact.Contains(newUser.Name, Program.account[accountAIM, Service.AIM]))
                {     
                    // The status is set to Online before the sort lookup. In status sort gtemp is
                    // therefore normally "Online", and Away is written afterwards.
                    Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].Status = ContactStatus.Online;
                    Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].OnServer = true;
                }

                string gtemp = "";
                switch (mainForm.SortType)
                {
                    case (int)SortType.Service:
                        gtemp = "AIM";
                        break;
                    case (int)SortType.Status:
                        gtemp = Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].Status.ToString();
                        break;
                    case (int)SortType.Group:
                        gtemp = Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].Group;
                        break;
                    default:
                        // The main form gets the contact first, and then the root-level node is
                        // restyled. ACCUSERSTATE_ONLINE gets the online icon. AWAY gets the busy
                        // icon, status Away and a profile request. Other states keep their icon.
                        mainForm.OnlineContacts(Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]]);
                        if (_state2 == AccUserState.ACCUSERSTATE_ONLINE)
                        {
                            mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].Text = newUser.Name;
                            mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ImageKey = "AIM_online";
                            mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].SelectedImageKey = "AIM_online";
                        }
                        else if (_state2 == AccUserState.ACCUSERSTATE_AWAY)
                        {
                            newUser.RequestProperty(AccUserProp.ACCUSER_PROP_PROFILE);
                            mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].Text = newUser.Name;
                            mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ImageKey = "AIM_busy";
                            mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].SelectedImageKey = "AIM_busy";
                            // Away is written after OnlineContacts has run, so the main form
                            // handled the contact as Online.
                            Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].Status = ContactStatus.Away;
                        }
                        // The same fixed colour is used for every present buddy, online or away.
                        mainForm.tvContacts.Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ForeColor = System.Drawing.Color.FromArgb(153, 141, 72);
                        return;
                }
                if (mainForm.tvContacts.Nodes.ContainsKey(gtemp))
                {
                    // As in s_OnUserChange, the check uses the stored status name and the update
                    // uses the "Online" node.
                    if (mainForm.SortType == (int)SortType.Status)
                        gtemp = "Online";
                    mainForm.OnlineContacts(Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]]);
                    if (_state2 == AccUserState.ACCUSERSTATE_ONLINE)
                    {
                        mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ImageKey = "AIM_online";
                        mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].SelectedImageKey = "AIM_online";
                    }
                    else if (_state2 == AccUserState.ACCUSERSTATE_AWAY)
                    {
                        newUser.RequestProperty(AccUserProp.ACCUSER_PROP_PROFILE);
                        mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ImageKey = "AIM_busy";
                        mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].SelectedImageKey = "AIM_busy";
                        Program.contact[newUser.Name, Program.account[accountAIM, Service.AIM]].Status = ContactStatus.Away;
                    }
                    mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].Text = newUser.Name;
                    mainForm.tvContacts.Nodes[gtemp].Nodes[newUser.Name + "@" + accountAIM + ".AIM"].ForeColor = System.Drawing.Color.FromArgb(153, 141, 72);
                }

            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("BuddyStatus", "Service AIM", oExc.ToString());
            }
        }

        /// <summary>
        /// Turns HTML into plain text in one left-to-right pass. Tags from '&lt;' to the next
        /// '&gt;' are dropped, and entities from '&amp;' to the next ';' go through InsertEntity. A
        /// '&lt;' or '&amp;' with no closing character later stays as literal text. Null or empty
        /// input returns "". Example: "a&lt;b&gt;c&amp;lt;d" gives "ac&lt;d".
        /// </summary>
        protected string HTMLConvert(string htmlTag)
        {
            string textseen = "";
            char currentChar;
            int positionInString = 0;

            if (!string.IsNullOrEmpty(htmlTag))
            {
                for (positionInString = 0;
                    positionInString < htmlTag.Length; positionInString++)
                {
                    currentChar = htmlTag[positionInString];

                    switch (currentChar)
                    {
                        case '<':
                            //skip till >: its an html tag
                            int greaterposition = htmlTag.IndexOf(">", positionInString);
                            if (greaterposition < 0)
                            {
                                textseen += currentChar;
                                break;
                            }
                            string tagcontents3 =
                                htmlTag.Substring(positionInString + 1,
                                    greaterposition - positionInString - 1);

                            //skip html tag
                            positionInString = greaterposition;

                            break;
                        case '&':
                            //get text inbetween amp and semicolon: its an entity 
                            int semicolon = htmlTag.IndexOf(";", positionInString);
                            if (semicolon < 0)
                            {
                                textseen += currentChar;
                                break;
                            }
                            string entitycontents = htmlTag.Substring(positionInString + 1,
                                semicolon - positionInString - 1);

                            InsertEntity(entitycontents, ref textseen);

                            //skip text plus semicolon altogether
                            positionInString = semicolon;

                            break;

                        default:
                            textseen += currentChar;
                            break;
                    }//end switch		
                }

            }
            return textseen;

        }
      
        /// <summary>
        /// Appends the text for a named entity to the output built so far. Names are compared
        /// case-insensitively. An unknown name is appended back as "&amp;name;" in lower case, so
        /// unknown entities keep their form but not their case.
        /// </summary>
        protected void InsertEntity(string entitycontents, ref string htmlTag)
        {
            entitycontents = entitycontents.ToLower();

            if (entitycontents == "quot")
            { //quote
                htmlTag += "\"";
            }
            else if (entitycontents == "lt")
            { //less-than
                htmlTag += "<";
            }
            else if (entitycontents == "gt")
            { //greater-than
                htmlTag += ">";
            }
            else if (entitycontents == "amp")
            { //ampersand
                htmlTag += "&";
            }
            else if (entitycontents == "copy")
            { //copyright
                htmlTag += "ｩ";
            }
            else if (entitycontents == "reg")
            { //registered trademark
                htmlTag += "ｮ";
            }
            else
            {
                htmlTag = htmlTag + "&" + entitycontents + ";";
            }
        }
        
        /// <summary>
        /// Applies a status chosen in the UI. -1 and any value not listed do nothing. Available
        /// turns privacy off and clears the away message. Away turns privacy off and sets
        /// statusMessage. Invisible turns privacy on and leaves the away message as it was. Privacy
        /// is passed as the strings "false" and "true". Errors are logged and the local status
        /// stays as it was.
        /// </summary>
        public void SetStatusAccount(int intStatus, string statusMessage)
        {
            try
            {
                switch (intStatus)
                {
                    case -1:
                        break;
                    case (int)AIMAccountStatus.Available:
                        aSession.set_Property(AccSessionProp.ACCSESSION_PROP_PRIVACY, "false");
                        aSession.set_Property(AccSessionProp.ACCSESSION_PROP_AWAYMESSAGE, null);
                        status = AIMAccountStatus.Available;
                        break;
                    case (int)AIMAccountStatus.Away:
                        aSession.set_Property(AccSessionProp.ACCSESSION_PROP_PRIVACY, "false");
                        aSession.set_Property(AccSessionProp.ACCSESSION_PROP_AWAYMESSAGE, statusMessage);
                        status = AIMAccountStatus.Away;
                        break;
                    case (int)AIMAccountStatus.Invisible:
                        aSession.set_Property(AccSessionProp.ACCSESSION_PROP_PRIVACY, "true");
                        status = AIMAccountStatus.Invisible;
                        break;
                }
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("SetStatusAccount", "Service AIM", oExc.ToString());
            }
        }
        
        /// <summary>
        /// The block flag is written and then read back, so _block reflects the value the library
        /// now reports rather than the value requested.
        /// </summary>
        public void BlockContact(IAccUser buddyBlock, bool boolBlock)
        {
            try
            {
                buddyBlock.set_Property(AccUserProp.ACCUSER_PROP_BLOCKED, boolBlock);
                if ((bool)buddyBlock.get_Property(AccUserProp.ACCUSER_PROP_BLOCKED)) _block = AIMBlockContact.Blocked; else _block = AIMBlockContact.UnBlock;
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("BlockContact", "Service AIM", oExc.ToString());
            }
        }
       
        /// <summary>
        /// Adds a buddy by screen name. With exactly one group, a new group "Group1" is appended at
        /// position −1 and the buddy goes there, and later calls take the other branch because the
        /// list now has two groups. Otherwise the buddy goes into the remembered group. When that
        /// group is "recent buddies", in any case, the first other group is used instead. The
        /// outcome arrives through s_OnBuddyAdded.
        /// </summary>
        public void AddContact(string screenname)
        {
            try
            {
                IAccGroup group1;
                IAccUser buddy;
                if (aSession.BuddyList.GroupCount == 1)
                {
                    group1 = aSession.BuddyList.InsertGroup("Group1", -1);
                    buddy = group1.InsertBuddy(screenname, group1.BuddyCount);
                }
                else
                {
                    if (group.Name.ToLower() == "recent buddies")
                    {
                        for (int i = 0; i < aSession.BuddyList.GroupCount; i++)
                        {
                            IAccGroup groupDef = aSession.BuddyList.GetGroupByIndex(i);
                            if (groupDef.Name.ToLower() != "recent buddies")
                            {
                                group = groupDef;
                                break;
                            }

                        }
                            

                    }
                    // Inserting at BuddyCount appends the buddy at the end of the group.
                    buddy = group.InsertBuddy(screenname, group.BuddyCount);
                }
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("AddContact", "Service AIM", oExc.ToString());
            }
        }
        
        /// <summary>
        /// Removes the first buddy whose user object is the same reference as iUser, by its index
        /// in its group. The local group hides the field, so the field keeps its value. The result
        /// arrives through s_OnBuddyRemoved.
        /// </summary>
        public void RemoveContact(IAccUser iUser)
        {
            try
            {
                IAccBuddyList buddyList = aSession.BuddyList;
                for (int i = 0; i < buddyList.GroupCount; i++)
                {
                    IAccGroup group = buddyList.GetGroupByIndex(i);
                    for (int l = 0; l < group.BuddyCount; l++)
                    {
                        IAccUser buddys = group.GetBuddyByIndex(l);
                        if (buddys == iUser)
                        {
                            group.RemoveBuddy(l);
                            return;
                        }
                    }
                }
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("RemoveContact", "Service AIM", oExc.ToString());
            }
        }
        
        /// <summary>
        /// Opens a normal IM session to the buddy on every call and sends the text with no format
        /// argument. Sending also turns typing notices on.
        /// </summary>
        public void sendMessAIM(string screenNameBuddy, string messages)
        {
            try
            {
                ims = aSession.CreateImSession(screenNameBuddy, AccImSessionType.ACCIMSESSTYPE_NORMALIM);
                IAccIm im1 = aSession.CreateIm(messages, null);
                ims.SendIm(im1);
                intNumTyping = 1;
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("sendMessAIM", "Service AIM", oExc.ToString());
            }
        }
        
        /// <summary>
        /// Sends the user's typing state to a buddy. 0 means empty, 1 active and 2 done, and any
        /// other value sends nothing. Notices go only over IM-service sessions and only after an IM
        /// has been sent or received. The session is created before the typing-flag check.
        /// </summary>
        public void SendTypingNotify(string destination, int typeStatus)
        {
            try
            {
                IAccImSession imSesiontyping = aSession.CreateImSession(destination, AccImSessionType.ACCIMSESSTYPE_NORMALIM);
                if (intNumTyping == 0) return;
                if (imSesiontyping.ServiceId == AccSecondarySessionServiceId.ACCSESSSID_IM)
                {
                    switch (typeStatus)
                    {
                        case 0:
                            imSesiontyping.InputState = AccImInputState.ACCIMINPUTSTATE_EMPTY;
                            break;
                        case 1:
                            imSesiontyping.InputState = AccImInputState.ACCIMINPUTSTATE_ACTIVE;
                            break;
                        case 2:
                            imSesiontyping.InputState = AccImInputState.ACCIMINPUTSTATE_DONE;
                            break;
                    }

                }
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("SendTypingNoify", "Service AIM", oExc.ToString());
            }
        }
        
        /// <summary>
        /// Uploads the avatar file named in the settings as the account's icon. The whole file is
        /// read into a buffer sized to the stream length. An empty path does nothing, and a missing
        /// file is logged.
        /// </summary>
        public void SetBuddyIcon()
        {
            try
            {
                if (!string.IsNullOrEmpty(Program.configInfo.PathAvatar))
                {
                    Stream stream = new FileStream(Program.configInfo.PathAvatar, FileMode.Open, FileAccess.Read);
                    byte[] buffByte = new byte[stream.Length];
                    stream.Read(buffByte, 0, buffByte.Length);
                    aSession.set_Property(AccSessionProp.ACCSESSION_PROP_BARTICON, buffByte);
                }
            }
            catch (Exception oExc)
            {
                Program.SaveExceptionError("SetBuddyIcon", "Service AIM", oExc.ToString());
            }
        }
        
        /// <summary>
        /// The setter changes only this field. SetStatusAccount both updates the server and sets
        /// it.
        /// </summary>
        public AIMAccountStatus Status
        {
            get { return status; }
            set { status = value; }
        }
        
        public AIMBlockContact BlockState
        {
            get { return _block; }
            set { _block = value; }
        }

        public AIMType Type
        {
            get { return _type; }
            set { _type = value; }
        }
    }
}
