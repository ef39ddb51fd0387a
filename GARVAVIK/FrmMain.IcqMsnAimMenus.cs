/*
 * Builds the per-account ICQ and AIM submenus and handles the clicks from those submenus and from
 * MSN status items. Each click is mapped back to an account by walking up the clicked item's
 * OwnerItem chain to the account item, whose Text is the account's UserID. addMenuStatusICQ and
 * addMenuStatusAIM return one top-level item per configured account. Each item's enabled states,
 * image and check marks come from whether the account is present in chattingICQAccount or
 * chattingAIMAccount, and from its ConnectionState and live Status. Status handlers look up the
 * live service object in those maps, change its status, then call SetNodeFontAccInvisible for the
 * matching Program.account record; sign-in and sign-out handlers pass that record to
 * ConnectService or DisconnectService. Every method catches all exceptions and logs them through
 * Program.SaveExceptionError under its own name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Net.Sockets;
using System.Timers;
using System.Web;
using System.Runtime.Serialization.Formatters.Soap;
using System.Security.Permissions;
using System.Security.Principal;

namespace GARVAVIK
{
    public partial class FrmMain : Form
    {
        #region ICQ STATUS
        /// <summary>
        /// Returns one account item per entry in Program.account.AccountICQ, in the same order,
        /// each holding Sign in, Sign out, Status (Online, Away, Not available, Invisible), Check
        /// email and Account entries. With no ICQ accounts the result is an empty array. On any
        /// exception the method logs and returns null, so callers must handle both an empty array
        /// and null.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem[] addMenuStatusICQ()
        {
            try
            {
                //Initial variables
                System.Windows.Forms.ToolStripMenuItem[] mnAccountICQ = new System.Windows.Forms.ToolStripMenuItem[Program.account.AccountICQ.Count];

                // The same index i addresses both the account list and the result array, so
                // mnAccountICQ[i] always belongs to AccountICQ[i].
                for (int i = 0; i < Program.account.AccountICQ.Count; i++)
                {
                    // The nesting built below is what the handlers rely on. A status item sits
                    // under miStatus, which sits under miAccount, so status handlers reach the
                    // UserID through OwnerItem.OwnerItem.Text. Sign in, Sign out, Check email and
                    // Account are direct children of miAccount, so their handlers use
                    // OwnerItem.Text.
                    System.Windows.Forms.ToolStripMenuItem miAccount = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miSignInAccount = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miSignOutAccount = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miStatus = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miCheckEmail = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miAccountSetting = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripSeparator tsSpAccountOnline = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripSeparator tsSpSignIn = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripSeparator tsSpCheckEmail = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripSeparator tsSpSignOut = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripMenuItem miDisconnectICQ = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miOnlineICQ = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miAwayICQ = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miNAICQ = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miInvisibleICQ = new System.Windows.Forms.ToolStripMenuItem();

                    //Set attribute for miOnlineICQ
                    miOnlineICQ.Text = Program.Language["Online"];
                    // With CheckOnClick, WinForms toggles the check mark itself on every click,
                    // whether or not the later status change succeeds.
                    miOnlineICQ.CheckOnClick = true;
                    // One handler method serves every account. The account is found from the
                    // clicked item's menu ancestry, not from any state captured here.
                    miOnlineICQ.Click += new System.EventHandler(onlineICQToolStripMenuItem_Click);

                    //Set attribute for miAwayICQ
                    miAwayICQ.Text = Program.Language["Away"];
                    miAwayICQ.CheckOnClick = true;
                    miAwayICQ.Click += new System.EventHandler(awayICQToolStripMenuItem_Click);

                    //Set attribute for miNAICQ
                    miNAICQ.Text = Program.Language["NotAvailable"];
                    miNAICQ.CheckOnClick = true;
                    miNAICQ.Click += new System.EventHandler(NAICQToolStripMenuItem_Click);

                    //Set attribute for miInvisibleICQ
                    miInvisibleICQ.Text = Program.Language["Invisible"];
                    miInvisibleICQ.CheckOnClick = true;
                    miInvisibleICQ.Click += new System.EventHandler(invisibleICQToolStripMenuItem_Click);

                    miDisconnectICQ.Text = Program.Language["Disconnect"];
                    miDisconnectICQ.CheckOnClick = true;
                    miDisconnectICQ.Click += new System.EventHandler(disconnectICQToolStripMenuItem_Click);

                    //Set attribute for miSignIn
                    miSignInAccount.Text = Program.Language["SignIn"];
                    // The handler reads this item's parent text as the UserID and looks up the
                    // account record in AccountICQ.
                    miSignInAccount.Click += new System.EventHandler(signInICQStripTooltip_Click);

                    //Set attribute for miSignOut
                    miSignOutAccount.Text = Program.Language["SignOut"];
                    miSignOutAccount.Click += new System.EventHandler(signOutICQStripTooltip_Click);

                    //Add submenu to miStatus
                    miStatus.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { miOnlineICQ, miAwayICQ, miNAICQ, miInvisibleICQ });
                    miStatus.Text = Program.Language["Status"];

                    //Set attribute for miCheckEmail
                    miCheckEmail.Text = Program.Language["CheckEmail"];
                    miCheckEmail.Click += new System.EventHandler(chckMailICQStripTooltip_Click);

                    //Set attribute for miAccountSetting
                    miAccountSetting.Text = Program.Language["Account"];
                    miAccountSetting.Click += new System.EventHandler(accountICQStripTooltip_Click);

                    //Set attribute for miAccount
                    miAccount.Text = Program.account.AccountICQ[i].UserID;
                    // Order in the drop-down: Sign in, Sign out, separator, Status, separator,
                    // Check email, separator, Account.
                    miAccount.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { miSignInAccount, miSignOutAccount, tsSpAccountOnline, miStatus, tsSpSignOut, miCheckEmail, tsSpCheckEmail, miAccountSetting });

                    mnAccountICQ[i] = miAccount;

                    #region TRICK
                    // Presence in chattingICQAccount counts as signed in. An absent account allows
                    // only Sign in and keeps Status disabled, while Check email and Account keep
                    // their default enabled state. A present account disables Sign in and enables
                    // Sign out, Status, Check email and Account.
                    if (!chattingICQAccount.ContainsKey(Program.account.AccountICQ[i].UserID))
                    {
                        miSignInAccount.Enabled = true;
                        miSignOutAccount.Enabled = false;
                        miStatus.Enabled = false;
                        tsSpSignIn.Enabled = false;
                    }
                    else
                    {
                        miSignInAccount.Enabled = false;
                        miSignOutAccount.Enabled = true;
                        miStatus.Enabled = true;
                        miCheckEmail.Enabled = true;
                        miAccountSetting.Enabled = true;
                        tsSpSignIn.Enabled = true;
                    }

                    //Set sticker default
                    miAccount.Image = Properties.Resources.ICQ_offline;

                    // Only a Connected account has its live Status read. The casts below assume
                    // every Connected account is also in chattingICQAccount as a ServiceICQ.
                    // Example: Connected with Status Away gives the online image and only Away
                    // checked.
                    if (Program.account.AccountICQ[i].ConnectionState == ConnectionState.Connected)
                    {
                        if (((GARVAVIK.Services.ServiceICQ)chattingICQAccount[Program.account.AccountICQ[i].UserID]).Status == GARVAVIK.Services.ICQAccountStatus.Away)
                        {
                            miAccount.Image = Properties.Resources.ICQ_online;
                            miAwayICQ.Checked = true;
                            miNAICQ.Checked = false;
                            miInvisibleICQ.Checked = false;
                        }
                        else if (((GARVAVIK.Services.ServiceICQ)chattingICQAccount[Program.account.AccountICQ[i].UserID]).Status == GARVAVIK.Services.ICQAccountStatus.NotAvailable)
                        {
                            miAccount.Image = Properties.Resources.ICQ_online;
                            miNAICQ.Checked = true;
                            miAwayICQ.Checked = false;
                            miInvisibleICQ.Checked = false;
                        }
                        else if (((GARVAVIK.Services.ServiceICQ)chattingICQAccount[Program.account.AccountICQ[i].UserID]).Status == GARVAVIK.Services.ICQAccountStatus.Invisible)
                        {
                            // Invisible keeps the offline image even though the account is
                            // connected.
                            miAccount.Image = Properties.Resources.ICQ_offline;
                            miInvisibleICQ.Checked = true;
                            miNAICQ.Checked = false;
                            miAwayICQ.Checked = false;
                        }
                        else if (((GARVAVIK.Services.ServiceICQ)chattingICQAccount[Program.account.AccountICQ[i].UserID]).Status == GARVAVIK.Services.ICQAccountStatus.Online)
                        {
                            // Only this branch sets miOnlineICQ.Checked. The items are created
                            // fresh on each call, so in the other branches Online stays at its
                            // default unchecked state.
                            miAccount.Image = Properties.Resources.ICQ_online;
                            miInvisibleICQ.Checked = false;
                            miNAICQ.Checked = false;
                            miAwayICQ.Checked = false;
                            miOnlineICQ.Checked = true;
                        }
                    }
                    else if (Program.account.AccountICQ[i].ConnectionState == ConnectionState.Connecting)
                    {
                        // A Connecting account gets the online image but no status check marks,
                        // and its Status is not read.
                        miAccount.Image = Properties.Resources.ICQ_online;

                    }
                    #endregion
                }

                // The array is rebuilt from scratch on every call, so each call reflects the
                // current connection state and status.
                return mnAccountICQ;
            }
            catch (Exception ex)
            {
                // Logs under this method's name. The null return is the only failure signal
                // callers get.
                Program.SaveExceptionError("addMenuStatusICQ", "FrmMain", ex.ToString());
                return null;
            }
        }

        /// <summary>
        /// Sets the clicked ICQ account to online and gives its node the normal (non-invisible)
        /// font. It then checks the global Available item, but only when no other service has a
        /// connected account.
        /// </summary>
        private void onlineICQToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // Example: clicking Online under Status under the account item "12345" gives
                // OwnerItem = the Status item and OwnerItem.OwnerItem = the account item with Text
                // "12345". The handler returns silently if that account has no live session.
                if (!chattingICQAccount.ContainsKey(((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text)) return;
                GARVAVIK.Services.ServiceICQ icqAccount = (GARVAVIK.Services.ServiceICQ)this.chattingICQAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                // ICQStatus.ICQ is the value this handler uses for Online.
                icqAccount.setICQStatus(optlynxntc.OscarLib.ICQStatus.ICQ);
                // The record is found in Program.account by UserID and Service.ICQ. false selects
                // the normal node font.
                SetNodeFontAccInvisible(Program.account[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, GARVAVIK.Service.ICQ], false);
                // The global status item follows this account only when the GTalk, Yahoo Japan,
                // Yahoo, Skype, MSN and AIM lists all report zero connected accounts. ICQ's own
                // connected count is not part of the test.
                if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0 && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0 && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountAIM.NumberAccountConnected == 0)
                {
                    miAvailable.Checked = true;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("onlineICQToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Same steps as the Online handler, but it sets N_A and never touches the global status
        /// menu.
        /// </summary>
        private void NAICQToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (!chattingICQAccount.ContainsKey(((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text)) return;
                GARVAVIK.Services.ServiceICQ icqAccount = (GARVAVIK.Services.ServiceICQ)this.chattingICQAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                icqAccount.setICQStatus(optlynxntc.OscarLib.ICQStatus.N_A);
                SetNodeFontAccInvisible(Program.account[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, GARVAVIK.Service.ICQ], false);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("NAICQToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Sets the account invisible and passes true so its node gets the invisible font. It
        /// checks the global Invisible item under the same condition as the Online handler.
        /// </summary>
        private void invisibleICQToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (!chattingICQAccount.ContainsKey(((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text)) return;
                GARVAVIK.Services.ServiceICQ icqAccount = (GARVAVIK.Services.ServiceICQ)this.chattingICQAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                icqAccount.setICQStatus(optlynxntc.OscarLib.ICQStatus.INVISIBLE);
                SetNodeFontAccInvisible(Program.account[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, GARVAVIK.Service.ICQ], true);
                if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0 && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0 && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountAIM.NumberAccountConnected == 0)
                {
                    miInvisible.Checked = true;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("invisibleICQToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Resolves the account's ServiceICQ through the item's grandparent text and calls
        /// logOutICQ on it. There is no ContainsKey test first, so an account absent from
        /// chattingICQAccount ends in an exception that the catch logs.
        /// </summary>
        private void disconnectICQToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                GARVAVIK.Services.ServiceICQ icqAccount = (GARVAVIK.Services.ServiceICQ)this.chattingICQAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                icqAccount.logOutICQ();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("disconnectICQToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Sets AWAY and the normal node font, then checks the global Away item under the same
        /// condition as the Online handler. Like the disconnect handler it skips the ContainsKey
        /// test, so a missing session surfaces as a logged exception.
        /// </summary>
        private void awayICQToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                GARVAVIK.Services.ServiceICQ icqAccount = (GARVAVIK.Services.ServiceICQ)this.chattingICQAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                icqAccount.setICQStatus(optlynxntc.OscarLib.ICQStatus.AWAY);
                SetNodeFontAccInvisible(Program.account[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, GARVAVIK.Service.ICQ], false);
                if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0 && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0 && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountAIM.NumberAccountConnected == 0)
                {
                    miAway.Checked = true;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("awayICQToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }
        #endregion

        #region MSN STATUS

        /// <summary>
        /// The MSN status items use the same two-level nesting, so OwnerItem.OwnerItem.Text is the
        /// key into chattingMSNAccount. After SetStatus, the account record is found by the Mail of
        /// the session's Messenger.Owner, not by the menu text.
        /// </summary>
        private void miMSNStatusBusy_Click(object sender, EventArgs e)
        {
            try
            {
                ((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).SetStatus(MSNLibrary.PresenceStatus.Busy);
                // Program.account is indexed by the owner contact's Mail with Service.MSN. false
                // selects the normal node font for a visible status.
                SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).Messenger.Owner).Mail, Service.MSN], false);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miMSNStatusBusy_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Same steps as the Busy handler with PresenceStatus.Online. Neither MSN handler updates
        /// the global status menu.
        /// </summary>
        private void miMSNStatusOnline_Click(object sender, EventArgs e)
        {
            try
            {
                ((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).SetStatus(MSNLibrary.PresenceStatus.Online);
                SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)((ServiceMSN)chattingMSNAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).Messenger.Owner).Mail, Service.MSN], false);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miMSNStatusOnline_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// The Sign out item is a direct child of the account item, so a single OwnerItem step
        /// gives the account name. DisconnectService receives the Program.account record rather
        /// than the live session.
        /// </summary>
        private void miMSNStatusSignOut_Click(object sender, EventArgs e)
        {
            try
            {
                DisconnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.MSN]);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miMSNStatusSignOut_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Counterpart of Sign out. ConnectService receives the Program.account record found by the
        /// parent item's text and Service.MSN.
        /// </summary>
        private void miMSNStatusSignIn_Click(object sender, EventArgs e)
        {
            try
            {
                ConnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.MSN]);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miMSNStatusSignIn_Click", "FrmMain", ex.ToString());
            }
        }
        #endregion

        #region AIM STATUS
        /// <summary>
        /// Builds the AIM account items under the same contract as the ICQ builder: one item per
        /// AccountAIM entry in order, an empty array for none, and null after a logged exception.
        /// Unlike the ICQ builder, the status items do not use CheckOnClick, so check marks change
        /// only through this builder. Status holds Available, Away, a separator and Invisible for
        /// everyone.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem[] addMenuStatusAIM()
        {
            try
            {
                //Initial variables
                System.Windows.Forms.ToolStripMenuItem[] mnAccountAIM = new System.Windows.Forms.ToolStripMenuItem[Program.account.AccountAIM.Count];

                for (int i = 0; i < Program.account.AccountAIM.Count; i++)
                {
                    // Text and Name are both the UserID. Handlers key on Text, reached through
                    // OwnerItem for direct children or OwnerItem.OwnerItem for status items.
                    System.Windows.Forms.ToolStripMenuItem miAccount = new System.Windows.Forms.ToolStripMenuItem(Program.account.AccountAIM[i].UserID);
                    miAccount.Name = Program.account.AccountAIM[i].UserID;
                    System.Windows.Forms.ToolStripMenuItem miStatus = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miDisconnectAIM = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripSeparator tsSpAccountOnline = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripMenuItem miOnlineAIM = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miAwayAIM = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miInvisibleAIM = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripSeparator tsSP2 = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripMenuItem miSignIn = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripMenuItem miSignOut = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripSeparator tsSP3 = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripSeparator tsSP4 = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripMenuItem miCheckEmail = new System.Windows.Forms.ToolStripMenuItem();
                    System.Windows.Forms.ToolStripSeparator tsSP6 = new System.Windows.Forms.ToolStripSeparator();
                    System.Windows.Forms.ToolStripMenuItem miAccountSetting = new System.Windows.Forms.ToolStripMenuItem();

                    //Set attribute for miSignIn
                    miSignIn.Text = Program.Language["SignIn"];
                    miSignIn.Click += new System.EventHandler(this.signInToolStripMenuItem_Click);

                    //Set attribute for miSignOut
                    miSignOut.Text = Program.Language["SignOut"];
                    miSignOut.Click += new System.EventHandler(this.signOutToolStripMenuItem_Click);

                    //Set attribute for miBackStatus (for AIM)
                    miDisconnectAIM.Text = "Back";
                    miDisconnectAIM.Click += new System.EventHandler(backStatusAIM_Click);
                    miDisconnectAIM.Visible = false;

                    //Add submenu to miStatus
                    miStatus.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { miOnlineAIM, miAwayAIM, tsSP3, miInvisibleAIM });
                    miStatus.Text = Program.Language["Status"];

                    //Set attribute for miOnlineAIM
                    miOnlineAIM.Text = Program.Language["Available"];
                    // These handlers reach the account name through OwnerItem.OwnerItem, which
                    // holds because the item is added to miStatus, and miStatus is added to
                    // miAccount.
                    miOnlineAIM.Click += new System.EventHandler(availableToolStripMenuItem_Click);

                    //Set attribute for miAwayAIM
                    miAwayAIM.Text = Program.Language["Away"];
                    miAwayAIM.Click += new System.EventHandler(awayToolStripMenuItem_Click);

                    //Set attribute for miInvisibleAIM
                    miInvisibleAIM.Text = Program.Language["InvisibleForEveryOne"];
                    miInvisibleAIM.Click += new System.EventHandler(invisibleToEveryoneToolStripMenuItem_Click);
                    miInvisibleAIM.Visible = true;

                    //Set attribute for miCheckEmail
                    miCheckEmail.Text = Program.Language["CheckEmail"];
                    miCheckEmail.Click += new System.EventHandler(checkEmailToolStripMenuItem_Click);

                    //Set attribute for miAccountSetting
                    miAccountSetting.Text = Program.Language["Account"];
                    miAccountSetting.Click += new System.EventHandler(accountToolStripMenuItem_Click);

                    //Set attribute for miAccount
                    miAccount.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { miSignIn, miSignOut, miStatus, tsSP4, miCheckEmail, tsSP6, miAccountSetting });

                    mnAccountAIM[i] = miAccount;

                    #region TRICK
                    {
                        // Same signed-in rule as for ICQ. An absent account allows only Sign in,
                        // while Check email and Account keep their default enabled state.
                        if (!chattingAIMAccount.ContainsKey(Program.account.AccountAIM[i].UserID))
                        {
                            miStatus.Enabled = false;
                            miSignOut.Enabled = false;
                            miSignIn.Enabled = true;
                        }
                        else
                        {
                            miSignIn.Enabled = false;
                            miStatus.Enabled = true;
                            miAccountSetting.Enabled = true;
                            miCheckEmail.Enabled = true;
                            miSignOut.Enabled = true;
                        }

                        //Set sticker default
                        miAccount.Image = Properties.Resources.AIM_offline;

                        // A Connected account gets the online image before its live Status is
                        // read. The casts assume every Connected account is present in
                        // chattingAIMAccount as a ServiceAIM.
                        if (Program.account.AccountAIM[i].ConnectionState == ConnectionState.Connected)
                        {
                            miAccount.Image = Properties.Resources.AIM_online;
                            if (((GARVAVIK.Services.ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[i].UserID]).Status == GARVAVIK.Services.AIMAccountStatus.Available || ((GARVAVIK.Services.ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[i].UserID]).Status == GARVAVIK.Services.AIMAccountStatus.Available)
                            {
                                miAccount.Image = Properties.Resources.AIM_online;
                                miOnlineAIM.Checked = true;
                                miAwayAIM.Checked = false;
                                miInvisibleAIM.Checked = false;
                            }
                            else if (((GARVAVIK.Services.ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[i].UserID]).Status == GARVAVIK.Services.AIMAccountStatus.Away)
                            {
                                miOnlineAIM.Checked = false;
                                miAwayAIM.Checked = true;
                                miInvisibleAIM.Checked = false;
                            }
                            else if (((GARVAVIK.Services.ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[i].UserID]).Status == GARVAVIK.Services.AIMAccountStatus.Invisible)
                            {
                                miOnlineAIM.Checked = false;
                                miAwayAIM.Checked = false;
                                miInvisibleAIM.Checked = true;
                            }
                            else if (((GARVAVIK.Services.ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[i].UserID]).Status == GARVAVIK.Services.AIMAccountStatus.Connecting)
                            {
                                miAccount.Image = Properties.Resources.Skype_Online;
                            }
                        }
                    }
                    #endregion

                }

                return mnAccountAIM;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("addMenuStatusAIM", "FrmMain", ex.ToString());
                return null;
            }
        }
        #endregion

        #region Bind event to MENU
        /// <summary>
        /// Signs in an AIM account. DoEvents lets pending window messages, such as closing the
        /// menu, be processed before ConnectService runs. The record comes from the AccountAIM
        /// indexer with the parent item's text and Service.AIM.
        /// </summary>
        private void signInToolStripMenuItem_Click(object sender, EventArgs e)//AIM
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();
                ConnectService(Program.account.AccountAIM[((ToolStripMenuItem)sender).OwnerItem.Text, Service.AIM]);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("signInToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Signs in an ICQ account: same steps as the AIM sign-in, with the AccountICQ indexer and
        /// Service.ICQ.
        /// </summary>
        private void signInICQStripTooltip_Click(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();
                ConnectService(Program.account.AccountICQ[((ToolStripMenuItem)sender).OwnerItem.Text, Service.ICQ]);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("signInICQStripTooltip_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Signs out an ICQ account: pumps pending messages, then passes the AccountICQ record
        /// keyed by the parent item's text to DisconnectService.
        /// </summary>
        private void signOutICQStripTooltip_Click(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();
                DisconnectService(Program.account.AccountICQ[((ToolStripMenuItem)sender).OwnerItem.Text, Service.ICQ]);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("signOutICQStripTooltip_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Wired to the Sign out item of AIM account menus. It looks the record up in AccountAIM
        /// with Service.AIM.
        /// </summary>
        private void signOutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();
                DisconnectService(Program.account.AccountAIM[((ToolStripMenuItem)sender).OwnerItem.Text, Service.AIM]);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("signOutToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Ignores which account was clicked and always hands CheckMail the same fixed ICQ mail
        /// address.
        /// </summary>
        private void chckMailICQStripTooltip_Click(object sender, EventArgs e)
        {
            try
            {
                CheckMail(@"http://www.icqmail.com");
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("chckMailICQStripTooltip_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Used by every AIM account item. It passes one fixed mail address to CheckMail whichever
        /// account was clicked.
        /// </summary>
        private void checkEmailToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                CheckMail(@"http://www.jp.aol.com/mail");
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("checkEmailToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Editing is allowed only while the account is Disconnected. FrmAddAccount then opens
        /// modally, owned by formAccountManager, with modifyAccount set to the record. Connecting,
        /// Connected or any other state gets a localized warning instead.
        /// </summary>
        private void accountICQStripTooltip_Click(object sender, EventArgs e)
        {
            try
            {
                if (Program.account.AccountICQ[((ToolStripMenuItem)sender).OwnerItem.Text, Service.ICQ].ConnectionState == ConnectionState.Disconnected)
                {
                    FrmAddAccount frmFrmAddAccount = new FrmAddAccount();
                    frmFrmAddAccount.modifyAccount = Program.account.AccountICQ[((ToolStripMenuItem)sender).OwnerItem.Text, Service.ICQ];
                    frmFrmAddAccount.ShowDialog(formAccountManager);
                }
                else
                {
                    OMMessageBox frm = new OMMessageBox();
                    frm.Show(this, Program.Language["HaveToDisconnectBeforeModifying"], Program.Language["ModifyAccount"], MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("accountICQStripTooltip_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// AIM counterpart of the ICQ Account handler, with the same rule that only a Disconnected
        /// account can be edited.
        /// </summary>
        private void accountToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (Program.account.AccountAIM[((ToolStripMenuItem)sender).OwnerItem.Text, Service.AIM].ConnectionState == ConnectionState.Disconnected)
                {
                    FrmAddAccount frmAddAccount = new FrmAddAccount();
                    frmAddAccount.modifyAccount = Program.account.AccountAIM[((ToolStripMenuItem)sender).OwnerItem.Text, Service.AIM];
                    frmAddAccount.ShowDialog(formAccountManager);
                }
                else
                {
                    OMMessageBox frm = new OMMessageBox();
                    frm.Show(this, Program.Language["HaveToDisconnectBeforeModifying"], Program.Language["ModifyAccount"], MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("accountToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Sets the AIM account to Available and gives its node the normal font. The status enum is
        /// passed as an int, with null as the second argument. This handler does not touch the
        /// global status menu.
        /// </summary>
        private void availableToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (!chattingAIMAccount.ContainsKey(((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text)) return;
                GARVAVIK.Services.ServiceAIM aimAccount = (GARVAVIK.Services.ServiceAIM)this.chattingAIMAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                aimAccount.SetStatusAccount((int)Services.AIMAccountStatus.Available, null);
                SetNodeFontAccInvisible(Program.account[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, GARVAVIK.Service.AIM], false);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("availableToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        private void backStatusAIM_Click(object sender, EventArgs e)
        {
            try
            {
                if (!chattingAIMAccount.ContainsKey(((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text)) return;
                GARVAVIK.Services.ServiceAIM aimAccount = (GARVAVIK.Services.ServiceAIM)this.chattingAIMAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("backStatusAIM_Click", "FrmMain", ex.ToString());
            }
        }

        private void awayToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (!chattingAIMAccount.ContainsKey(((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text)) return;
                GARVAVIK.Services.ServiceAIM aimAccount = (GARVAVIK.Services.ServiceAIM)this.chattingAIMAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                aimAccount.SetStatusAccount((int)Services.AIMAccountStatus.Away, "I'm away.");
                SetNodeFontAccInvisible(Program.account[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, GARVAVIK.Service.AIM], false);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("awayToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Sets Invisible with the string "true" as the second argument, and passes true to
        /// SetNodeFontAccInvisible so the node shows the invisible font.
        /// </summary>
        private void invisibleToEveryoneToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (!chattingAIMAccount.ContainsKey(((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text)) return;
                GARVAVIK.Services.ServiceAIM aimAccount = (GARVAVIK.Services.ServiceAIM)this.chattingAIMAccount[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text];
                aimAccount.SetStatusAccount((int)Services.AIMAccountStatus.Invisible, "true");
                SetNodeFontAccInvisible(Program.account[((System.Windows.Forms.ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, GARVAVIK.Service.AIM], true);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("invisibleToEveryoneToolStripMenuItem_Click", "FrmMain", ex.ToString());
            }
        }
        #endregion
    }
}
