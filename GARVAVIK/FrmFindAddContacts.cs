/*
 * A dialog that lets the user pick one connected network and then either search for a person and
 * add a chosen result (Yahoo, YahooJapan, Skype) or type an identifier and add it directly (AIM,
 * ICQ, MSN, GTalk). Load removes the networks that have no connected account from the picker and
 * fills the group list. Each change of service clears the inputs, shows one input box, enables
 * that network's buttons and lists its accounts. Searches fill lvResult, directly for Skype and
 * through the YahooProfile callbacks for Yahoo. The add handlers then store a ContactInfo in
 * Program.contact or send the request through the owner's live session. All handlers share the
 * picker text, cbAccount and cbGroup, and they reach the connections by casting Owner to FrmMain.
 */
#region

#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using icb;
using libSkype;
using GARVAVIK.Services;
using LibYahoo;

#endregion

namespace GARVAVIK
{
    /// <summary>
    /// Dialog for finding and adding a contact on one network. It expects Owner to be FrmMain,
    /// because the handlers cast Owner to reach the live per-network connections.
    /// </summary>
    public class FrmFindAddContacts : Form
    {
        /// <summary>
        /// Assigned in Load only when a Skype account is connected. The Skype branches of the
        /// picker, search and add handlers use it without a null check, and they can only be
        /// reached when Load kept the Skype item, which is also when this field is set.
        /// </summary>
        private Access skype;
        /// <summary>
        /// Replaced on every Yahoo or YahooJapan search. yProfile_Completed reads Result and
        /// bResult from whichever instance this field holds when the callback runs.
        /// </summary>
        private YahooProfile yProfile;
        private FrmMain mainForm;
        private Button btSearch;
        private ImageList ilServices;
        private Label lbAccount;
        private Label lbGroup;
        private Button btAdd;
        private ComboBox cbGroup;
        private ComboBox cbAccount;
        private Label lbService;
        private Button btAddFromList;
        /// <summary>
        /// The Text of each item is the key that every switch in this class compares against, and
        /// RemoveService matches it against Service enum names, so item texts cannot be renamed on
        /// their own.
        /// </summary>
        private ImageComboBox icbServices;
        private GroupBox gbScreenName;
        private TextBox tbScreenName;
        private GroupBox gbUserID;
        private TextBox tbUserID;
        /// <summary>
        /// The columns change meaning by network: first name, last name and e-mail for Yahoo, and
        /// full name, country and city for Skype. Skype rows also carry their User in Tag.
        /// </summary>
        private ListView lvResult;
        private ColumnHeader chResult;
        private ColumnHeader clFirstName;
        private ColumnHeader clLastName;
        private ColumnHeader clEmail;
        private GroupBox gbEmailAddress;
        private TextBox tbEmailAddress;
        private GroupBox gbICQNumber;
        private TextBox tbICQNumber;
        /// <summary>
        /// Holds ilServices, which InitializeComponent creates with this container, so Dispose
        /// frees the image list through it.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// Setting SelectedIndex to 0 raises icbServices_SelectedIndexChanged before Load has run.
        /// Index 0 is "All Services", so that first pass never touches the Skype connection, which
        /// is still unset.
        /// </summary>
        public FrmFindAddContacts()
        {
            // InitializeComponent must run first because it creates every control and wires
            // icbServices_SelectedIndexChanged, which the next line raises.
            InitializeComponent();
            icbServices.SelectedIndex = 0;
            // Only the result column is shown at first. The other three stay at width 0 until a
            // search fills them and widens them.
            lvResult.Columns[0].Width = 400;
            lvResult.Columns[1].Width = 0;
            lvResult.Columns[2].Width = 0;
            lvResult.Columns[3].Width = 0;
        }


        /// <summary>
        /// Same setup as the parameterless constructor, but it also keeps the main form. The
        /// handlers still read Owner, not mainForm.
        /// </summary>
        public FrmFindAddContacts(FrmMain _mainFrm)
        {
            // Repeats the parameterless setup line for line, so a change to the initial state in
            // one constructor needs the same change here.
            InitializeComponent();
            icbServices.SelectedIndex = 0;
            lvResult.Columns[0].Width = 400;
            lvResult.Columns[1].Width = 0;
            lvResult.Columns[2].Width = 0;
            lvResult.Columns[3].Width = 0;
            mainForm = _mainFrm;
        }

        /// <summary>
        /// Services with no connected account are removed from the picker, so each later switch
        /// only sees networks that have a session.
        /// </summary>
        private void FrmFindAddContacts_Load(object sender, EventArgs e)
        {
            // Captions are set before the picker is pruned. The column captions set here are later
            // relabelled by the Skype and Yahoo result paths.
            ApplyLanguage();
            // Each check removes a picker item by enum name. All Services is never removed, so the
            // picker always keeps at least that item.
            if (Program.account.AccountYahoo.ConnectedAccount.Count == 0)
                RemoveService(Service.Yahoo);
            if (Program.account.AccountYahooJanpan.ConnectedAccount.Count == 0)
                RemoveService(Service.YahooJapan);
            if (Program.account.AccountSkype.ConnectedAccount.Count == 0)
                RemoveService(Service.Skype);
            else
                skype = ((FrmMain)Owner).chattingSkypeAccount.skypeConnection;
            if (Program.account.AccountAIM.ConnectedAccount.Count == 0)
                RemoveService(Service.AIM);
            if (Program.account.AccountGTalk.ConnectedAccount.Count == 0)
                RemoveService(Service.GTalk);
            if (Program.account.AccountICQ.ConnectedAccount.Count == 0)
                RemoveService(Service.ICQ);
            if (Program.account.AccountMSN.ConnectedAccount.Count == 0)
                RemoveService(Service.MSN);
            // cbGroup is filled only once. The add paths read cbGroup.Text, so every contact goes
            // into one of these groups.
            foreach (string s in Program.GroupList)
            {
                cbGroup.Items.Add(s);
            }
            // Program.GroupList must not be empty. On an empty combo box, SelectedIndex = 0 throws
            // ArgumentOutOfRangeException.
            cbGroup.SelectedIndex = 0;
        }

