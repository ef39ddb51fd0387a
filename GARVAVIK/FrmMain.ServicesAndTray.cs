/*
 * Connects and disconnects the main window's chat accounts and builds its tray and mail menus.
 * ConnectService creates the service object for the account's network, and that object is kept in
 * a per-network chatting table keyed by user ID. DisconnectService asks that object to log out and
 * then calls ServiceOnClose even when the logout throws. Services also call ServiceOnClose when
 * their connection ends. ServiceOnClose moves to the UI thread, removes the service from its
 * table, marks the account Disconnected and strips that account's contact nodes from both contact
 * trees. The tray menu and the mail menu are rebuilt from the account list and the chatting tables
 * each time they are requested.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using GARVAVIK.Services;

namespace GARVAVIK
{
    public partial class FrmMain : System.Windows.Forms.Form
    {
        #region variables

        /// <summary>
        /// Static table, so one instance is shared by every FrmMain in the process rather than held
        /// per window.
        /// </summary>
        public static Hashtable contactAIMInfor = new Hashtable();

        /// <summary>
        /// Static like the AIM table above, so all windows in the process read and write the same
        /// ICQ entries.
        /// </summary>
        public static Hashtable contactICQInfor = new Hashtable();

        #endregion

        #region User Define Method

        private delegate void KillScrollDelegate();

        #endregion

        /// <summary>
        /// Enables the five status items only while some service is present: an entry in any
        /// chatting table or a non-null Skype service.
        /// </summary>
        private void cmStatus_VisibleChanged(object sender, System.EventArgs e)
        {
            try
            {
                if (cmStatus.Visible)
                {
                    // A non-null Skype service counts here whether or not its account is signed
                    // in, so with the Skype object present the items stay enabled even when no
                    // table holds an entry.
                    if (chattingAIMAccount.Count == 0
                        && chattingGTalkAccount.Count == 0
                        && chattingICQAccount.Count == 0
                        && chattingMSNAccount.Count == 0
                        && chattingYahooAccount.Count == 0
                        && chattingSkypeAccount == null
                        )
                    {
                        miStatusAvailable.Enabled = false;
                        miStatusAvailableWithMessage.Enabled = false;
                        miStatusAway.Enabled = false;
                        miStatusAwayWithMessage.Enabled = false;
                        miStatusInvisible.Enabled = false;
                    }
                    else
                    {
                        miStatusAvailable.Enabled = true;
                        miStatusAvailableWithMessage.Enabled = true;
                        miStatusAway.Enabled = true;
                        miStatusAwayWithMessage.Enabled = true;
                        miStatusInvisible.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("cmStatus_VisibleChanged", "FrmMain", ex.ToString());
            }
        }

        #region Menu Event

        private void miAllSignIn_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Lets pending window messages, such as the menu closing and repainting, run
                // before the connection work starts on this thread.
                System.Windows.Forms.Application.DoEvents();

                // Only Disconnected accounts are started; ConnectService checks the same condition
                // again, so accounts that are Connecting or connected are left alone either way.
                foreach (AccountInfo accInfo in Program.account)
                {
                    if (accInfo.ConnectionState == ConnectionState.Disconnected)
                        ConnectService(accInfo);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAllSignIn_Click", "FrmMain", ex.ToString());
            }
        }

        
        /// <summary>
        /// Logs out every connected account through DisconnectService and then empties the main
        /// contact tree in one step.
        /// </summary>
        private void miAllSignOff_Click(object sender, System.EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();

                foreach (AccountInfo accInfo in Program.account.ConnectedAccount)
                {
                    DisconnectService(accInfo);
                }
                // Clearing here covers any header nodes that ServiceOnClose leaves behind when
                // other sort modes keep group headers with no contacts.
                tvContacts.Nodes.Clear();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAllSignOff_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Starts the service of one account: the account is marked Connecting and the service of
        /// its network is created, which signs in and registers itself in the matching chatting
        /// table (ICQ and AIM are registered here). Yahoo and Yahoo Japan take host and port from
        /// their settings pages; the other services read their own pages.
        /// </summary>
        public void ConnectService(AccountInfo ai)
        {
            try
            {
                // Both a null account and any state other than Disconnected return at once, so a
                // second click while an account is Connecting cannot start a second service for
                // it.
                if (ai == null || ai.ConnectionState != ConnectionState.Disconnected)
                    return;
                // The state is set before the service is built, so a sign-in that fails inside the
                // constructor can move the account back to Disconnected, and the checks below can
                // read that result.
                ai.ConnectionState = ConnectionState.Connecting;
                switch (ai.Service)
                {
                    case Service.Yahoo:
                        // The new service object is not stored here; for these networks the
                        // summary above says each service registers itself in its chatting table.
                        new ServiceYahoo(this, ai.UserID, ai.Password, Program.configInfo.PageYahoo.HostPage, Program.configInfo.PageYahoo.PortPage);
                        break;
                    case Service.YahooJapan:
                        new ServiceYahooJP(this, ai.UserID, ai.Password, Program.configInfo.PageYahooJapan.HostPage, Program.configInfo.PageYahooJapan.PortPage);
                        break;
                    case Service.MSN:
                        new ServiceMSN(this, ai.UserID, ai.Password);
                        break;
                    case Service.GTalk:
                        new ServiceGTalk(ai.UserID, ai.Password, this);
                        break;
                    case Service.ICQ:
                        ServiceICQ icq = new ServiceICQ(this, ai.UserID, ai.Password);
                        // A failed logon has already closed the service and set Disconnected.
                        if (ai.ConnectionState != ConnectionState.Disconnected && !chattingICQAccount.ContainsKey(ai.UserID))
                            chattingICQAccount.Add(ai.UserID, icq);
                        break;
                    case Service.AIM:
                        // Same rule as ICQ: the service is entered under the user ID only if the
                        // logon did not already put the account back to Disconnected and no entry
                        // exists for that ID.
                        ServiceAIM aim = new ServiceAIM(this, ai.UserID, ai.Password);
                        if (ai.ConnectionState != ConnectionState.Disconnected && !chattingAIMAccount.ContainsKey(ai.UserID))
                            chattingAIMAccount.Add(ai.UserID, aim);
                        break;
                    case Service.Skype:
                        // Skype has one service object, made in the constructor when the client
                        // is installed; without it the account cannot sign in.
                        if (chattingSkypeAccount == null)
                        {
                            // The account must go back from Connecting to Disconnected here, or
                            // the guard at the top would refuse every later attempt to sign it in.
                            ai.ConnectionState = ConnectionState.Disconnected;
                            OMMessageBox frmShowError = new OMMessageBox();
                            frmShowError.Show(Program.Language["YouDontInstallSkypeClient"], Program.Language["SorryForInconvenient"]);
                        }
                        else
                        {
                            // Attach to the client first; SignIn then types the account into its
                            // login window unless it is signed in already. Going online loads the
                            // contacts (UserStatusChange).
                            chattingSkypeAccount.StartSkypeClient();
                            if (!chattingSkypeAccount.SignIn(ai.UserID, ai.Password))
                            {
                                // ServiceOnClose sets the account to Disconnected and shows the
                                // Skype offline image, so a failed Skype sign-in can be retried.
                                ServiceOnClose(Service.Skype, ai.UserID);
                            }
                            else
                            {
                                // The flag and status are set only after SignIn reports success.
                                chattingSkypeAccount.isLogin = true;
                                chattingSkypeAccount.setStatus(1);
                            }
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                // Any exception during sign-in is handled like a closed connection, so the account
                // returns to Disconnected and can be retried instead of staying Connecting. ai
                // cannot be null here because a null account returns before anything can throw.
                ServiceOnClose(ai.Service, ai.UserID);
                Program.SaveExceptionError("ConnectService", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Signs the account out through its service; ServiceOnClose then drops the service, its
        /// contacts' nodes and marks the account Disconnected.
        /// </summary>
        public void DisconnectService(AccountInfo ai)
        {
            try
            {
                switch (ai.Service)
                {
                    case Service.Yahoo:
                        // Yahoo and Yahoo Japan share one table, and the Hashtable indexer returns
                        // null for a missing key, so the type test skips both absent entries and
                        // entries that belong to the other Yahoo network.
                        if (chattingYahooAccount[ai.UserID] is ServiceYahoo)
                            ((ServiceYahoo)chattingYahooAccount[ai.UserID]).YahooConnection.LogOutService();
                        break;
                    case Service.YahooJapan:
                        if (chattingYahooAccount[ai.UserID] is ServiceYahooJP)
                            ((ServiceYahooJP)chattingYahooAccount[ai.UserID]).YahooConnection.LogOutService();
                        break;
                    case Service.MSN:
                        // The other tables are checked with ContainsKey before the cast, so an
                        // account that never finished signing in is skipped without an exception.
                        if (chattingMSNAccount.ContainsKey(ai.UserID))
                            ((ServiceMSN)chattingMSNAccount[ai.UserID]).Logout();
                        break;
                    case Service.GTalk:
                        if (chattingGTalkAccount.ContainsKey(ai.UserID))
                            ((ServiceGTalk)chattingGTalkAccount[ai.UserID]).Logout();
                        break;
                    case Service.ICQ:
                        if (chattingICQAccount.ContainsKey(ai.UserID))
                            ((ServiceICQ)chattingICQAccount[ai.UserID]).logOutICQ();
                        break;
                    case Service.AIM:
                        if (chattingAIMAccount.ContainsKey(ai.UserID))
                            ((ServiceAIM)chattingAIMAccount[ai.UserID]).LogOut();
                        break;
                    case Service.Skype:
                        // Skype has a single service object rather than a table entry, so the call
                        // goes to that object whichever Skype account is passed.
                        if (chattingSkypeAccount != null)
                            chattingSkypeAccount.Logout(true);
                        break;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("DisconnectService", "FrmMain", ex.ToString());
            }
            // This runs outside the try block, so the account is marked Disconnected and its
            // contacts are removed even if the network's logout call threw.
            ServiceOnClose(ai.Service, ai.UserID);
        }

        /// <summary>
        /// Matches ServiceOnClose's signature so that BeginInvoke can re-enter it on the UI thread.
        /// </summary>
        private delegate void ServiceOnCloseDelegate(Service service, string userID);

        /// <summary>
        /// Called by a service when its connection ends (sign-out, failed sign-in, lost network):
        /// the service leaves its chatting table, the account becomes Disconnected and its
        /// contacts leave the contact list. Safe to call more than once.
        /// </summary>
        public void ServiceOnClose(Service service, string userID)
        {
            // Services can call this from their own threads. The call is queued onto the form's
            // thread and returns at once, so the caller never waits for the tree work and the
            // cleanup happens later on the UI thread.
            if (InvokeRequired)
            {
                BeginInvoke(new ServiceOnCloseDelegate(ServiceOnClose), new object[] { service, userID });
                return;
            }
            try
            {
                switch (service)
                {
                    // Yahoo and Yahoo Japan share one table, so only an entry of the closing
                    // network's type is removed.
                    case Service.Yahoo:
                        // Hashtable.Remove does nothing for a missing key, so calling this again
                        // for an account that was already closed is harmless.
                        if (chattingYahooAccount[userID] is ServiceYahoo) chattingYahooAccount.Remove(userID);
                        break;
                    case Service.YahooJapan:
                        if (chattingYahooAccount[userID] is ServiceYahooJP) chattingYahooAccount.Remove(userID);
                        break;
                    case Service.MSN: chattingMSNAccount.Remove(userID); break;
                    case Service.GTalk: chattingGTalkAccount.Remove(userID); break;
                    case Service.ICQ: chattingICQAccount.Remove(userID); break;
                    case Service.AIM: chattingAIMAccount.Remove(userID); break;
                    // Skype keeps no per-account table; closing only changes its status picture.
                    case Service.Skype: pbSkype.Image = GARVAVIK.Properties.Resources.Skype_Offline; break;
                }
                // The account may have been deleted from the list while its connection was
                // closing; the table entry is still removed above, but there is no state or
                // contact node left to update.
                if (!Program.account.Contains(service, userID))
                    return;
                // This indexer takes the user ID first and the service second, which is the
                // reverse of the order Contains uses.
                AccountInfo ai = Program.account[userID, service];
                ai.ConnectionState = ConnectionState.Disconnected;

                // Contact nodes are named "contact@account.Service", at the top (by name) or
                // under a header (other sorts).
                string suffix = "@" + userID + "." + service;
                // The temporary contact tree is cleaned with the same rule as the main tree.
                foreach (TreeView tv in new TreeView[] { tvContacts, tvTempContact })
                {
                    // Nodes are collected first and removed afterwards because removing from a
                    // TreeNodeCollection while enumerating it breaks the enumerator.
                    ArrayList drop = new ArrayList();
                    foreach (TreeNode root in tv.Nodes)
                    {
                        // Only nodes with a Tag are contacts, so header nodes are never matched by
                        // their name. Only two levels are searched: roots and their direct
                        // children.
                        if (root.Tag != null && root.Name.EndsWith(suffix, StringComparison.OrdinalIgnoreCase)) drop.Add(root);
                        foreach (TreeNode node in root.Nodes)
                            if (node.Tag != null && node.Name.EndsWith(suffix, StringComparison.OrdinalIgnoreCase)) drop.Add(node);
                    }
                    foreach (TreeNode node in drop)
                        node.Remove();
                }
                // The service's own header goes once its last account has left it; with no
                // account left the list is emptied.
                if (SortType == (int)GARVAVIK.SortType.Service && tvContacts.Nodes.ContainsKey(service.ToString()) && tvContacts.Nodes[service.ToString()].Nodes.Count == 0)
                    tvContacts.Nodes.RemoveByKey(service.ToString());
                // Once the account list reports zero accounts for this count, whatever is left in
                // the main tree, such as empty headers from other sort modes, is cleared as well.
                if (Program.account.NumberAccountOnConnect == 0)
                    tvContacts.Nodes.Clear();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("ServiceOnClose", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Builds one submenu per mail source that has entries, in the order Yahoo (including Yahoo
        /// Japan), MSN, ICQ, AOL, Google, POP3. There are six possible groups, which fit the six
        /// slots exactly. Returns null if anything throws.
        /// </summary>
        private ToolStripItem[] MailMenuItem()
        {
            try
            {
                ToolStripItem[] miMails = new ToolStripItem[6];
                int i = 0;

                if (Program.account.AccountYahoo.Count > 0 || Program.account.AccountYahooJanpan.Count > 0)
                {
                    // Set when any child shows a count, so the parent menu also gets the mail
                    // icon.
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("Yahoo");
                    for (int n = 0; n < Program.account.AccountYahoo.Count; n++)
                    {
                        // An empty string means no count. Accounts that are not signed in have no
                        // table entry and so never show a count.
                        String numberMail = "";
                        if (chattingYahooAccount.ContainsKey(Program.account.AccountYahoo[n].UserID))
                        {
                            // The cast assumes that a Yahoo account's ID maps to a ServiceYahoo in
                            // the shared Yahoo table.
                            if (((ServiceYahoo)chattingYahooAccount[Program.account.AccountYahoo[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceYahoo)chattingYahooAccount[Program.account.AccountYahoo[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountYahoo[n].UserID + "@yahoo.com" + numberMail);
                        miMailChild.Name = Program.account.AccountYahoo[n].UserID + "@yahoo.com";
                        // The icon test reuses numberMail, so a child gets the icon exactly when
                        // its count is above zero.
                        if (numberMail != "")
                        {
                            haveMail = true;
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    for (int n = 0; n < Program.account.AccountYahooJanpan.Count; n++)
                    {
                        // Same steps as the Yahoo loop, but each ID maps to a ServiceYahooJP in
                        // the same shared table and gets the Japanese domain.
                        String numberMail = "";
                        if (chattingYahooAccount.ContainsKey(Program.account.AccountYahooJanpan[n].UserID))
                        {
                            if (((ServiceYahooJP)chattingYahooAccount[Program.account.AccountYahooJanpan[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceYahooJP)chattingYahooAccount[Program.account.AccountYahooJanpan[n].UserID]).newMail.ToString() + ")";
                            }
                        }

                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountYahooJanpan[n].UserID + "@yahoo.co.jp" + numberMail);
                        miMailChild.Name = Program.account.AccountYahooJanpan[n].UserID + "@yahoo.co.jp";

                        if (numberMail != "")
                        {
                            haveMail = true;
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    // Only groups that received at least one child take a slot, and i counts the
                    // filled slots.
                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                if (Program.account.AccountMSN.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("MSN");
                    for (int n = 0; n < Program.account.AccountMSN.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingMSNAccount.ContainsKey(Program.account.AccountMSN[n].UserID))
                        {
                            if (((ServiceMSN)chattingMSNAccount[Program.account.AccountMSN[n].UserID]).newmail > 0)
                            {
                                numberMail = " (" + ((ServiceMSN)chattingMSNAccount[Program.account.AccountMSN[n].UserID]).newmail.ToString() + ")";
                            }
                        }
                        // MSN items carry the user ID exactly as stored, with no domain appended,
                        // so MailAccountClick can route them only by what that ID itself contains.
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountMSN[n].UserID + numberMail);
                        miMailChild.Name = Program.account.AccountMSN[n].UserID;
                        if (numberMail != "")
                        {
                            haveMail = true;
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                // ICQ, AOL and Google groups repeat the same steps, each with its own table, mail
                // counter and appended domain.
                if (Program.account.AccountICQ.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("ICQ");
                    for (int n = 0; n < Program.account.AccountICQ.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingICQAccount.ContainsKey(Program.account.AccountICQ[n].UserID))
                        {
                            if (((ServiceICQ)chattingICQAccount[Program.account.AccountICQ[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceICQ)chattingICQAccount[Program.account.AccountICQ[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountICQ[n].UserID + "@icqmail.com" + numberMail);
                        miMailChild.Name = Program.account.AccountICQ[n].UserID + "@icqmail.com";
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                if (Program.account.AccountAIM.Count > 0)
                {
                    bool haveMail = false;
                    // The AIM group is labelled AOL, and its children end in the aol.com domain.
                    ToolStripMenuItem miMail = new ToolStripMenuItem("AOL");
                    for (int n = 0; n < Program.account.AccountAIM.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingAIMAccount.ContainsKey(Program.account.AccountAIM[n].UserID))
                        {
                            if (((ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceAIM)chattingAIMAccount[Program.account.AccountAIM[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountAIM[n].UserID + "@aol.com" + numberMail);
                        miMailChild.Name = Program.account.AccountAIM[n].UserID + "@aol.com";
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }
                //GTalk
                if (Program.account.AccountGTalk.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("Google");
                    for (int n = 0; n < Program.account.AccountGTalk.Count; n++)
                    {
                        String numberMail = "";
                        if (chattingGTalkAccount.ContainsKey(Program.account.AccountGTalk[n].UserID))
                        {
                            if (((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[n].UserID]).newMail > 0)
                            {
                                numberMail = " (" + ((ServiceGTalk)chattingGTalkAccount[Program.account.AccountGTalk[n].UserID]).newMail.ToString() + ")";
                            }
                        }
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.account.AccountGTalk[n].UserID + "@gmail.com" + numberMail);
                        miMailChild.Name = Program.account.AccountGTalk[n].UserID + "@gmail.com";
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);
                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }
                //POP3
                if (Program.configInfo.AccountPOP3.Count > 0)
                {
                    bool haveMail = false;
                    ToolStripMenuItem miMail = new ToolStripMenuItem("POP3");
                    for (int n = 0; n < Program.configInfo.AccountPOP3.Count; n++)
                    {
                        String numberMail = "";

                        // POP3 clients are keyed by the account's FullName, so an account without
                        // one gets a plain child with no count.
                        if (Program.configInfo.AccountPOP3[n].FullName != null)
                        {
                            if (POP3EMail.ContainsKey(Program.configInfo.AccountPOP3[n].FullName))
                            {
                                ((POP3client)POP3EMail[Program.configInfo.AccountPOP3[n].FullName]).GetMail();
                                if (((POP3client)POP3EMail[Program.configInfo.AccountPOP3[n].FullName]).newEmail > 0) numberMail = " (" + ((POP3client)POP3EMail[Program.configInfo.AccountPOP3[n].FullName]).newEmail.ToString() + ")";
                            }
                        }

                        // A null FullName concatenates as an empty string, so the child label then
                        // holds only the count text.
                        ToolStripMenuItem miMailChild = new ToolStripMenuItem(Program.configInfo.AccountPOP3[n].FullName + numberMail);
                        miMailChild.Name = Program.configInfo.AccountPOP3[n].FullName;
                        if (numberMail != "")
                        {
                            miMailChild.Image = global::GARVAVIK.Properties.Resources.haveMail;
                            haveMail = true;
                        }
                        miMailChild.Click += new System.EventHandler(MailAccountClick);
                        miMail.DropDownItems.Add(miMailChild);

                    }

                    if (haveMail)
                    {
                        miMail.Image = global::GARVAVIK.Properties.Resources.haveMail;
                    }

                    if (miMail.DropDownItems.Count > 0)
                    {
                        miMails[i++] = miMail;
                    }
                }

                // Slots 0 to i-1 hold the groups that were built, and any later slots stay null.
                return miMails;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("MailMenuItem", "FrmMain", ex.ToString());
            }
            return null;
        }

        #region  Main Menu
        /// <summary>
        /// A menu item's ToString returns its Text, so routing goes by the visible label, including
        /// any " (n)" count. The known web-mail domains are tested first, in order, and the first
        /// match opens its page.
        /// </summary>
        private void MailAccountClick(object ob, EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();

                // "yahoo.co.jp" does not contain "yahoo.com", so the two Yahoo sites cannot be
                // confused whichever test comes first.
                if (ob.ToString().Contains("yahoo.com"))
                {
                    CheckMail("http://mail.yahoo.com");
                    return;
                }
                else if (ob.ToString().Contains("yahoo.co.jp"))
                {
                    CheckMail("http://mail.yahoo.co.jp");
                    return;
                }
                else if (ob.ToString().Contains("hotmail.com"))
                {
                    CheckMail("http://hotmail.com");
                    return;
                }
                else if (ob.ToString().Contains("hotmail.co.jp"))
                {
                    CheckMail("http://hotmail.co.jp");
                    return;
                }
                else if (ob.ToString().Contains("gmail.com"))
                {
                    CheckMail("http://gmail.com");
                    return;
                }
                else if (ob.ToString().Contains("aol.com"))
                {
                    CheckMail("http://www.jp.aol.com/mail");
                    return;
                }
                else if (ob.ToString().Contains("icqmail.com"))
                {
                    CheckMail("http://www.icqmail.com");
                    return;
                }

                int index = ob.ToString().IndexOf("@");
                String domain = ob.ToString().Remove(0, index + 1);//キーからアドレスのドメインを取得
                // The unread count is cut off. Example: text "a@b (4)" gives "b (4)" after the
                // first Remove; " (" is found at index 1, length 5-1=4 is removed from there, and
                // the result is "b".
                index = domain.IndexOf(" (");
                if (index > 0)
                {
                    int maxLength = domain.Length - index;
                    domain = domain.Remove(index, maxLength);
                }

                CheckMail("http://www." + domain);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("MailAccountClick", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Opens the web-mail page of an account in the default browser.
        /// </summary>
        private void CheckMail(string url)
        {
            try
            {
                try
                {
                    // On Windows the shell opens the URL with the default browser.
                    System.Diagnostics.Process.Start(url);
                }
                catch (System.ComponentModel.Win32Exception)
                {
                    // Mono's shell opens no address: the desktop's opener is asked instead.
                    System.Diagnostics.Process.Start("xdg-open", url);
                }
            }
            catch (Exception ex)
            {
                // Reached when both the shell and xdg-open fail to start; the error is only logged
                // and nothing is shown to the user.
                Program.SaveExceptionError("CheckMail", "FrmMain", ex.ToString());
            }
        }
        #endregion


        #endregion

        /// <summary>
        /// Each time the window is activated, the sign-in alert is synced with the account list: it
        /// animates while the list reports accounts on connect and is hidden with its timer stopped
        /// otherwise. The conversation window's typing indicator is refreshed as well.
        /// </summary>
        private void FrmMain_Activated(object sender, System.EventArgs e)
        {

            try
            {
                
                if (Program.account.NumberAccountOnConnect > 0)
                {
                    frmLoginAlert.typeLoad = 1;
                    // This label text is fixed and is not taken from Program.Language like the
                    // other menu texts.
                    frmLoginAlert.lbLoad.Text = "Signing in...";
                    frmLoginAlert.tmConnecting.Start();
                }
                else
                {
                    frmLoginAlert.Visible = false;
                    frmLoginAlert.tmConnecting.Stop();
                }
                // Both windows are repainted after the typing indicator changes so that the change
                // shows at once.
                formConversation.TypingVisible();
                this.Refresh();
                formConversation.Refresh();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmMain_Activated", "FrmMain", ex.ToString());
            }

        }

        private void miViewLog_Click(object sender, System.EventArgs e)
        {
            try
            {
                System.Windows.Forms.Application.DoEvents();

                FrmViewChat frmViewChat = new FrmViewChat();
                // Shown modeless with this form as owner, so the log window stays above the main
                // window without blocking it.
                frmViewChat.Show(this);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miViewLog_Click", "FrmMain", ex.ToString());
            }
        }



        #region ICQContextMenu

        private void miRequestICQ_Click(object sender, EventArgs e)
        {
            try
            {
                // With no node selected, SelectedNode is null and this line throws; the catch
                // below logs it. Header nodes have a null Tag and are skipped by the check below.
                ContactInfo ci = (ContactInfo)tvContacts.SelectedNode.Tag;
                if (ci != null)
                {
                    // The ICQ service is found by the user ID of the account that owns the
                    // selected contact.
                    ServiceICQ service = (ServiceICQ)chattingICQAccount[ci.AccountInfo.UserID];
                    // The dialog gets the service that will send the request and the contact's ID;
                    // it is shown modal, so the handler waits until it closes.
                    FrmAddRequest frmx = new FrmAddRequest(service, ci.UserID, false, true);
                    frmx.ShowDialog(this);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miRequestICQ_Click", "FrmMain", ex.ToString());
            }
        }

        private void miHelpInfo_Click(object sender, System.EventArgs e)
        {
            try
            {
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miHelpInfo_Click", "FrmMain", ex.ToString());
            }
        }

        #region SystemTray
        /// <summary>
        /// A new context menu is built on every right-click, so its enabled states and unread
        /// counts reflect the current moment. Because this runs on mouse-down, the new menu is in
        /// place before the tray control shows it.
        /// </summary>
        private void OMSystemTray_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            try
            {
                if (e.Button == System.Windows.Forms.MouseButtons.Right)
                {
                    System.Windows.Forms.ContextMenuStrip cmSystray = new System.Windows.Forms.ContextMenuStrip();

                    cmSystray.Items.AddRange(getMenuSystem());

                    OMSystemTray.ContextMenuStrip = cmSystray;
                    // Cleared here and set only by the tray's Exit item, so the flag tells whether
                    // the latest close request came from that item.
                    ExitSysTray = false;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Builds the tray menu in fixed positions: six network items, a separator, sign-in-all,
        /// sign-out-all, a separator, show, and exit. The enabling code below depends on those
        /// indices.
        /// </summary>
        private ToolStripItem[] getMenuSystem()
        {
            try
            {
                ToolStripItem[] miMain = new ToolStripItem[12];
                miMain[0] = new ToolStripMenuItem("Yahoo", pbYahoo.Image, getMenuYahoo());
                miMain[1] = new ToolStripMenuItem("MSN", pbMSN.Image, getMenuMSN());
                // A plain placeholder for Skype that stays disabled unless skypeMenuItem supplies
                // a real submenu below.
                miMain[2] = new ToolStripMenuItem("Skype", pbSkype.Image);
                miMain[3] = new ToolStripMenuItem("ICQ", pbICQ.Image,addMenuStatusICQ());
                miMain[4] = new ToolStripMenuItem("AIM", pbAIM.Image, addMenuStatusAIM());
                miMain[5] = new ToolStripMenuItem("Gtalk", pbGTalk.Image, getMenuGTalk());
                miMain[6] = new ToolStripSeparator();
                miMain[7] = new ToolStripMenuItem(Program.Language["AllSignIn"], null,
                    new System.EventHandler(miAllSignIn_Click));
                miMain[8] = new ToolStripMenuItem(Program.Language["AllSignOut"], null,
                    new System.EventHandler(miAllSignOff_Click), "miOut_");
                miMain[9] = new ToolStripSeparator();
                miMain[10] = new ToolStripMenuItem(Program.Language["ShowGARVAVIK"], null,
                    new System.EventHandler(miShowMain_Click), "miShow_");
                miMain[11] = new ToolStripMenuItem(Program.Language["Exit"], null,
                    new System.EventHandler(miSysExit_Click), "miExit_");

                // Sign-out-all is enabled only when at least one account is connected.
                if (Program.account.Count > 0 && Program.account.ConnectedAccount.Count > 0)
                    miMain[8].Enabled = true;
                else
                    miMain[8].Enabled = false;

                // Sign-in-all is enabled when at least one account is not connected, checked as
                // the connected count differing from the total.
                if (Program.account.Count > 0 && Program.account.ConnectedAccount.Count != Program.account.Count)
                    miMain[7].Enabled = true;
                else
                    miMain[7].Enabled = false;

                miMain[2].Enabled = false;
                if (Program.account.AccountSkype.Count > 0)
                {
                    // skypeMenuItem may return null, in which case the disabled placeholder stays
                    // in slot 2.
                    ToolStripItem cmSkype = skypeMenuItem();
                    if (cmSkype != null)
                    {
                        miMain[2] = cmSkype;
                        miMain[2].Enabled = true;
                    }
                }
                // A network item is enabled only if its submenu builder produced entries. Slot 2
                // is left out because it may now hold whatever skypeMenuItem returned.
                miMain[0].Enabled = ((ToolStripMenuItem)(miMain[0])).HasDropDownItems;
                miMain[1].Enabled = ((ToolStripMenuItem)(miMain[1])).HasDropDownItems;
                miMain[3].Enabled = ((ToolStripMenuItem)(miMain[3])).HasDropDownItems;
                miMain[4].Enabled = ((ToolStripMenuItem)(miMain[4])).HasDropDownItems;
                miMain[5].Enabled = ((ToolStripMenuItem)(miMain[5])).HasDropDownItems;
                return miMain;
            }
            catch (Exception ex)
            {
                // Unlike the other handlers, a failure here is shown to the user rather than
                // logged, and the caller receives null.
                OMMessageBox msg = new OMMessageBox();
                msg.Show(ex.ToString());
                return null;
            }
        }

        /// <summary>
        /// Show re-displays the form if it was hidden to the tray, and Activate brings it to the
        /// front.
        /// </summary>
        private void miShowMain_Click(object sender, System.EventArgs e)
        {
            Show();
            Activate();
        }

        private void miSysExit_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The flag is set before Close so that it already reads true while the form's
                // closing events run.
                ExitSysTray = true;
                Close();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miExit_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Double-clicking the tray icon restores the window the same way the Show item does.
        /// </summary>
        private void OMSystemTray_DoubleClick(object sender, System.EventArgs e)
        {
            Show();
            Activate();
        }
        #endregion
    }
    #endregion
}
