/*
 * Builds and runs the main contact-list window of a multi-network messenger: the constructor shows
 * a login notice, checks the Windows Run entry and the Skype client, and creates the per-network
 * account tables and child forms, then Load restores the saved view, signs in auto-login accounts
 * and opens POP3 clients, or opens the preferences dialog when no configuration exists. Menu and
 * tree handlers then act on the selected node, and Chat, RemoveContact and RemoveBlockContact
 * reach each network's service object through a table keyed by the owning account's user ID. A 200
 * ms timer keeps hiding the tree's horizontal scrollbar from Load until CloseMain, which saves
 * window, view and contact state when the form really closes instead of hiding.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Data;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;
using FarsiLibrary.Win;
using System.Diagnostics;
using Microsoft.Win32;
using GARVAVIK.Services;
using GARVAVIK.Properties;
using System.Text.RegularExpressions;

namespace GARVAVIK
{
    public partial class FrmMain : Form
    {

        #region Variables

        #region Default
        /// <summary>
        /// Holds the designer-created components of this form.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private ArrayList arrRemoveContact = new ArrayList();
        private ArrayList arrSkypeAccount = new ArrayList();
        /// <summary>
        /// When not null, a double click on the tree selects the root node with this key and does
        /// nothing else.
        /// </summary>
        private string strTextNode = null;
        private string offlineNode = "Offline";
        private string onlineNode = "Online";
        #endregion

        #region Hight light treeview
        public bool bHover = false;
        /// <summary>
        /// Fires every 200 ms on a thread-pool thread once Load starts it; the handler marshals to
        /// the UI thread because the tree's handle may only be touched there.
        /// </summary>
        System.Timers.Timer killHScroll = new System.Timers.Timer(200);
        #endregion

        /// <summary>
        /// Set only by the Exit menu item; while false, closing the window other than at Windows
        /// shutdown just hides it.
        /// </summary>
        private bool ExitSysTray = false; 
        #endregion

        #region Construct and load
        /// <summary>
        /// Order matters here: the login notice is shown before the slower registry, Skype and form
        /// setup, and the saved size and location are applied at the end, after all child forms and
        /// tables exist.
        /// </summary>
        public FrmMain()
        {
            InitializeComponent();
            // Mouse capture is given to the contact tree as soon as the designer controls exist.
            tvContacts.Capture = true;            
            try
            {
                frmLoginAlert = new FrmLoginAlert();
                Point p = Settings.Default.FormLocation;
                Size s = Settings.Default.FormSize;
                // Centres the notice horizontally over the saved window bounds and places it a
                // fixed 186 pixels below the saved top; with a saved X of 100, width 300 and a
                // notice 200 wide it lands at X 150.
                frmLoginAlert.Location = new Point(p.X + (s.Width - frmLoginAlert.Width) / 2, p.Y + 186);
                frmLoginAlert.Show();
                // Lets the notice paint before the constructor continues its blocking work.
                Application.DoEvents();
                // Runs before any Program.Language lookup further down in this constructor.
                getLanguageList();

                #region Auto run
                // The Run key is opened for writing under HKLM. If that is refused, OpenSubKey
                // throws; the error is logged and the rest of the constructor's setup still runs.
                try
                {
                RegistryKey hKey = Registry.LocalMachine.OpenSubKey(@"Software\MicroSoft\Windows\CurrentVersion\Run", true);
                if (hKey != null)
                {
                    // When the ALVELIO entry is absent, it is created pointing at M2T.exe in the
                    // application folder, so a first run with write access registers the program
                    // for start-up.
                    if (hKey.GetValue("ALVELIO") != null)
                    {
                        object objValue = hKey.GetValue("ALVELIO");
                        if (objValue.ToString().CompareTo(Program.PathApp + @"\M2T.exe") != 0)
                        {
                            hKey.SetValue("OM", Program.PathApp + @"\M2T.exe");
                        }
                    }
                    else
                    {
                        hKey.SetValue("ALVELIO", Program.PathApp + @"\M2T.exe");
                    }
                }
                else
                {
                    Program.SaveExceptionError("Check-Autorun", "FrmMain", "Can not open registry");
                }
                }
                catch (Exception ex)
                {
                    Program.SaveExceptionError("Check-Autorun", "FrmMain", ex.ToString());
                }
                #endregion

                #region Check Skype client
                // HKCU is checked first, then HKLM. If neither key exists, chattingSkypeAccount
                // stays null. If a key exists without SkypePath, it also stays null, and no
                // message is shown in that case. A registry or Skype start-up error is logged and
                // does not stop the rest of the set-up.
                try
                {
                // The per-user key is preferred; the machine-wide key is only read when no
                // per-user key exists.
                RegistryKey regSkype = Registry.CurrentUser.OpenSubKey(@"Software\Skype\Phone");
                if (regSkype == null)
                {
                    regSkype = Registry.LocalMachine.OpenSubKey(@"Software\Skype\Phone");
                    if (regSkype == null)
                    {
                        OMMessageBox frmShowError = new OMMessageBox();
                        // Shown without stopping set-up, so the main window still opens for the
                        // other networks.
                        frmShowError.Show(Program.Language["YouDontInstallSkypeClient"],Program.Language["SorryForInconvenient"]);
                        Application.DoEvents();
                        chattingSkypeAccount = null;
                    }
                    else
                    {
                        if (regSkype.GetValue("SkypePath") != null)
                        {
                            // The Skype service is created only when the registry names a
                            // SkypePath, so code using chattingSkypeAccount must allow for it
                            // being null.
                            chattingSkypeAccount = new ServiceSkype(this);
                        }
                    }
                }
                else
                {
                    if (regSkype.GetValue("SkypePath") != null)
                    {
                        chattingSkypeAccount = new ServiceSkype(this);
                    }
                }
                }
                catch (Exception ex)
                {
                    Program.SaveExceptionError("Check-Skype", "FrmMain", ex.ToString());
                }
                #endregion

                // These forms are created once and reused for the life of the main window; Load
                // and the menu handlers refer to them.
                formSettingPreference = new FrmSettingPreference();
                formConversation = new FrmConversation(this);
                formAccountManager = new FrmAccountManager();
                formProfile = new FrmProfile();
                // Each network table maps an account's user ID to its service object; Chat,
                // SetAvartaForConversation and RemoveBlockContact look services up by
                // AccountInfo.UserID.
                chattingGTalkAccount = new Hashtable();
                chattingYahooAccount = new Hashtable();
                chattingMSNAccount = new Hashtable();
                chattingAIMAccount = new Hashtable();
                chattingICQAccount = new Hashtable();

                // Maps each POP3 account's full name to its client; Load fills it from the
                // configuration.
                POP3EMail = new Hashtable();
                
                // Secondary tree kept beside tvContacts; RemoveBlockContact takes removed contacts
                // out of both.
                tvTempContact = new TreeView();

                this.Size = s;
                this.Location = p;
                this.killHScroll.AutoReset = true;
                // The handler is attached here but the timer only runs once Load starts it.
                this.killHScroll.Elapsed += new System.Timers.ElapsedEventHandler(killHScroll_Elapsed);
            }
            catch (Exception ex)
            {
                // Any failure outside the two guarded regions ends the set-up early and is shown
                // to the user rather than logged.
                OMMessageBox frmShowError = new OMMessageBox();
                frmShowError.Show(ex.Message);
            }
        }

        /// <summary>
        /// Kill horizontal scrollbar
        /// </summary>
        private void KillScroll()
        {
            try
            {
                // Bar value 0 selects the horizontal scrollbar, so only that bar is hidden and the
                // vertical one is left alone.
                ShowScrollBar(this.tvContacts.Handle, 0, false);
            }
            catch (Exception ex)
            {
                // Where user32 has no ShowScrollBar (Mono), the timer is stopped so the failure is
                // logged once and the UI thread keeps running.
                killHScroll.Stop();
                Program.SaveExceptionError("KillScroll", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Timer to kill horizontal scrollbar
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void killHScroll_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            // BeginInvoke queues KillScroll on the UI thread without blocking the timer thread.
            this.BeginInvoke((KillScrollDelegate)KillScroll);
        }

        #region Method

        /// <summary>
        /// Load restores the sort and offline menu state saved by CloseMain, applies skins, reads
        /// the configuration, then either asks for first-time settings or connects accounts; any
        /// failure is logged and leaves the rest of Load undone.
        /// </summary>
        private void FrmMain_Load(object sender, EventArgs e)
        {
            try
            {
                //Ham ho tro highlight cho treeview
                // Where user32 lacks these entry points (Mono) the error is logged and the rest of
                // Load still runs.
                try
                {
                int styles = GetWindowLong(tvContacts.Handle, GWL_STYLE);
                // Adds the no-tooltips style bit to the tree's current style with a bitwise OR,
                // keeping every other style bit as it was.
                SetWindowLong(tvContacts.Handle, GWL_STYLE, styles | TVS_NOTOOLTIPS);
                }
                catch (Exception ex)
                {
                    Program.SaveExceptionError("FrmMain_Load", "FrmMain", ex.ToString());
                }
                // From here on the timer keeps hiding the horizontal scrollbar every 200 ms until
                // CloseMain disposes it.
                this.killHScroll.Start();

                //Apply skin
                Program.skinCrafter.SetCustomSkinWnd(btHori.Handle.ToInt32(), "btHori2", false);
                // Each control is skinned by passing its window handle as a 32-bit integer
                // together with the name of the skin section to use.
                Program.skinCrafter.SetCustomSkinWnd(btStatus.Handle.ToInt32(), "btFrmMain", false);
                Program.skinCrafter.SetCustomSkinWnd(btUser.Handle.ToInt32(), "btFrmMain", false);
                Program.skinCrafter.SetCustomSkinWnd(btAddAContact.Handle.ToInt32(), "btMail", false);
                Program.skinCrafter.SetCustomSkinWnd(btMail.Handle.ToInt32(), "btMail", false);
                Program.skinCrafter.SetCustomSkinWnd(gbContact.Handle.ToInt32(), "gbContact", false);
                Program.skinCrafter.SetCustomSkinWnd(tvContacts.Handle.ToInt32(), "tvContact", false);

                // Saved values 0 to 3 map to sort by service, status, group and name; any other
                // value falls back to sort by service, the same default CloseMain writes when it
                // finds sort by service checked.
                switch (Settings.Default.MenuCheck)
                {
                    case 0:
                        miByService.Checked = true;
                        break;

                    case 1:
                        miByStatus.Checked = true;
                        break;

                    case 2:
                        miByGroup.Checked = true;
                        break;
                    case 3:
                        miByName.Checked = true;
                        break;

                    default:
                        miByService.Checked = true;
                        break;
                }
                // The stored value is inverted: 0 means show offline contacts and 1 means hide
                // them, matching what CloseMain writes.
                if (Settings.Default.MiShowOffline == 0)
                {
                    miShowOfflineContacts.Checked = true;
                }
                else
                {
                    miShowOfflineContacts.Checked = false;
                }

                //Đọc các cấu hình
                formSettingPreference.InitializeConfig();

                // Accounts must be loaded before the auto-login loop below, which reads
                // Program.account.
                loadAccount();
                formAccountManager.formMain = this;

                //Load own avatar to main form and conversation
                Program.imgCurrentAvatar = this.pbAvatar.Image;
                // The user button copies the label's text and width so both show the same name at
                // the same size.
                this.btUser.Text = this.lbUser.Text;
                this.btUser.Width = this.lbUser.Width;

                // An empty configuration counts as a first run: the notice is hidden, the
                // preferences dialog is shown modally, and the main window is hidden after it
                // closes.
                if (Program.configInfo.Count == 0)
                {
                    if (frmLoginAlert.Visible)
                    {
                        frmLoginAlert.Visible = false;
                    }

                    formSettingPreference.ApplyLanguage();
                    formSettingPreference.ShowDialog(this);
                    this.Visible = false;
                }
                else
                {
                    //auto login
                    foreach(AccountInfo item in Program.account.AutoLoginAccounts)
                    {
                        // Each auto-login account is connected in list order through
                        // ConnectService.
                        ConnectService(item);
                    }

                    for (int i = 0; i < Program.configInfo.AccountPOP3.Count; i++)
                    {
                        string server = Program.configInfo.AccountPOP3[i].Server;
                        string fullName = Program.configInfo.AccountPOP3[i].FullName;
                        string pass = Program.configInfo.AccountPOP3[i].Password;
                        // The client is built from server, port, user name, password and full name
                        // of the configured POP3 account.
                        POP3client pop = new POP3client(server, Program.configInfo.AccountPOP3[i].Port, Program.configInfo.AccountPOP3[i].UserName, pass, fullName);
                        // Hashtable.Add throws when two POP3 accounts share a full name; the outer
                        // catch then logs it and ApplyLanguage below is not reached.
                        POP3EMail.Add(fullName, pop);
                    }
                }

                // Runs last so the texts of menus and controls set above are translated.
                ApplyLanguage();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmMain_Load", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Pushes the user's own picture to every conversation tab, both those in the strip and
        /// those kept in tabItemCollection, then to each connected network that supports a picture.
        /// </summary>
        public void SetAvartaForConversation(Image imgAvarta)
        {
            try
            {
                //create new messenger
                foreach (FATabStripItem item in formConversation.tabConversation.Items)
                {
                    ((UsCtrTabpage)item.Controls[0]).ImageSetMine(imgAvarta);
                }
                //Mới mở
                foreach (FATabStripItem item in formConversation.tabItemCollection.Items)
                {
                    ((UsCtrTabpage)item.Controls[0]).ImageSetMine(imgAvarta);
                }

                //connected messenger
                if (Program.account.NumberAccountConnected > 0)
                {
                    // The network is chosen per connected account: AIM and ICQ use that account's
                    // service; GTalk and MSN walk every service of their kind, so with two MSN
                    // accounts connected each connected MSN service gets SetAvatar twice.
                    foreach (AccountInfo account in Program.account.ConnectedAccount)
                    {
                        switch (account.Service)
                        {
                            case Service.AIM:
                                ServiceAIM aim = (ServiceAIM)chattingAIMAccount[account.UserID];
                                aim.SetBuddyIcon();
                                break;
                            case Service.ICQ:
                                {
                                    // ICQ is given a file path, so nothing is sent until a picture
                                    // path has been configured.
                                    if (!string.IsNullOrEmpty(Program.configInfo.PathAvatar))
                                    {
                                        ServiceICQ icq = (ServiceICQ)chattingICQAccount[account.UserID];
                                        icq.SetAvatar(Program.configInfo.PathAvatar);
                                    }

                                    break;
                                }
                            case Service.GTalk:
                                foreach (ServiceGTalk gtalk in chattingGTalkAccount.Values)
                                {
                                    if (gtalk.GtalkConnection.Authenticated)
                                        gtalk.SetAvatar();
                                }

                                break;

                            case Service.MSN:
                                foreach (ServiceMSN msn in chattingMSNAccount.Values)
                                {
                                    if (msn.Messenger.Connected)
                                        msn.SetAvatar();
                                }
                                break;

                            // Skype, Yahoo and Yahoo Japan get no picture update here.
                            case Service.Skype:
                                break;

                            case Service.Yahoo:
                                break;

                            case Service.YahooJapan:
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SetAvartaForConversation", "FrmMain", ex.ToString());
            }
        }

        #endregion

        #region Unuse
        /// <summary>
        /// Clicking the user-name button does the same as the My Profile menu item.
        /// </summary>
        private void btUser_Click(object sender, EventArgs e)
        {
            try
            {
                miMyProfile_Click(sender, e);               
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btUser_Click", "FrmMain", ex.ToString());
            }
        }

        private void FrmMain_Move(object sender, EventArgs e)
        {
            try
            {
                // Moving the main window closes an open profile form instead of moving it along.
                if (formProfile.Visible)
                    formProfile.Close();

                if (frmLoginAlert.Visible)
                {
                    Point screen = this.PointToScreen(tvContacts.Location);
                    // Keeps the login notice centred over the window and a fixed 107 pixels below
                    // the screen position of the contact tree.
                    Point p = new Point(this.Location.X + (this.Width - frmLoginAlert.Width) / 2, screen.Y + 107);
                    frmLoginAlert.Location = p;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmMain_Move", "FrmMain", ex.ToString());
            }
        }

        #endregion
        #endregion

        #region EventForm
        /// <summary>
        /// Builds the status menu each time it opens: the global status items are enabled only
        /// while some account is connecting, and a submenu is shown for each network that has at
        /// least one account.
        /// </summary>
        private void btStatus_Click(object sender, EventArgs e)
        {
            try
            {
                if (Program.account.Count == 0)
                {
                    // With no accounts at all the menu is hidden and nothing else is changed.
                    cmStatus.Visible = false;
                    return;
                }

                // The menu is opened under the button before its items are updated; DoEvents lets
                // it draw first.
                cmStatus.Show(btStatus, new Point(0, btStatus.Height));
                Application.DoEvents();
                if (Program.account.NumberAccountOnConnect > 0)
                {
                    miStatusAvailable.Enabled = true;
                    miStatusAvailableWithMessage.Enabled = true;
                    miStatusAway.Enabled = true;
                    miStatusAwayWithMessage.Enabled = true;
                    miStatusInvisible.Enabled = true;
                }
                else
                {
                    miStatusAvailable.Enabled = false;
                    miStatusAvailableWithMessage.Enabled = false;
                    miStatusAway.Enabled = false;
                    miStatusAwayWithMessage.Enabled = false;
                    miStatusInvisible.Enabled = false;
                }

                #region Status Availabe with message
                // When AIM is the only connected network, available with a message is disabled.
                if (Program.account.AccountGTalk.NumberAccountConnected == 0
                    && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                    && Program.account.AccountYahoo.NumberAccountConnected == 0
                    && Program.account.AccountSkype.NumberAccountConnected == 0
                    && Program.account.AccountMSN.NumberAccountConnected == 0
                    && Program.account.AccountICQ.NumberAccountConnected == 0
                    && Program.account.AccountAIM.NumberAccountConnected > 0)
                {
                    miStatusAvailableWithMessage.Enabled = false;
                }

                // When ICQ is the only connected service, both "available" and "available with
                // message" are disabled in the menu just shown; the next opening enables them
                // again.
                if (Program.account.AccountGTalk.NumberAccountConnected == 0
                    && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                    && Program.account.AccountYahoo.NumberAccountConnected == 0
                    && Program.account.AccountSkype.NumberAccountConnected == 0
                    && Program.account.AccountMSN.NumberAccountConnected == 0
                    && Program.account.AccountICQ.NumberAccountConnected > 0
                    && Program.account.AccountAIM.NumberAccountConnected == 0)
                {
                    miStatusAvailableWithMessage.Enabled = false;
                    miStatusAvailable.Enabled = false;
                }
                #endregion
                
                #region Logon form
                if (Program.account.Count > 0)
                {   
                    toolStripSeparator15.Visible = true;
                    //MSN
                    if (Program.account.AccountMSN.Count > 0)
                    {
                        // The network's item is added back to the menu if an earlier opening
                        // removed it, and its submenu is rebuilt from scratch so it matches the
                        // current accounts.
                        if (!cmStatus.Items.Contains(miStatusMSN))
                        {
                            cmStatus.Items.Add(miStatusMSN);
                        }

                        miStatusMSN.Visible = true;
                        miStatusMSN.DropDownItems.Clear();
                        miStatusMSN.DropDownItems.AddRange(getMenuMSN());
                    }
                    else
                    {
                        miStatusMSN.Visible = false;
                        // A network with no accounts is hidden and also taken out of the menu, so
                        // the Contains check above adds it again later.
                        cmStatus.Items.Remove(miStatusMSN);
                    }
                    //GTalk
                    if (Program.account.AccountGTalk.Count > 0)
                    {
                        if (!cmStatus.Items.Contains(miStatusGTalk))
                        {
                            cmStatus.Items.Add(miStatusGTalk);
                        }

                        miStatusGTalk.Visible = true;
                        miStatusGTalk.DropDownItems.Clear();
                        miStatusGTalk.DropDownItems.AddRange(getMenuGTalk());
                    }
                    else
                    {
                        miStatusGTalk.Visible = false;
                        cmStatus.Items.Remove(miStatusGTalk);
                    }

                    //AIM
                    if (Program.account.AccountAIM.Count > 0)
                    {
                        if (!cmStatus.Items.Contains(miStatusAIM))
                        {
                            cmStatus.Items.Add(miStatusAIM);
                        }

                        miStatusAIM.Visible = true;
                        miStatusAIM.DropDownItems.Clear();
                        miStatusAIM.DropDownItems.AddRange(addMenuStatusAIM());
                    }
                    else
                    {
                        miStatusAIM.Visible = false;
                        cmStatus.Items.Remove(miStatusAIM);
                    }
                    //ICQ
                    if (Program.account.AccountICQ.Count > 0)
                    {
                        if (!cmStatus.Items.Contains(miStatusICQ))
                        {
                            cmStatus.Items.Add(miStatusICQ);
                        }
                        miStatusICQ.Visible = true;
                        miStatusICQ.DropDownItems.Clear();
                        miStatusICQ.DropDownItems.AddRange(addMenuStatusICQ());
                    }
                    else
                    {
                        miStatusICQ.Visible = false;
                        cmStatus.Items.Remove(miStatusICQ);
                    }

                    //Yahoo
                    if (Program.account.AccountYahoo.Count > 0)
                    {
                        if (!cmStatus.Items.Contains(miStatusYahoo))
                        {
                            cmStatus.Items.Add(miStatusYahoo);
                        }

                        miStatusYahoo.Visible = true;
                        miStatusYahoo.DropDownItems.Clear();
                        miStatusYahoo.DropDownItems.AddRange(getMenuYahoo());
                    }
                    else
                    {
                        miStatusYahoo.Visible = false;
                        cmStatus.Items.Remove(miStatusYahoo);
                    }

                    //Skype
                    if (Program.account.AccountSkype.Count > 0)
                    {
                        if (!cmStatus.Items.Contains(miStatusSkype))
                        {
                            cmStatus.Items.Add(miStatusSkype);
                        }

                        miStatusSkype.Visible = true;
                        miStatusSkype.DropDownItems.Clear();
                        // Skype gets one submenu item, since the Skype client is used as a single
                        // connection.
                        miStatusSkype.DropDownItems.Add(skypeMenuItem());
                    }
                    else
                    {
                        miStatusSkype.Visible = false;
                        cmStatus.Items.Remove(miStatusSkype);
                    }
                }
                #endregion
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btStatus_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Contacts can only be searched for and added while at least one account is connected.
        /// </summary>
        private void btAddAContact_Click(object sender, EventArgs e)
        {
            try
            {
                if (Program.account.ConnectedAccount.Count == 0)
                {
                    OMMessageBox frmShowMessage = new OMMessageBox();
                    frmShowMessage.Show(Program.Language["YouMustCurrentLoginInAtLeastOneService"], Program.Language["SorryForInconvenient"]);
                }
                else
                {
                    FrmFindAddContacts frmFind = new FrmFindAddContacts();
                    frmFind.ShowDialog(this);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btAddAContact_Click", "FrmMain", ex.ToString());
            }
        }
        #endregion

        #region EventTreeview
        /// <summary>
        /// Checks the name in order: empty, reserved, then already used, and stops at the first
        /// failure with a message; only the group view also adds a node to the tree.
        /// </summary>
        private void miAddGroup_Click(object sender, EventArgs e)
        {
            try
            {
                FrmAddGroup frmAddGroup = new FrmAddGroup();
                if (frmAddGroup.ShowDialog(this) == DialogResult.OK)
                {
                    //Check name null
                    if (string.IsNullOrEmpty(frmAddGroup.txtGroupName.Text.Trim()))
                    {
                        OMMessageBox frmShowMessage = new OMMessageBox();
                        frmShowMessage.Show(Program.Language["GroupNameCanNot"]);                        
                        return;
                    }

                    //Kiem tra ten group co trung trong cac service
                    if (frmAddGroup.txtGroupName.Text.Trim().ToLower() == "AIM".ToLower() ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "ICQ".ToLower() ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "MSN".ToLower() ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "GTalk".ToLower() ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "Skype".ToLower() ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "Yahoo".ToLower() ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "YahooJapan".ToLower() ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "online" ||
                        frmAddGroup.txtGroupName.Text.Trim().ToLower() == "offline"
                        )
                    {
                        OMMessageBox frmShowMessage = new OMMessageBox();
                        frmShowMessage.Show(Program.Language["PleaseEnteredAnOther"]);
                        return;
                    }
                    // The name stored in GroupList and the tree is the getUnicode form of the
                    // entered text.
                    string name = getUnicode(frmAddGroup.txtGroupName.Text);
                    if (miByName.Checked || miByService.Checked || miByStatus.Checked)
                    {
                        //Kiếm tra group có trùng
                        foreach (string item in Program.GroupList)
                        {
                            // Duplicates are found case-insensitively, so "Friends" is refused
                            // when "friends" exists.
                            if (item.ToLower().Equals(name.ToLower()))
                            {
                                OMMessageBox frmShowMessage = new OMMessageBox();
                                frmShowMessage.Show(Program.Language["ThisGroupIsAlreadyExist"]);
                                return;
                            }
                        }

                        Program.GroupList.Add(name);
                    }
                    else if(miByGroup.Checked)
                    {
                        foreach (string item in Program.GroupList)
                        {
                            if (item.ToLower().Equals(name.ToLower()) ||
                                tvContacts.Nodes.ContainsKey(name.ToLower()))
                            {
                                OMMessageBox frmShowMessage = new OMMessageBox();
                                frmShowMessage.Show(Program.Language["ThisGroupIsAlreadyExist"]);
                                return;
                            }
                        }                        

                        TreeNode node = new TreeNode();
                        node.Name = name;
                        node.Text = name;
                        if (tvContacts.Nodes.ContainsKey("Others".ToLower()))
                        {
                            // The new group is inserted at the index of the others node, so that
                            // node stays after it; when no such node exists the tree gets no node
                            // and only GroupList gains the name.
                            tvContacts.Nodes.Insert(tvContacts.Nodes["Others".ToLower()].Index, node);
                        }

                        Program.GroupList.Add(name);
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAddGroup_Click", "FrmMain", ex.ToString());
            }
        }

        private void miAddContact_Click(object sender, EventArgs e)
        {
            try
            {
                if (Program.account.ConnectedAccount.Count == 0)
                {
                    OMMessageBox frmShowMessage = new OMMessageBox();
                    frmShowMessage.Show(Program.Language["YouMustCurrentLoginInAtLeastOneService"], Program.Language["SorryForInconvenient"]);
                }
                else
                {
                    // The search dialog is modal; it is closed once it returns.
                    FrmFindAddContacts frmFind = new FrmFindAddContacts();
                    frmFind.ShowDialog(this);
                    frmFind.Close();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAddContact_Click", "FrmMain", ex.ToString());
            }
        }
        #endregion

        #region EventChooseStatus
        /// <summary>
        /// The close is cancelled and the window hidden unless Windows is shutting down or the Exit
        /// menu item set ExitSysTray; only a close that goes through reaches CloseMain.
        /// </summary>
        private void FrmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason != CloseReason.WindowsShutDown)
                if (ExitSysTray == false)
                {
                    e.Cancel = true;
                    Hide();
                    return;
                }

            CloseMain();
        }

        /// <summary>
        /// With Skype protocol version 7, the Image folder under the application folder is deleted
        /// with everything in it; any failure here is ignored.
        /// </summary>
        private void FrmMain_FormClosed(object sender, FormClosedEventArgs e)
        {
            try
            {
                if (chattingSkypeAccount.ProtocolVersion == 7)
                {
                    if (Directory.Exists(Program.PathApp + "\\Image"))
                    {
                        Directory.Delete(Program.PathApp + "\\Image", true);
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Closes the conversation window, stops the scrollbar timer, saves window and view
        /// settings, turns Skype's silent mode off and saves contacts, accounts and configuration;
        /// a failure at any step skips the steps after it.
        /// </summary>
        private void CloseMain()
        {
            try
            {
                formConversation.Close();
                // Disposing the timer stops further BeginInvoke calls onto a form that is closing.
                killHScroll.Dispose();
                this.Refresh();

                Settings.Default.FormSize = this.Size;
                // The location is saved when either coordinate is at least zero, so (-8, 120) is
                // saved but (-5, -5) is not.
                if (this.Location.X >= 0 || this.Location.Y >= 0)
                {
                    Settings.Default.FormLocation = this.Location;
                }

                // Writes the inverse of the mapping read in Load; when none of the first three
                // items is checked, 3 (sort by name) is stored.
                if (miByService.Checked)
                    Settings.Default.MenuCheck = 0;
                else if (miByStatus.Checked)
                    Settings.Default.MenuCheck = 1;
                else if (miByGroup.Checked)
                    Settings.Default.MenuCheck = 2;
                else
                    Settings.Default.MenuCheck = 3;

                // Stored inverted, as read in Load: 0 when offline contacts are shown.
                if (miShowOfflineContacts.Checked)
                {
                    Settings.Default.MiShowOffline = 0;
                }
                else
                    Settings.Default.MiShowOffline = 1;

                // The group list is written with the other settings so it is saved by the Save
                // call below.
                Settings.Default.GroupList = Program.GroupList;
                // Mono writes a setting still at its default as an empty value; each is set to itself so its value is written.
                foreach (System.Configuration.SettingsProperty property in Settings.Default.Properties)
                    Settings.Default[property.Name] = Settings.Default[property.Name];
                Settings.Default.Save();

                Process[] skypeProcesses = Process.GetProcessesByName("Skype");
                // Silent mode is turned off only when a Skype process is running and this
                // program's Skype connection is both attached to the API and logged in.
                if (skypeProcesses.Length != 0)
                {
                    if (chattingSkypeAccount != null)
                    {
                        if (chattingSkypeAccount.isAPIConnect && chattingSkypeAccount.isLogin)
                        {
                            ((libSkype.IAccess)chattingSkypeAccount.skypeConnection).SendCommand("SET SILENT_MODE OFF");
                        }
                    }
                }

                // The closing time is set before the three saves run.
                Program.account.ClosedTime = DateTime.Now;
                Program.saveContacts();
                Program.saveAccounts();
                Program.saveConfig();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmMain_FormClosing", "FrmMain", ex.ToString());
            }
        }

        #region End
        private void miAccountManager_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                // The account manager is a single reused form; it is shown only when not already
                // visible.
                if (!formAccountManager.Visible)
                    formAccountManager.Show();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAccountManager_Click", "FrmMain", ex.ToString());
            }
        }

        #endregion

        private void miExit_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                // Setting the flag first makes FrmMain_FormClosing let the close through and run
                // CloseMain.
                ExitSysTray = true;
                this.Close();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miExit_Click", "FrmMain", ex.ToString());
            }
        }

        private void tvContacts_AfterCollapse(object sender, TreeViewEventArgs e)
        {
            try
            {
                // Image 0 is used for collapsed nodes and image 1 for expanded ones, for both
                // normal and selected states.
                e.Node.ImageIndex = 0;
                e.Node.SelectedImageIndex = 0;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_AfterCollapse", "FrmMain", ex.ToString());
            }
        }

        private void tvContacts_AfterExpand(object sender, TreeViewEventArgs e)
        {
            try
            {
                e.Node.ImageIndex = 1;
                e.Node.SelectedImageIndex = 1;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_AfterExpand", "FrmMain", ex.ToString());
            }
        }

        private void miPreference_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();

                // Preferences are shown modally; the main window is repainted after the dialog
                // closes so changed settings show.
                formSettingPreference.ShowDialog(this);
                this.Refresh();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miPreference_Click", "FrmMain", ex.ToString());
            }
        }

        private void tvContacts_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            try
            {
                int X = e.X; //Toa do chuot

                int Y = e.Y; //Toa do chuot

                // While strTextNode is set, a double click only selects that root node and never
                // opens a chat.
                if (strTextNode != null)
                {
                    this.tvContacts.SelectedNode = tvContacts.Nodes[strTextNode];
                    return;
                }

                Point point = new Point(X, Y);

                if (tvContacts.GetNodeAt(point) == null)
                {
                    return;
                }

                TreeNode node = tvContacts.GetNodeAt(point);

                // Nodes without a Tag are group or root nodes, so double-clicking them does
                // nothing.
                if (node.Tag == null)
                    return;

                ContactInfo contact = (ContactInfo)node.Tag;
                AccountInfo account = contact.AccountInfo;

                // A blocked contact is recognised by "block" in its node's image key; chatting
                // with it is refused.
                if (node.ImageKey.Contains("block"))
                {
                    OMMessageBox frmShowMessage = new OMMessageBox();
                    frmShowMessage.Show(Program.Language["YouCannotChatWithBlockedContact"], "ALVELIO MultiMessenger", MessageBoxButtons.OK);
                    return;
                }
                Chat((ContactInfo)node.Tag);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_MouseDoubleClick", "FrmMain", ex.ToString());
            }
        }

        private void tvContacts_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                // Return opens a chat only for a selected node below the root level; Chat itself
                // returns when the node has no contact in its Tag.
                if (e.KeyCode == Keys.Return && tvContacts.SelectedNode != null && tvContacts.SelectedNode.Level > 0)
                {
                    Chat((ContactInfo)tvContacts.SelectedNode.Tag);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_KeyUp", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// The four sort items act as one choice: if the click left this item checked the other
        /// three are cleared, and if it left it unchecked it is checked again, so one item always
        /// stays checked. The other three sort handlers work the same way.
        /// </summary>
        private void miByService_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                if (miByService.Checked)
                {
                    miByStatus.Checked = false;
                    miByGroup.Checked = false;
                    miByName.Checked = false;
                }
                else
                    miByService.Checked = true;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miByService_Click", "FrmMain", ex.ToString());
            }
        }

        private void miByStatus_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                if (miByStatus.Checked)
                {
                    miByService.Checked = false;
                    miByGroup.Checked = false;
                    miByName.Checked = false;
                }
                else
                    miByStatus.Checked = true;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miByStatus_Click", "FrmMain", ex.ToString());
            }
        }

        private void miByGroup_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                if (miByGroup.Checked)
                {
                    miByService.Checked = false;
                    miByStatus.Checked = false;
                    miByName.Checked = false;
                }
                else
                    miByGroup.Checked = true;

            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miByGroup_Click", "FrmMain", ex.ToString());
            }
        }

        private void miByName_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                if (miByName.Checked)
                {
                    miByService.Checked = false;
                    miByStatus.Checked = false;
                    miByGroup.Checked = false;
                }
                else
                    miByName.Checked = true;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miByName_Click", "FrmMain", ex.ToString());
            }
        }   

        private void miSendMessage_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                // Assumes a selected node; with none, the resulting exception is logged by the
                // catch below.
                if (tvContacts.SelectedNode.ImageKey.Contains("block"))
                {
                    OMMessageBox frmShowMessage = new OMMessageBox();
                    frmShowMessage.Show(Program.Language["YouCannotChatWithBlockedContact"], Program.Language["SorryForInconvenient"], MessageBoxButtons.OK);
                    return;
                }

                Chat((ContactInfo)tvContacts.SelectedNode.Tag);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miSendMessage_Click", "FrmMain", ex.ToString());
            }
        }

        private void miRemove_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                // Asks for confirmation and then removes either the selected contact or the
                // selected group.
                RemoveContact();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miRemove_Click", "FrmMain", ex.ToString());
            }
        }

        private void miBock_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                // Toggles the block state of the selected contact.
                BlockContact();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miBock_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Opens the privacy options (block or allow the contacts of an account) for the selected
        /// contact.
        /// </summary>
        private void miPrivacy_Click(object sender, EventArgs e)
        {
            try
            {
                ContactInfo ci = (ContactInfo)tvContacts.SelectedNode.Tag;
                // The privacy form gets the service name as text, this form and the selected
                // contact.
                new FrmPrivacy(ci.AccountInfo.Service.ToString(), this, ci).ShowDialog(this);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miPrivacy_Click", "FrmMain", ex.ToString());
            }
        }

        private void miSendFile_Click(object sender, EventArgs e)
        {
            try
            {

            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miSendFile_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Opens the conversation with a contact on its own network. Tabs are keyed the way the
        /// services key them when a message comes in (account ID followed by contact ID; GTalk by
        /// the two bare JIDs, Skype by the Skype user name): an open tab is selected, a tab kept in
        /// tabItemCollection is brought back, otherwise a new tab page is made. The conversation
        /// window is then shown with the input focused.
        /// </summary>
        private void Chat(ContactInfo ci)
        {
            try
            {
                if (ci == null)
                    return;
                AccountInfo ai = ci.AccountInfo;
                // The tab title uses the screen name, or the user ID when no screen name is set.
                string name = string.IsNullOrEmpty(ci.ScreenName) ? ci.UserID : ci.ScreenName;
                // The default key joins the two IDs without a separator: account "alice" and
                // contact "bob" give "alicebob".
                string key = ai.UserID + ci.UserID;
                ServiceGTalk gtalk = null;
                XMPP.Jid jid = null;
                if (ai.Service == Service.Skype)
                    key = chattingSkypeAccount.skypeUsername + ci.UserID;
                else if (ai.Service == Service.GTalk)
                {
                    gtalk = (ServiceGTalk)chattingGTalkAccount[ai.UserID];
                    // The contact's JID comes from its Tag when that holds one, otherwise it is
                    // built from the contact's e-mail.
                    jid = ci.Tag as XMPP.Jid ?? new XMPP.Jid(ci.Email);
                    key = gtalk.GtalkConnection.MyJID.Bare + jid.Bare;
                }

                // A tab kept in tabItemCollection but not shown is moved back into the strip and
                // dropped from the collection, so it keeps its earlier content.
                if (formConversation.tabItemCollection.Items.ContainsKey(key) && !formConversation.tabConversation.Items.ContainsKey(key))
                {
                    formConversation.tabConversation.Items.Add(formConversation.tabItemCollection.Items[key]);
                    formConversation.tabItemCollection.Items.RemoveByKey(key);
                }
                else if (!formConversation.tabConversation.Items.ContainsKey(key))
                {
                    FATabStripItem page = null;
                    switch (ai.Service)
                    {
                        case Service.Yahoo:
                            // Only Yahoo pages get Mail set; Yahoo Japan pages are created the
                            // same way but with the "YahooJapan" label.
                            TabPageYahoo pageYahoo = new TabPageYahoo(ai.UserID, ci.UserID, ((ServiceYahoo)chattingYahooAccount[ai.UserID]).YahooConnection, "Yahoo", this);
                            pageYahoo.Mail = ci.UserID;
                            page = pageYahoo;
                            break;
                        case Service.YahooJapan:
                            page = new TabPageYahoo(ai.UserID, ci.UserID, ((ServiceYahooJP)chattingYahooAccount[ai.UserID]).YahooConnection, "YahooJapan", this);
                            break;
                        case Service.MSN:
                            // MSN needs a conversation opened on the connection and the contact
                            // invited before its tab page is built.
                            MSNLibrary.Conversation conversation = ((ServiceMSN)chattingMSNAccount[ai.UserID]).Messenger.CreateConversation();
                            conversation.Invite(ci.UserID);
                            TabPageMSN pageMSN = new TabPageMSN(conversation, formConversation);
                            pageMSN.Title = name + " (MSN)";
                            pageMSN.Mail = ci.UserID;
                            pageMSN.ai = ai;
                            pageMSN.ci = ci;
                            // The result of the page's action step is kept in NotExistContact.
                            pageMSN.NotExistContact = pageMSN.Action_Click();
                            page = pageMSN;
                            break;
                        case Service.GTalk:
                            XMPP.protocol.client.Message message = new XMPP.protocol.client.Message();
                            message.Type = XMPP.protocol.client.MessageType.chat;
                            // The seed message is addressed from the contact to the user's own
                            // JID, the direction of an incoming message.
                            message.To = gtalk.GtalkConnection.MyJID;
                            message.From = jid;
                            page = new TabPageGTalk(message, gtalk.GtalkConnection);
                            break;
                        case Service.ICQ:
                            ServiceICQ icq = (ServiceICQ)chattingICQAccount[ai.UserID];
                            page = new GARVAVIK.Controls.TabPageICQ(icq, this, icq.disNameICQAcc, ai.UserID, ci.UserID, name);
                            page.Title = name + " (ICQ)";
                            break;
                        case Service.AIM:
                            page = new GARVAVIK.Controls.TabPageAIM((ServiceAIM)chattingAIMAccount[ai.UserID], this, ai.UserID, ci.UserID, name, ci);
                            page.Title = name + " (AIM)";
                            break;
                        case Service.Skype:
                            page = new TabPageSkype(string.IsNullOrEmpty(ci.NickName) ? ci.UserID : ci.NickName, ci.UserID, chattingSkypeAccount.skypeConnection, chattingSkypeAccount);
                            break;
                    }
                    // The tab is named with the key so the ContainsKey checks above find it on the
                    // next call.
                    page.Name = key;
                    formConversation.tabConversation.Items.Add(page);
                }
                // Whether found, restored or newly made, the tab with this key is selected before
                // the window is shown, restored from minimised, activated and given input focus.
                formConversation.tabConversation.SelectedItem = formConversation.tabConversation.Items[key];
                if (!formConversation.Visible)
                    formConversation.Show();
                if (formConversation.WindowState == FormWindowState.Minimized)
                    formConversation.WindowState = FormWindowState.Normal;
                formConversation.Activate();
                formConversation.FocusInput();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("Chat", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Removes the selected node after the user confirms: a contact leaves its network's list
        /// and this one; a group (group view) is dropped and its contacts go to "Others".
        /// </summary>
        private void RemoveContact()
        {
            // Nothing happens without a selected node or when the user does not answer Yes.
            TreeNode node = tvContacts.SelectedNode;
            if (node == null)
                return;
            OMMessageBox msgbox = new OMMessageBox();
            if (msgbox.Show(this, Program.Language["AreYouSureToDelete"], Program.Language["Remove"], MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;
            // A node with a Tag is a contact and goes through RemoveBlockContact; a node without
            // one is treated as a group.
            if (node.Tag != null)
            {
                RemoveBlockContact((ContactInfo)node.Tag, true);
                return;
            }
            foreach (ContactInfo ci in Program.contact)
                if (string.Equals(getUnicode(ci.Group), node.Name, StringComparison.OrdinalIgnoreCase))
                    ci.Group = "Others";
            // The Others node is created if missing so the moved children have a parent.
            if (!tvContacts.Nodes.ContainsKey("Others"))
            {
                TreeNode others = new TreeNode("Others");
                others.Name = "Others";
                tvContacts.Nodes.Add(others);
            }
            // The children are copied first because moving each one changes node.Nodes, which
            // cannot be enumerated while it changes.
            ArrayList children = new ArrayList(node.Nodes);
            foreach (TreeNode child in children)
            {
                child.Remove();
                tvContacts.Nodes["Others"].Nodes.Add(child);
            }
            // The group name is taken from GroupList and its node from the tree only after all
            // children have moved.
            Program.GroupList.Remove(node.Text);
            node.Remove();
        }

        /// <summary>
        /// Blocks the selected contact, or unblocks it when it is blocked.
        /// </summary>
        private void BlockContact()
        {
            // Acts only on a selected contact node; group nodes have no Tag and are ignored.
            if (tvContacts.SelectedNode != null && tvContacts.SelectedNode.Tag != null)
                RemoveBlockContact((ContactInfo)tvContacts.SelectedNode.Tag, false);
        }

        /// <summary>
        /// With remove set, deletes the contact on its network and from the contact list;
        /// otherwise turns its block on or off, whichever it is not now.
        /// </summary>
        public void RemoveBlockContact(ContactInfo ci, bool remove)
        {
            try
            {
                // The service object is looked up in the table for the contact's network by the
                // owning account's user ID; Skype uses the single chattingSkypeAccount instead.
                AccountInfo ai = ci.AccountInfo;
                if (remove)
                {
                    switch (ai.Service)
                    {
                        // Each network removes the contact in its own way: Yahoo and Yahoo Japan
                        // by user ID, MSN and AIM by the library object held in the contact's Tag,
                        // GTalk by JID, ICQ by user ID with the authorisation cancelled, Skype by
                        // user ID.
                        case Service.Yahoo:
                            ((ServiceYahoo)chattingYahooAccount[ai.UserID]).YahooConnnection_DelBuddy(ci.UserID, ci);
                            break;
                        case Service.YahooJapan:
                            ((ServiceYahooJP)chattingYahooAccount[ai.UserID]).YahooConnnection_DelBuddy(ci.UserID, ci);
                            break;
                        case Service.MSN:
                            ((ServiceMSN)chattingMSNAccount[ai.UserID]).RemoveContact((MSNLibrary.Contact)ci.Tag);
                            break;
                        case Service.GTalk:
                            ((ServiceGTalk)chattingGTalkAccount[ai.UserID]).RemoveContact(ci.Tag as XMPP.Jid ?? new XMPP.Jid(ci.Email));
                            break;
                        case Service.ICQ:
                            ((ServiceICQ)chattingICQAccount[ai.UserID]).RemoveBuddyCancelAuthor(ci.UserID);
                            break;
                        case Service.AIM:
                            ((ServiceAIM)chattingAIMAccount[ai.UserID]).RemoveContact((AccCoreLib.IAccUser)ci.Tag);
                            break;
                        case Service.Skype:
                            chattingSkypeAccount.RemoveContact(ci.UserID);
                            break;
                    }
                    // After the network call the contact leaves the local contact list as well.
                    Program.contact.Remove(ci);
                    string filterUserName = ci.UserID + "@" + ai.UserID + "." + ai.Service;
                    tvTempContact.Nodes.RemoveByKey(filterUserName);
                    tvContacts.Nodes.RemoveByKey(filterUserName);
                    // Contact nodes may sit at the root or one level under a root group, so both
                    // levels are searched.
                    foreach (TreeNode root in tvContacts.Nodes)
                        root.Nodes.RemoveByKey(filterUserName);
                    return;
                }
                switch (ai.Service)
                {
                    case Service.Yahoo:
                    case Service.YahooJapan:
                        // Yahoo's current block state is read from the contact's status; the
                        // opposite is sent to the server and the status is set to match, with an
                        // unblocked contact shown as Offline.
                        bool ignored = ci.Status == ContactStatus.Block;
                        LibYahoo.YahooClient yahoo = ai.Service == Service.Yahoo ? ((ServiceYahoo)chattingYahooAccount[ai.UserID]).YahooConnection : ((ServiceYahooJP)chattingYahooAccount[ai.UserID]).YahooConnection;
                        yahoo.IgnoreBuddy(ci.UserID, !ignored);
                        ci.Status = ignored ? ContactStatus.Offline : ContactStatus.Block;
                        TreeNode node = ContactNode(ci);
                        if (node != null)
                            node.ImageKey = node.SelectedImageKey = ContactImageKey(ci);
                        break;
                    case Service.MSN:
                        ((ServiceMSN)chattingMSNAccount[ai.UserID]).BlockUnBlockContact((MSNLibrary.Contact)ci.Tag);
                        break;
                    case Service.AIM:
                        AccCoreLib.IAccUser user = (AccCoreLib.IAccUser)ci.Tag;
                        ((ServiceAIM)chattingAIMAccount[ai.UserID]).BlockContact(user, !(bool)user.get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked));
                        break;
                    case Service.Skype:
                        // Skype's state is judged from the status name containing "Block".
                        if (ci.Status.ToString().Contains("Block"))
                            chattingSkypeAccount.UnBlockContact(ci.UserID);
                        else
                            chattingSkypeAccount.BlockContact(ci.UserID);
                        break;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("RemoveBlockContact", "FrmMain", ex.ToString());
            }
        }

        #endregion
    }
}