        /// <summary>
        /// All captions come from Program.Language, so every key used here must exist in the loaded
        /// language table.
        /// </summary>
        private void ApplyLanguage()
        {
            btSearch.Text = Program.Language["Search"];
            lbAccount.Text = Program.Language["Account"];
            lbGroup.Text = Program.Language["Group"];
            btAdd.Text = Program.Language["Add"];
            btAdd.Text = Program.Language["Add"];
            lbService.Text = Program.Language["Service"];
            btAddFromList.Text = Program.Language["AddFromList"];
            // Only gbUserID gets a localized caption. gbEmailAddress keeps its designer text
            // "E-mail", and the screen-name and ICQ boxes have no caption.
            gbUserID.Text = Program.Language["UserID"];
            Text = Program.Language["FindAddContact"];

            // clearControl resets rows but not headers or widths, so a header relabelled by an
            // earlier Skype or Yahoo search stays until another search relabels it.
            lvResult.Columns[0].Text = Program.Language["Result"];
            lvResult.Columns[1].Text = Program.Language["FirstName"];
            lvResult.Columns[2].Text = Program.Language["LastName"];
            lvResult.Columns[3].Text = Program.Language["Email"];
        }

        /// <summary>
        /// The branch is chosen by the item's display text, so these strings must match the Text
        /// values set in InitializeComponent. Each branch shows only the input box for that
        /// network, enables only the buttons that network supports, and lists its connected
        /// accounts.
        /// </summary>
        private void icbServices_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (icbServices.Text)
            {
                case "All Services":
                    // clearControl runs at the top of each branch so the account list is empty
                    // before this branch adds its own entries. Without it, accounts from the
                    // previously chosen network would stay selectable.
                    clearControl();
                    // All Services lists no accounts, so cbAccount stays empty. btSearch can be
                    // clicked, but btSearch_Click does nothing for this service except disable the
                    // button again.
                    gbUserID.Visible = true;
                    btSearch.Enabled = true;
                    btAddFromList.Enabled = true;
                    break;
                case "AIM":
                    clearControl();
                    gbScreenName.Visible = true;
                    btAdd.Enabled = true;
                    // Each entry is the account's UserID. btAdd_Click later uses the selected text
                    // as the key into Program.account and into the owner's per-network session
                    // dictionaries.
                    foreach (AccountInfo a in Program.account.ConnectedAccount.AccountAIM)
                    {
                        cbAccount.Items.Add(a.UserID);
                    }
                    break;
                case "ICQ":
                    clearControl();
                    gbICQNumber.Visible = true;
                    btAdd.Enabled = true;
                    foreach (AccountInfo a in Program.account.ConnectedAccount.AccountICQ)
                    {
                        cbAccount.Items.Add(a.UserID);
                    }
                    break;
                case "MSN":
                    clearControl();
                    gbEmailAddress.Visible = true;
                    btAdd.Enabled = true;
                    foreach (AccountInfo a in Program.account.ConnectedAccount.AccountMSN)
                    {
                        cbAccount.Items.Add(a.UserID);
                    }
                    break;
                case "Yahoo":
                    clearControl();
                    gbUserID.Visible = true;
                    // Yahoo enables search and add-from-list but not btAdd, so a Yahoo contact can
                    // only be added from a search result.
                    btSearch.Enabled = true;
                    btAddFromList.Enabled = true;
                    foreach (AccountInfo a in Program.account.ConnectedAccount.AccountYahoo)
                    {
                        cbAccount.Items.Add(a.UserID);
                    }
                    break;
                case "YahooJapan":
                    clearControl();
                    gbUserID.Visible = true;
                    btSearch.Enabled = true;
                    btAddFromList.Enabled = true;
                    foreach (AccountInfo a in Program.account.ConnectedAccount.AccountYahooJanpan)
                    {
                        cbAccount.Items.Add(a.UserID);
                    }
                    break;
                case "GTalk":
                    clearControl();
                    // GTalk reuses the user-ID box, which is why the default branch of btAdd_Click
                    // reads tbUserID.
                    gbUserID.Visible = true;
                    btAdd.Enabled = true;
                    foreach (AccountInfo a in Program.account.ConnectedAccount.AccountGTalk)
                    {
                        cbAccount.Items.Add(a.UserID);
                    }
                    break;
                // The only item left after the named cases is "Skype". Skype has a single session,
                // so its own handle is the only account offered.
                default:
                    clearControl();
                    gbUserID.Visible = true;
                    btSearch.Enabled = true;
                    btAddFromList.Enabled = true;

                    // For Skype, btAddFromList_Click also keys Program.account by
                    // CurrentUserHandle, not by cbAccount.Text.
                    cbAccount.Items.Add(skype.CurrentUserHandle);
                    break;
            }
            // When every account list is empty, nothing is selected. btAdd then returns early
            // because cbAccount has no items.
            if (cbAccount.Items.Count > 0)
                cbAccount.SelectedIndex = 0;
        }
       
        /// <summary>
        /// Yahoo lookups are asynchronous and finish in yProfile_Completed or yProfile_OnError. The
        /// Skype lookup is synchronous and fills the list here.
        /// </summary>
        private void btSearch_Click(object sender, EventArgs e)
        {
            try
            {
                // The button is disabled at the start so a second click cannot start an
                // overlapping search. Every early return that should allow a retry re-enables it
                // first.
                btSearch.Enabled = false;
                // A blank ID stops here for every service, before the switch, and the button is
                // turned back on so the user can retry.
                if (tbUserID.Text == null || tbUserID.Text == "")
                {
                    OMMessageBox ombox = new OMMessageBox();
                    ombox.Show(Program.Language["PleaseEnterAccount"]);
                    btSearch.Enabled = true;
                    return;
                }
                // The service is matched by text rather than by index, because RemoveService
                // shifts item positions when networks are pruned.
                switch (icbServices.Text)
                {
                    // These services have no search. tbUserID_TextChanged enables btSearch on any
                    // edit, including for GTalk, so a click can still arrive here, and then only
                    // the final disable runs.
                    case "All Services":
                    case "AIM":
                    case "ICQ":
                    case "MSN":
                        break;
                    case "Yahoo":
                        if (tbUserID.Text.Length > 0)
                        {
                            // result is reset here and is overwritten from yProfile.Result when
                            // the lookup completes.
                            this.result = new string[8];
                            try
                            {
                                // Each search builds a fresh YahooProfile and subscribes its
                                // handlers. The Completed handler then reads this.yProfile, so the
                                // last search started is the one whose result gets shown.
                                yProfile = new YahooProfile(Properties.Settings.Default.YahooProfileHost, Properties.Settings.Default.YahooProfilePort, "US");
                                yProfile.OnError += new YahooProfile.OnErrorEventHandler(this.yProfile_OnError);
                                yProfile.Completed += new YahooProfile.CompletedEventHandler(this.yProfile_Completed);
                                yProfile.BuddyID = this.tbUserID.Text;
                                // Connect starts the lookup. The result arrives through the
                                // subscribed handlers, which move themselves to the UI thread
                                // before touching any control.
                                yProfile.Connect();
                            }
                            catch
                            {
                                // Only exceptions from building the profile or from Connect land
                                // here. Later network failures arrive through yProfile_OnError,
                                // which shows the same message.
                                MessageBox.Show(Program.Language["YourNetworkIsCorrupted"],
                                                Program.Language["YAHOOFindAddContact"]);
                            }
                        }
                        break;
                    case "YahooJapan":
                        if (tbUserID.Text.Length > 0)
                        {
                            this.result = new string[8];
                            try
                            {
                                // Same flow as the Yahoo branch, but with the Japanese profile
                                // host and region "JP".
                                yProfile = new YahooProfile(Properties.Settings.Default.YahooJapanProfileHost, Properties.Settings.Default.YahooProfilePort, "JP");
                                yProfile.OnError += new YahooProfile.OnErrorEventHandler(this.yProfile_OnError);
                                yProfile.Completed += new YahooProfile.CompletedEventHandler(this.yProfile_Completed);
                                yProfile.BuddyID = this.tbUserID.Text;
                                yProfile.Connect();
                            }
                            catch
                            {
                                MessageBox.Show(Program.Language["YourNetworkIsCorrupted"],
                                                Program.Language["YAHOOFindAddContact"]);
                            }
                        }
                        break;
                    case "GTalk":
                        break;
                    case "Skype":
                        // A disconnected session stops the search before SearchForUser is called.
                        // Unlike the offline case, this path leaves btSearch disabled.
                        if (skype.ConnectionStatus == SkypeConnectionStatus.sccDisconnected)
                        {
                            OMMessageBox ombox1 = new OMMessageBox();
                            ombox1.Show(cbAccount.Text + Program.Language["HasBeenDisconnected"], Service.Skype.ToString());
                            tbUserID.Focus();
                            return;
                        }
                        // The offline check runs after the disconnect check, so a disconnected
                        // session reports the disconnection even if its status also reads offline.
                        if (skype.CurrentUserStatus == SkypeOnlineStatus.solOffline)
                        {
                            OMMessageBox ombox2 = new OMMessageBox();
                            ombox2.Show(cbAccount.Text + Program.Language["HasBeenOffline"], Service.Skype.ToString());
                            tbUserID.Focus();
                            btSearch.Enabled = true;
                            return;
                        }
                        if (tbUserID.Text.Length > 0)
                        {
                            // After the loop countResult equals users.Count, so the header relabel
                            // below runs whenever at least one user was found.
                            int countResult = 0;
                            // Old rows are cleared before the call, so an exception from
                            // SearchForUser leaves an empty list rather than stale results from an
                            // earlier search.
                            lvResult.Items.Clear();
                            try
                            {
                                // Each row keeps the Skype User object in Tag. btAddFromList_Click
                                // reads it back from there instead of looking the handle up again.
                                UserCollection users = skype.SearchForUser(tbUserID.Text);
                                if (users.Count > 0)
                                {
                                    foreach (User u in users)
                                    {
                                        countResult++;
                                        ListViewItem it = lvResult.Items.Add(u.Handle);
                                        it.SubItems.Add(u.FullName);
                                        it.SubItems.Add(u.Country);
                                        it.SubItems.Add(u.City);
                                        it.Tag = u;
                                    }
                                    // For Skype, the columns are relabelled to Full name, Country
                                    // and City because the sub-items hold those values rather than
                                    // first name, last name and e-mail. For example, the widths 90
                                    // + 200 + 90 + 85 add up to 465, which fits the 485-pixel
                                    // list.
                                    if (countResult > 0)
                                    {
                                        lvResult.Columns[0].Width = 90;
                                        lvResult.Columns[1].Text = Program.Language["FullName"];
                                        lvResult.Columns[1].Width = 200;
                                        lvResult.Columns[2].Width = 90;
                                        lvResult.Columns[2].Text = Program.Language["Country"];
                                        lvResult.Columns[3].Width = 85;
                                        lvResult.Columns[3].Text = Program.Language["City"];
                                    }
                                }
                                else
                                {
                                    // This placeholder is the localized ThereAreNoResult text.
                                    // btAddFromList_Click skips a row only when its text contains
                                    // "There are no", so that guard depends on the wording in the
                                    // loaded language table.
                                    lvResult.Items.Add(Program.Language["ThereAreNoResult"]);
                                }
                            }
                            catch (Exception ex)
                            {
                                // The failure is shown to the user, and the code after the switch
                                // still disables btSearch.
                                MessageBox.Show(ex.Message);
                            }
                        }
                        break;
                    default:
                        break;
                }

                // The button stays disabled after a search. tbUserID_TextChanged turns it back on
                // once the user edits the ID.
                btSearch.Enabled = false;

            }
            catch (Exception ex)
            {
                // An exception outside the inner handlers leaves btSearch in whatever state it had
                // when the exception was thrown, which is disabled after the first line has run.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Adds the selected search result to the local contact list and the tree. For Yahoo it
        /// also sends a buddy request.
        /// </summary>
        private void btAddFromList_Click(object sender, EventArgs e)
        {
            // With nothing selected, only a prompt is shown and btSearch is not touched. The
            // re-enable at the end runs only on the other path.
            if (lvResult.SelectedItems.Count < 1)
            {
                OMMessageBox ombox = new OMMessageBox();
                ombox.Show(Program.Language["PleaseSelectFriendToAdd"]);
            }
            else
            {
                // The placeholder row for "no results" is matched by its text, so it can never be
                // added as a contact.
                if (lvResult.SelectedItems[0].SubItems[0].Text.Contains("There are no"))
                    return;
                // Only one of these three is filled, by the case for the current service. The
                // second test below checks the same service text to pick that value up.
                string yJaccount = "";
                string yaccount = "";
                User user = null;
                // Services other than YahooJapan, Yahoo and Skype match no case here and no branch
                // below, so for them the click only re-enables btSearch.
                switch (icbServices.Text)
                {
                    case "YahooJapan":
                        // For Yahoo rows the item text is result[1], the ID that
                        // yProfile_Completed placed in the first column.
                        yJaccount = lvResult.SelectedItems[0].Text;

                        // Duplicate check against the contacts of the chosen account. A match
                        // stops the add before any contact is created.
                        if (Program.contact.Contains(yJaccount, Program.account[cbAccount.Text, Service.YahooJapan]))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(Program.Language["ThisAccountAlreadyExisted"],
                                       Program.Language["SorryForInconvenient"]);
                            return;
                        }
                        break;
                    case "Yahoo":
                        yaccount = lvResult.SelectedItems[0].Text;
                        if (Program.contact.Contains(yaccount, Program.account[cbAccount.Text, Service.Yahoo]))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(Program.Language["ThisAccountAlreadyExisted"],
                                       Program.Language["SorryForInconvenient"]);
                            return;
                        }
                        break;
                    case "Skype":
                        user = (User)lvResult.SelectedItems[0].Tag;

                        // Skype contacts are checked against the account found by the session's
                        // own handle, which is the single entry the picker put in cbAccount.
                        if (Program.contact.Contains(user.Handle, Program.account[skype.CurrentUserHandle, Service.Skype]))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(Program.Language["ThisAccountAlreadyExisted"],
                                       Program.Language["SorryForInconvenient"]);
                            return;
                        }
                        // The Skype contact starts as not authorized until the other side accepts.
                        user.BuddyStatus = SkypeBuddyStatus.budNotAuthorized;
                        break;
                }
                // The Yahoo contact is shown straight away with a placeholder nickname.
                // accountWaiting is set to the requested ID, so the service can match the later
                // authorization reply to it.
                if (icbServices.Text == "YahooJapan")
                {
                    // The profile starts offline while the contact's Status is set to Online
                    // below. Both are passed into the new ContactInfo.
                    YProfile profile = new YProfile();
                    profile.UserID = yJaccount;
                    profile.Online = false;
                    ContactInfo ciyj = new ContactInfo(Program.account[cbAccount.Text, Service.YahooJapan], yJaccount,
                                                     yJaccount + "@yahoo.co.jp", "", yJaccount, "", "", cbGroup.Text, profile);
                    ciyj.OnServer = true;
                    ciyj.Status = ContactStatus.Online;
                    ciyj.Avatar = Properties.Resources.noavatar;
                    ciyj.Avatar.Tag = "0";
                    // Group is assigned here as well as through the constructor argument, and both
                    // use the same cbGroup.Text value.
                    ciyj.Group = cbGroup.Text;
                    ciyj.NickName = "waiting for authentication";

                    // The contact is stored locally first. Then the tree node is created for its
                    // account, and the buddy request is sent through the owner's session for
                    // cbAccount.Text.
                    Program.contact.Add(ciyj);

                    ((FrmMain)Owner).CreatTreeNode(1, ciyj.AccountInfo);
                    ((ServiceYahooJP)((FrmMain)Owner).chattingYahooAccount[cbAccount.Text]).YahooConnection_AddBuddy(yJaccount, "Hello my friends !!!");
                    ((ServiceYahooJP)((FrmMain)Owner).chattingYahooAccount[cbAccount.Text]).accountWaiting = yJaccount;
                    // The confirmation appears as soon as the request is sent, not when the other
                    // side accepts it.
                    OMMessageBox ombox = new OMMessageBox();
                    ombox.Show(yJaccount + " " + Program.Language["HasBeenAddedIntoYourList"],
                               Program.Language["FindAddContact"]);
                }
                else if (icbServices.Text == "Yahoo")
                {
                    // This mirrors the YahooJapan branch except for the Service.Yahoo account key,
                    // the "@yahoo.com" domain and the ServiceYahoo cast.
                    YProfile profile = new YProfile();
                    profile.UserID = yaccount;
                    profile.Online = false;
                    ContactInfo ciyj = new ContactInfo(Program.account[cbAccount.Text, Service.Yahoo], yaccount,
                                                     yaccount + "@yahoo.com", "", yaccount, "", "", cbGroup.Text, profile);
                    ciyj.OnServer = true;
                    ciyj.Status = ContactStatus.Online;
                    ciyj.Avatar = Properties.Resources.noavatar;
                    ciyj.Avatar.Tag = "0";
                    ciyj.Group = cbGroup.Text;
                    ciyj.NickName = "waiting for authentication";

                    Program.contact.Add(ciyj);

                    ((FrmMain)Owner).CreatTreeNode(1, ciyj.AccountInfo);
                    ((ServiceYahoo)((FrmMain)Owner).chattingYahooAccount[cbAccount.Text]).YahooConnection_AddBuddy(yaccount, "Hello my friends !!!");
                    ((ServiceYahoo)((FrmMain)Owner).chattingYahooAccount[cbAccount.Text]).accountWaiting = yaccount;
                    OMMessageBox ombox = new OMMessageBox();
                    ombox.Show(yaccount + " " + Program.Language["HasBeenAddedIntoYourList"],
                               Program.Language["FindAddContact"]);
                }
                else if (icbServices.Text == "Skype")
                {
                    // Null name fields become empty strings before they are passed by ref. The
                    // mood is then appended, for example "Ann - ( busy )".
                    string displayName = user.DisplayName == null ? "" : user.DisplayName;
                    string fullname = user.FullName == null ? "" : user.FullName;
                    string mood = user.MoodText == null ? "" : user.MoodText;
                    // SkypeInfoItem receives the two names by ref, so it may change displayName
                    // and fullname. Its Description then replaces displayName before the mood is
                    // appended.
                    SkypeInfoItem skypeInfo = new SkypeInfoItem(user.Handle, ref displayName, ref fullname);

                    displayName = skypeInfo.Description;
                    if (mood.Length != 0)
                    {
                        displayName += " - ( " + mood + " )";
                    }
                    // Passing user as the last argument keeps the live Skype User with the
                    // contact, where the Yahoo paths pass a YProfile.
                    ContactInfo ci = new ContactInfo(Program.account[skype.CurrentUserHandle, Service.Skype],
                                                     user.Handle, "", skypeInfo.Description,
                                                     displayName, "", "", cbGroup.Text, user);
                    // Status and the tree image in Tag come from the owner's Skype account helper,
                    // so a Skype contact shows its actual presence instead of the fixed Online
                    // used for Yahoo.
                    ci.Status = ((FrmMain)Owner).chattingSkypeAccount.getFriendStatus(user);
                    ci.OnServer = true;
                    ci.Tag = ((FrmMain)Owner).chattingSkypeAccount.getFriendStatusImage(user);

                    Program.contact.Add(ci);
                    ((FrmMain)Owner).CreatTreeNode(1, ci.AccountInfo);
                    // The added row is removed from the list so the same result cannot be added
                    // twice.
                    lvResult.SelectedItems[0].Remove();
                }
                // Runs after every path that gets past the selection and duplicate checks,
                // including the no-op path for services that have no add-from-list branch.
                btSearch.Enabled = true;
            }
        }

        /// <summary>
        /// Adds a contact by a typed identifier for AIM, ICQ, MSN or GTalk. The checks run in a
        /// fixed order: session present, input not blank, not a duplicate, format, and then the
        /// add.
        /// </summary>
        private void btAdd_Click(object sender, EventArgs e)
        {
            try
            {
                if (cbAccount.Items.Count == 0)
                    return;
                switch (icbServices.Text)
                {
                    case "AIM":
                        // If the account has no live session in the main form, the dialog closes
                        // instead of only warning, because nothing can be added through that
                        // account.
                        if (!((FrmMain)Owner).chattingAIMAccount.ContainsKey(cbAccount.Text))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["TheNetworkHasDisconnected"], Program.Language["FindAddContact"],
                                       MessageBoxButtons.OK);
                            Close();
                            return;
                        }
                        // A blank screen name stops before the duplicate lookup, so Contains is
                        // never asked about an empty name.
                        if (string.IsNullOrEmpty(tbScreenName.Text))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(Program.Language["ScreenNameCannotBeBlank"], Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbEmailAddress.Focus();
                            return;
                        }
                        // The duplicate check uses both the typed screen name and the selected AIM
                        // account, so the same name under another account is allowed.
                        if (Program.contact.Contains(tbScreenName.Text, Program.account[cbAccount.Text, Service.AIM]))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["ThisContactExistedInYourList"],
                                       Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbEmailAddress.Focus();
                            return;
                        }
                        // AIM and ICQ add the ContactInfo locally right away. The MSN and GTalk
                        // branches only send the request to the service and add no ContactInfo
                        // here.
                        ServiceAIM aim = (ServiceAIM)((FrmMain)Owner).chattingAIMAccount[cbAccount.Text];
                        // The request goes to the server before the local ContactInfo is created.
                        // If AddContact throws, the outer catch shows the message and nothing is
                        // stored locally.
                        aim.AddContact(tbScreenName.Text);
                        ContactInfo ci = new ContactInfo(Program.account[cbAccount.Text, Service.AIM],
                                                         tbScreenName.Text, "", "", "", "", "", cbGroup.Text, null);
                        ci.Group = cbGroup.Text;

                        Program.contact.Add(ci);
                        break;
                    case "ICQ":
                        // ICQ follows the AIM sequence, using the ICQ session dictionary and the
                        // ICQ number box.
                        if (!((FrmMain)Owner).chattingICQAccount.ContainsKey(cbAccount.Text))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["TheNetworkHasDisconnected"], Program.Language["FindAddContact"],
                                       MessageBoxButtons.OK);
                            Close();
                            return;
                        }
                        if (string.IsNullOrEmpty(tbICQNumber.Text))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(Program.Language["PleaseEnterICQNumber"], Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbEmailAddress.Focus();
                            return;
                        }
                        if (Program.contact.Contains(tbICQNumber.Text, Program.account[cbAccount.Text, Service.ICQ]))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["ThisContactExistedInYourList"],
                                       Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbEmailAddress.Focus();
                            return;
                        }
                        // The ICQ number must be digits only. For example, "123456" passes, and
                        // "12 34" or "abc" are rejected. An empty string has already been caught
                        // by the blank check.
                        Regex icqTest = new Regex("^\\d+$");
                        if (!icqTest.IsMatch(tbICQNumber.Text))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["OnlyNumber"],
                                       Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbEmailAddress.Focus();
                            return;
                        }

                        // The cast expects the owner's chattingICQAccount to hold ServiceICQ
                        // objects, in the same way that AIM expects ServiceAIM.
                        ServiceICQ icq = (ServiceICQ)((FrmMain)Owner).chattingICQAccount[cbAccount.Text];
                        icq.addContact(tbICQNumber.Text, "", "", "", "", "", false);
                        ContactInfo ci1 = new ContactInfo(Program.account[cbAccount.Text, Service.ICQ],
                                                          tbICQNumber.Text, "", "", "", "", "", cbGroup.Text, null);
                        ci1.Group = cbGroup.Text;
                        Program.contact.Add(ci1);
                        break;
                    case "MSN":
                        // MSN checks ConnectionState in Program.account rather than the owner's
                        // session dictionary used by AIM and ICQ. On failure it only warns and
                        // does not close the dialog.
                        if (Program.account[cbAccount.Text, Service.MSN].ConnectionState == ConnectionState.Disconnected)
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(cbAccount.Text + Program.Language["HasBeenDisconnected"], "MSN " + Program.Language["FindAddContact"]);
                            tbEmailAddress.Focus();
                            return;
                        }
                        Regex msnTest = new Regex("^[\\w.-]+((@hotmail.com)|(@hotmail.co.)[a-z][a-z])$");
                        if (!msnTest.IsMatch(tbEmailAddress.Text.ToLower()))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["MSNEmaiIsWrong"],
                                       Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbEmailAddress.Focus();
                            return;
                        }
                        if (Program.contact.Contains(tbEmailAddress.Text, Program.account[cbAccount.Text, Service.MSN]))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["ThisContactExistedInYourList"],
                                       Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbEmailAddress.Focus();
                            return;
                        }
                        ((ServiceMSN)((FrmMain)Owner).chattingMSNAccount[cbAccount.Text]).AddContact(tbEmailAddress.Text, cbGroup.Text);
                        tbEmailAddress.Clear();
                        break;
                    // Besides the named cases, the only service that shows btAdd is GTalk, so this
                    // branch treats the account as a GTalk account.
                    default:
                        // The GTalk account is checked through Program.account, like MSN, and a
                        // disconnection only warns.
                        if (Program.account[cbAccount.Text, Service.GTalk].ConnectionState ==
                            ConnectionState.Disconnected)
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(cbAccount.Text + Program.Language["HasBeenDisconnected"], "GTalk " + Program.Language["FindAddContact"]);
                            tbUserID.Focus();
                            return;
                        }
                        // An empty ID returns without any message.
                        if (tbUserID.Text.Length == 0)
                            return;
                        if (Program.contact.Contains(tbUserID.Text, Program.account[cbAccount.Text, Service.GTalk]))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["ThisContactExistedInYourList"],
                                       Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbUserID.Focus();
                            return;
                        }
                        // The comparison is ordinal and case-sensitive, so the same account typed
                        // in different case is not caught here.
                        if (tbUserID.Text.Equals(cbAccount.Text))
                        {
                            OMMessageBox ombox = new OMMessageBox();
                            ombox.Show(this, Program.Language["CannotAddYourself"],
                                       Program.Language["FindAddContact"], MessageBoxButtons.OK);
                            tbUserID.Focus();
                            return;
                        }
                        ((ServiceGTalk)((FrmMain)Owner).chattingGTalkAccount[cbAccount.Text]).AddContact(tbUserID.Text);
                        tbUserID.Clear();
                        break;
                }
            }
            catch (Exception ex)
            {
                // Exceptions from the casts, lookups or service calls end up here, and the dialog
                // stays open.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Removes the first picker item whose text equals the enum name. The Service value's
        /// ToString must therefore match the item Text exactly, for example "YahooJapan".
        /// </summary>
        private void RemoveService(Service serviceName)
        {
            // Items are compared by Text. The method returns as soon as the match is removed, so
            // the foreach does not continue over the changed collection.
            foreach (ImageComboBoxItem item in icbServices.Items)
            {
                if (item.Text == serviceName.ToString())
                {
                    icbServices.ComboBoxRemoveItem(item);
                    return;
                }
            }
        }

        /// <summary>
        /// All four input boxes sit at the same location, so every one must be hidden and emptied
        /// before a branch shows its own. Otherwise leftover text from another network could be
        /// submitted.
        /// </summary>
        private void clearControl()
        {
            cbAccount.Items.Clear();
            // Clearing the result rows means a result found on one network cannot be added after
            // switching to another.
            lvResult.Items.Clear();
            gbUserID.Visible = false;
            tbUserID.Clear();
            gbEmailAddress.Visible = false;
            tbEmailAddress.Clear();
            gbScreenName.Visible = false;
            tbScreenName.Clear();
            gbICQNumber.Visible = false;
            tbICQNumber.Clear();
            btAdd.Enabled = false;
            btSearch.Enabled = false;
            btAddFromList.Enabled = false;
        }


        /// <summary>
        /// Reset to a new array of eight before each Yahoo search and replaced by yProfile.Result
        /// in yProfile_Completed.
        /// </summary>
        private string[] result;
        /// <summary>
        /// Raised by YahooProfile, possibly on a worker thread, so it re-posts itself to the UI
        /// thread with BeginInvoke before touching any controls.
        /// </summary>
        public void yProfile_Completed()
        {
            if (this.InvokeRequired)
            {
                // BeginInvoke queues this same handler on the UI thread and returns at once, so
                // the calling thread is not blocked while the list is rebuilt.
                this.BeginInvoke(new YahooProfile.CompletedEventHandler(this.yProfile_Completed));
            }
            else
            {
                // btSearch is turned on first and turned off again only on a hit, so after a
                // failed lookup searching stays available.
                btSearch.Enabled = true;
                lvResult.Items.Clear();
                // Result[1] holds the ID and [2] and [3] hold the name parts. "&nbsp;" marks an
                // empty field and is shown as blank.
                result = this.yProfile.Result;
                if (yProfile.bResult)
                {
                    btSearch.Enabled = false;
                    btAddFromList.Enabled = true;
                    ListViewItem lvi = lvResult.Items.Add(result[1]);
                    if (result[2] != "&nbsp;")
                    {
                        lvi.SubItems.Add(result[2]);
                    }
                    else
                    {
                        lvi.SubItems.Add("");
                    }
                    if (result[3] != "&nbsp;")
                    {
                        lvi.SubItems.Add(result[3]);
                    }
                    else
                    {
                        lvi.SubItems.Add("");
                    }
                    // The e-mail column is built from the ID plus the domain for the selected
                    // Yahoo network.
                    if (icbServices.Text == "Yahoo")
                        lvi.SubItems.Add(result[1] + "@yahoo.com");
                    else
                        lvi.SubItems.Add(result[1] + "@yahoo.co.jp");
                        
                    // The widths 140 + 70 + 70 + 190 add up to 470, which fits inside the
                    // 485-pixel list.
                    this.lvResult.Columns[0].Width = 140;
                    this.lvResult.Columns[1].Width = 70;
                    this.lvResult.Columns[1].Text = Program.Language["FullName"];
                    this.lvResult.Columns[2].Width = 70;
                    this.lvResult.Columns[3].Width = 190;
                }
                else
                {
                    // On a miss the list stays empty while btAddFromList is enabled, so clicking
                    // it only shows the select-a-friend prompt.
                    btAddFromList.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Invoke blocks the calling thread until the message box has been shown on the UI thread.
        /// </summary>
        public void yProfile_OnError(string errors)
        {
            this.Invoke(new ShowMessage(this.NetCorrupted));
        }

        /// <summary>
        /// A parameterless delegate that lets NetCorrupted be passed to Invoke.
        /// </summary>
        private delegate void ShowMessage();
        /// <summary>
        /// Runs on the UI thread through Invoke and shows the same text as the catch blocks around
        /// Connect.
        /// </summary>
        private void NetCorrupted()
        {
            OMMessageBox ombox = new OMMessageBox();
            ombox.Show(Program.Language["YourNetworkIsCorrupted"],
                       Program.Language["YAHOOFindAddContact"]);
        }

        /// <summary>
        /// Moving this dialog repaints the owner and its conversation form so no trails are left
        /// behind. Any failure is logged rather than shown to the user.
        /// </summary>
        private void FrmFindAddContacts_Move(object sender, EventArgs e)
        {
            try
            {
                if (Owner != null)
                {
                    Owner.Refresh();
                    // Form.ToString begins with the full type name, so this test lets only a
                    // FrmMain owner reach the cast. If formConversation is not set, the catch
                    // below logs the failure.
                    if (Owner.ToString().Contains("FrmMain"))
                        ((FrmMain) Owner).formConversation.Refresh();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmFindAddContacts_Move", this.Name,ex.ToString());
            }
        }

        /// <summary>
        /// Any edit to the ID makes a new search possible, even after a search has disabled the
        /// button.
        /// </summary>
        private void tbUserID_TextChanged(object sender, EventArgs e)
        {
            btSearch.Enabled = true;
        }

        /// <summary>
        /// The designer container, including ilServices, is released only when disposing is true,
        /// that is from Dispose() and not from the finalizer. base.Dispose then releases the form
        /// and its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls and wires Click, TextChanged, SelectedIndexChanged, Move and Load.
        /// It fills icbServices in the order All Services, Yahoo, YahooJapan, Skype, AIM, GTalk,
        /// ICQ, MSN, which makes index 0 the All Services item that the constructors select. The
        /// four input group boxes share the location (9, 104) and all start hidden, so only the
        /// branch chosen in icbServices_SelectedIndexChanged makes one of them visible. Item images
        /// are taken from ilServices by index.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FrmFindAddContacts));
            ImageComboBoxItem icbiAllServices = new ImageComboBoxItem();
            ImageComboBoxItem icbiYahoo = new ImageComboBoxItem();
            ImageComboBoxItem icbiYahooJapan = new ImageComboBoxItem();
            ImageComboBoxItem icbiSkype = new ImageComboBoxItem();
            ImageComboBoxItem icbiAIM = new ImageComboBoxItem();
            ImageComboBoxItem icbiGTalk = new ImageComboBoxItem();
            ImageComboBoxItem icbiICQ = new ImageComboBoxItem();
            ImageComboBoxItem icbiMSN = new ImageComboBoxItem();
            btSearch = new Button();
            ilServices = new ImageList(components);
            lbAccount = new Label();
            lbGroup = new Label();
            btAdd = new Button();
            cbGroup = new ComboBox();
            cbAccount = new ComboBox();
            lbService = new Label();
            btAddFromList = new Button();
            icbServices = new ImageComboBox();
            gbScreenName = new GroupBox();
            tbScreenName = new TextBox();
            gbUserID = new GroupBox();
            tbUserID = new TextBox();
            lvResult = new ListView();
            chResult = new ColumnHeader();
            clFirstName = new ColumnHeader();
            clLastName = new ColumnHeader();
            clEmail = new ColumnHeader();
            gbEmailAddress = new GroupBox();
            tbEmailAddress = new TextBox();
            gbICQNumber = new GroupBox();
            tbICQNumber = new TextBox();
            gbScreenName.SuspendLayout();
            gbUserID.SuspendLayout();
            gbEmailAddress.SuspendLayout();
            gbICQNumber.SuspendLayout();
            SuspendLayout();

            btSearch.FlatStyle = FlatStyle.System;
            btSearch.Location = new Point(65, 168);
            btSearch.Name = "btSearch";
            btSearch.Size = new Size(75, 23);
            btSearch.TabIndex = 15;
            btSearch.Click += new EventHandler(btSearch_Click);

            ilServices.ImageStream = (ImageListStreamer)resources.GetObject("ilServices.ImageStream");
            ilServices.TransparentColor = Color.Transparent;
            ilServices.Images.SetKeyName(0, "search.gif");
            ilServices.Images.SetKeyName(1, "AIM_online.gif");
            ilServices.Images.SetKeyName(2, "Gtalk_online.gif");
            ilServices.Images.SetKeyName(3, "ICQ_online.gif");
            ilServices.Images.SetKeyName(4, "MSN_online.gif");
            ilServices.Images.SetKeyName(5, "skype_online.gif");
            ilServices.Images.SetKeyName(6, "yahoo_online.gif");

            lbAccount.Location = new Point(9, 40);
            lbAccount.Name = "lbAccount";
            lbAccount.Size = new Size(58, 24);
            lbAccount.TabIndex = 3;
            lbAccount.TextAlign = ContentAlignment.MiddleLeft;

            lbGroup.Location = new Point(9, 72);
            lbGroup.Name = "lbGroup";
            lbGroup.Size = new Size(45, 21);
            lbGroup.TabIndex = 4;
            lbGroup.TextAlign = ContentAlignment.MiddleLeft;

            btAdd.Location = new Point(9, 168);
            btAdd.Name = "btAdd";
            btAdd.Size = new Size(47, 23);
            btAdd.TabIndex = 4;
            btAdd.UseVisualStyleBackColor = true;
            btAdd.Click += new EventHandler(btAdd_Click);

            cbGroup.DropDownStyle = ComboBoxStyle.DropDownList;
            cbGroup.FormattingEnabled = true;
            cbGroup.Location = new Point(75, 72);
            cbGroup.Name = "cbGroup";
            cbGroup.Size = new Size(166, 21);
            cbGroup.TabIndex = 3;

            cbAccount.DropDownStyle = ComboBoxStyle.DropDownList;
            cbAccount.FormattingEnabled = true;
            cbAccount.Location = new Point(75, 40);
            cbAccount.Name = "cbAccount";
            cbAccount.Size = new Size(167, 21);
            cbAccount.TabIndex = 2;

            lbService.Location = new Point(9, 8);
            lbService.Name = "lbService";
            lbService.Size = new Size(56, 23);
            lbService.TabIndex = 1;
            lbService.TextAlign = ContentAlignment.MiddleLeft;

            btAddFromList.FlatStyle = FlatStyle.System;
            btAddFromList.Location = new Point(149, 168);
            btAddFromList.Name = "btAddFromList";
            btAddFromList.Size = new Size(93, 23);
            btAddFromList.TabIndex = 21;
            btAddFromList.Click += new EventHandler(btAddFromList_Click);

            icbServices.DrawMode = DrawMode.OwnerDrawFixed;
            icbServices.DropDownStyle = ComboBoxStyle.DropDownList;
            icbServices.ImageList = ilServices;
            icbServices.Indent = 0;
            icbServices.ItemHeight = 15;
            icbiAllServices.Font = null;
            icbiAllServices.Image = "0";
            icbiAllServices.ImageIndex = 0;
            icbiAllServices.IndentLevel = 0;
            icbiAllServices.Item = null;
            icbiAllServices.Text = "All Services";
            icbiYahoo.Font = null;
            icbiYahoo.Image = "6";
            icbiYahoo.ImageIndex = 6;
            icbiYahoo.IndentLevel = 0;
            icbiYahoo.Item = null;
            icbiYahoo.Text = "Yahoo";
            icbiYahooJapan.Font = null;
            icbiYahooJapan.Image = "6";
            icbiYahooJapan.ImageIndex = 6;
            icbiYahooJapan.IndentLevel = 0;
            icbiYahooJapan.Item = null;
            icbiYahooJapan.Text = "YahooJapan";
            icbiSkype.Font = null;
            icbiSkype.Image = "5";
            icbiSkype.ImageIndex = 5;
            icbiSkype.IndentLevel = 0;
            icbiSkype.Item = null;
            icbiSkype.Text = "Skype";
            icbiAIM.Font = null;
            icbiAIM.Image = "1";
            icbiAIM.ImageIndex = 1;
            icbiAIM.IndentLevel = 0;
            icbiAIM.Item = null;
            icbiAIM.Text = "AIM";
            icbiGTalk.Font = null;
            icbiGTalk.Image = "2";
            icbiGTalk.ImageIndex = 2;
            icbiGTalk.IndentLevel = 0;
            icbiGTalk.Item = null;
            icbiGTalk.Text = "GTalk";
            icbiICQ.Font = null;
            icbiICQ.Image = "3";
            icbiICQ.ImageIndex = 3;
            icbiICQ.IndentLevel = 0;
            icbiICQ.Item = null;
            icbiICQ.Text = "ICQ";
            icbiMSN.Font = null;
            icbiMSN.Image = "4";
            icbiMSN.ImageIndex = 4;
            icbiMSN.IndentLevel = 0;
            icbiMSN.Item = null;
            icbiMSN.Text = "MSN";
            icbServices.Items.AddRange(new ImageComboBoxItem[]
                                           {
                                               icbiAllServices,
                                               icbiYahoo,
                                               icbiYahooJapan,
                                               icbiSkype,
                                               icbiAIM,
                                               icbiGTalk,
                                               icbiICQ,
                                               icbiMSN
                                           });
            icbServices.Location = new Point(75, 8);
            icbServices.Name = "icbServices";
            icbServices.Size = new Size(167, 21);
            icbServices.TabIndex = 22;
            icbServices.SelectedIndexChanged += new EventHandler(icbServices_SelectedIndexChanged);

            gbScreenName.Controls.Add(tbScreenName);
            gbScreenName.FlatStyle = FlatStyle.System;
            gbScreenName.Location = new Point(9, 104);
            gbScreenName.Name = "gbScreenName";
            gbScreenName.Size = new Size(233, 56);
            gbScreenName.TabIndex = 13;
            gbScreenName.TabStop = false;
            gbScreenName.Visible = false;

            tbScreenName.Location = new Point(9, 24);
            tbScreenName.Name = "tbScreenName";
            tbScreenName.Size = new Size(214, 20);
            tbScreenName.TabIndex = 2;

            gbUserID.Controls.Add(tbUserID);
            gbUserID.FlatStyle = FlatStyle.System;
            gbUserID.Location = new Point(9, 104);
            gbUserID.Name = "gbUserID";
            gbUserID.Size = new Size(233, 56);
            gbUserID.TabIndex = 19;
            gbUserID.TabStop = false;
            gbUserID.Visible = false;

            tbUserID.Location = new Point(9, 24);
            tbUserID.Name = "tbUserID";
            tbUserID.Size = new Size(214, 20);
            tbUserID.TabIndex = 2;
            tbUserID.TextChanged += new EventHandler(tbUserID_TextChanged);

            lvResult.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            lvResult.Columns.AddRange(new ColumnHeader[]
                                          {
                                              chResult,
                                              clFirstName,
                                              clLastName,
                                              clEmail
                                          });
            lvResult.FullRowSelect = true;
            lvResult.Location = new Point(252, 8);
            lvResult.Name = "lvResult";
            lvResult.Size = new Size(485, 280);
            lvResult.TabIndex = 20;
            lvResult.UseCompatibleStateImageBehavior = false;
            lvResult.View = View.Details;

            chResult.Text = "";
            chResult.Width = 94;

            clFirstName.Text = "";
            clFirstName.TextAlign = HorizontalAlignment.Center;
            clFirstName.Width = 89;

            clLastName.Text = "";
            clLastName.TextAlign = HorizontalAlignment.Center;
            clLastName.Width = 112;

            clEmail.Text = "";
            clEmail.TextAlign = HorizontalAlignment.Center;
            clEmail.Width = 114;

            gbEmailAddress.Controls.Add(tbEmailAddress);
            gbEmailAddress.FlatStyle = FlatStyle.System;
            gbEmailAddress.Location = new Point(9, 104);
            gbEmailAddress.Name = "gbEmailAddress";
            gbEmailAddress.Size = new Size(233, 56);
            gbEmailAddress.TabIndex = 11;
            gbEmailAddress.TabStop = false;
            gbEmailAddress.Text = "E-mail";
            gbEmailAddress.Visible = false;

            tbEmailAddress.Location = new Point(9, 24);
            tbEmailAddress.Name = "tbEmailAddress";
            tbEmailAddress.Size = new Size(214, 20);
            tbEmailAddress.TabIndex = 1;

            gbICQNumber.Controls.Add(tbICQNumber);
            gbICQNumber.FlatStyle = FlatStyle.System;
            gbICQNumber.Location = new Point(9, 104);
            gbICQNumber.Name = "gbICQNumber";
            gbICQNumber.Size = new Size(233, 56);
            gbICQNumber.TabIndex = 23;
            gbICQNumber.TabStop = false;
            gbICQNumber.Visible = false;

            tbICQNumber.Location = new Point(9, 24);
            tbICQNumber.Name = "tbICQNumber";
            tbICQNumber.Size = new Size(214, 20);
            tbICQNumber.TabIndex = 2;

            AutoScaleDimensions = new SizeF(7F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(744, 295);
            Controls.Add(gbUserID);
            Controls.Add(gbEmailAddress);
            Controls.Add(gbICQNumber);
            Controls.Add(gbScreenName);
            Controls.Add(lbService);
            Controls.Add(lvResult);
            Controls.Add(icbServices);
            Controls.Add(btAdd);
            Controls.Add(lbGroup);
            Controls.Add(lbAccount);
            Controls.Add(cbGroup);
            Controls.Add(btAddFromList);
            Controls.Add(btSearch);
            Controls.Add(cbAccount);
            Font = new Font("MS UI Gothic", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = "FrmFindAddContacts";
            StartPosition = FormStartPosition.CenterParent;
            Move += new EventHandler(FrmFindAddContacts_Move);
            Load += new EventHandler(FrmFindAddContacts_Load);
            gbScreenName.ResumeLayout(false);
            gbScreenName.PerformLayout();
            gbUserID.ResumeLayout(false);
            gbUserID.PerformLayout();
            gbEmailAddress.ResumeLayout(false);
            gbEmailAddress.PerformLayout();
            gbICQNumber.ResumeLayout(false);
            gbICQNumber.PerformLayout();
            ResumeLayout(false);
        }
    }
}
#endregion
