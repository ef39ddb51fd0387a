/*
 * Handles the main window's account-button menus, the contact profile view, the shared status menu
 * and drag-and-drop regrouping of contacts in tvContacts. The status handlers first update
 * lbStatus, btStatus and the menu check marks, then call setAvailableMess, setAwayMess or
 * setInvisible. Each of those walks the connected accounts of each service, looks up the matching
 * service object in the chatting*Account collections, pushes the new status to it, and restyles
 * that account's contact nodes through SetNodeFontAccInvisible. Each status exists as a pair of
 * items, mi* and miStatus*, whose check marks are kept in step, and the miStatus* handlers forward
 * to the mi* handlers. Drag-and-drop runs ItemDrag, then DragEnter and DragOver, then DragDrop,
 * which checks the drop and moves a contact node under a group node. Every method catches all
 * exceptions and logs them through Program.SaveExceptionError with a method label and "FrmMain".
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using LibYahoo;
using GARVAVIK.Services;
using optlynxntc.OscarLib;
using XMPP.protocol.client;

namespace GARVAVIK
{
    public partial class FrmMain : Form
    {

        #region Menu Account
        /// <summary>
        /// Builds a new ContextMenuStrip on every click from the items getMenuMSN returns. Point(0,
        /// Height) is in the picture box's client coordinates, so the menu opens at its bottom-left
        /// corner, just under the button.
        /// </summary>
        private void pbMSN_Click(object sender, EventArgs e)
        {
            try
            {
                ContextMenuStrip cms = new ContextMenuStrip();
                cms.Font = new Font("MS UI Gothic", 10);
                cms.Items.AddRange(getMenuMSN());
                cms.Show(pbMSN, new Point(0, pbMSN.Height));
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("pbMSN_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Same pattern as pbMSN_Click, using the items from getMenuGTalk and anchored under
        /// pbGTalk.
        /// </summary>
        private void pbGTalk_Click(object sender, EventArgs e)
        {
            try
            {
                ContextMenuStrip cms = new ContextMenuStrip();
                cms.Font = new Font("MS UI Gothic", 10);
                cms.Items.AddRange(getMenuGTalk());
                cms.Show(pbGTalk, new Point(0, pbGTalk.Height));
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("pbGTalk_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Same pattern as pbMSN_Click, using the items from getMenuYahoo and anchored under
        /// pbYahoo.
        /// </summary>
        private void pbYahoo_Click(object sender, EventArgs e)
        {
            try
            {
                ContextMenuStrip cms = new ContextMenuStrip();
                cms.Font = new Font("MS UI Gothic", 10);
                cms.Items.AddRange(getMenuYahoo());
                cms.Show(pbYahoo, new Point(0, pbYahoo.Height));
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("pbYahoo_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Unlike the account buttons, this handler adds the items one at a time so that it can
        /// skip null entries in the array MailMenuItem returns.
        /// </summary>
        private void btMail_Click(object sender, EventArgs e)
        {
            try
            {
                ContextMenuStrip cms = new ContextMenuStrip();
                cms.Font = new Font("MS UI Gothic", 10);
                ToolStripItem[] tsm = MailMenuItem();
                for (int i = 0; i < tsm.Length; i++)
                {
                    // Only non-null slots become menu entries. An array of all nulls gives an
                    // empty menu that is still shown.
                    if (tsm[i] != null)
                    {
                        cms.Items.Add(tsm[i]);
                    }
                }
                cms.Show(btMail, new Point(0, btMail.Height));
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btMail_Click", "FrmMain", ex.ToString());
            }
        }
        private void miAboutUs_Click(object sender, EventArgs e)
        {
            try
            {
                // Opens the dialog modally with this form as its owner, so the main window is
                // blocked until it closes.
                FrmAboutUs f = new FrmAboutUs();
                f.ShowDialog(this);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAboutUs_Click", "FrmMain", ex.ToString());
            }
        }
        #endregion Menu Account

        #region Contact Menu
        private void miViewProfile_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Processes pending window messages before the selected node is read.
                Application.DoEvents();
                // Group and header nodes carry no Tag, so only contact nodes, whose Tag holds a
                // ContactInfo, open a profile.
                if (tvContacts.SelectedNode.Tag == null) return;
                ContactInfo ci = (ContactInfo)(tvContacts.SelectedNode.Tag);
                FrmGetInforProfile f = new FrmGetInforProfile(ci);
                // The node's ImageKey is passed to the profile form as the contact's status.
                f.Status = tvContacts.SelectedNode.ImageKey;
                f.FormMain = this;
                f.ShowDialog(this);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miViewProfile_Click", "FrmMain", ex.ToString());
            }
        }
        #endregion Contact Menu

        #region Status Menu
        /// <summary>
        /// Set status Available
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miAvailable_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The same localized text goes to both the label and the button. lbStatus's width
                // is then used to size btStatus.
                lbStatus.Text = Program.Language["Available"];
                btStatus.Text = Program.Language["Available"];
                // btStatus is made 18 pixels wider than lbStatus, so lbStatus.Text must be set
                // before this line reads its width.
                btStatus.Width = lbStatus.Width + 18;
                // The Tag holds a plain status key. The with-message handlers store
                // "Available(...)" or "Away(...)" here instead.
                btStatus.Tag = "Available";
                // Clears all ten status check marks first. The item tested next is therefore
                // unchecked, and both its main-menu and status-menu copies become checked.
                UnCheckStatusMenuItem();
                if (miAvailable.CheckState == CheckState.Unchecked)
                {
                    miAvailable.Checked = true;
                    miStatusAvailable.Checked = true;
                }
                // Passes string.Empty, which makes setAvailableMess take its plain-available path
                // for Yahoo and Yahoo Japan instead of sending a custom message.
                setAvailableMess(string.Empty);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAvailable_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Set status Available with Message
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miAvailableWithMessange_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Stays null unless the dialog returns OK. The null test further down then skips
                // setAvailableMess, so a cancelled dialog sends no status to any service.
                string strMessageAvai = null;
                // Toggles the check mark before the dialog opens. Nothing below restores it when
                // the dialog is cancelled or no account is connected.
                miAvailableWithMessage.Checked = !miAvailableWithMessage.Checked;

                // The dialog opens only when at least one account exists and at least one account
                // is connected.
                if (Program.account.Count > 0)
                {
                    if (Program.account.NumberAccountOnConnect > 0)
                    {
                        FrmAvailableMessage f = new FrmAvailableMessage();
                        f.Text = Program.Language["AvailableWithMessage"];
                        if (f.ShowDialog(this) == DialogResult.OK)
                        {
                            UnCheckStatusMenuItem();
                            // The trimmed text may be empty. In that case setAvailableMess
                            // receives "" and Yahoo gets a plain available status rather than a
                            // custom message.
                            strMessageAvai = f.txtAvaMess.Text.Trim();
                            miAvailableWithMessage.Checked = true;
                            miStatusAvailableWithMessage.Checked = true;

                            string tsAvaMessage = strMessageAvai;
                            // Shortens the text to 15 characters plus "..." for the label, button
                            // and Tag. For example, "Having a long lunch break" (25 characters)
                            // becomes "Having a long l...". The tooltip on the next lines keeps
                            // the full text.
                            if (tsAvaMessage.Length > 15)
                                tsAvaMessage = tsAvaMessage.Substring(0, 15) + "...";
                            //set text status
                            lbStatus.Text = Program.Language["Available"] + " (" + tsAvaMessage + ")";
                            btStatus.Text = Program.Language["Available"] + " (" + tsAvaMessage + ")";
                            btStatus.Width = lbStatus.Width + 18;
                            // The Tag holds the shortened text, so it is not a plain status key
                            // like "Available".
                            btStatus.Tag = "Available(" + tsAvaMessage + ")";
                            ttStatus.SetToolTip(btStatus, strMessageAvai);
                        }

                        // Reached only after OK, because only that path assigns strMessageAvai.
                        if (strMessageAvai != null)
                        {
                            setAvailableMess(strMessageAvai);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAvailableWithMessange_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Forwards to the main-menu handler so that both menus share one code path and the same
        /// check-mark updates.
        /// </summary>
        private void miStatusAvailable_Click(object sender, EventArgs e)
        {
            try
            {
                this.miAvailable_Click(sender, e);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miStatusAvailable_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Forwards to miAvailableWithMessange_Click, so the status-menu entry opens the same
        /// dialog and updates the same state.
        /// </summary>
        private void miStatusAvailableWithMessenge_Click(object sender, EventArgs e)
        {
            try
            {
                this.miAvailableWithMessange_Click(sender, e);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miStatusAvailableWithMessenge_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Each status has an item in two menus, the mi* set and the miStatus* set. Both sets are
        /// cleared so that the caller can check exactly one pair.
        /// </summary>
        private void UnCheckStatusMenuItem()
        {
            try
            {
                miAvailable.Checked = false;
                miAvailableWithMessage.Checked = false;
                miAway.Checked = false;
                miAwayWithMessage.Checked = false;
                miInvisible.Checked = false;

                miStatusAvailable.Checked = false;
                miStatusAvailableWithMessage.Checked = false;
                miStatusAway.Checked = false;
                miStatusAwayWithMessage.Checked = false;
                miStatusInvisible.Checked = false;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("UnCheckStatusMenuItem", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Set status Available for account
        /// </summary>
        /// <param name="strMessageAvai">Available Message</param>
        private void setAvailableMess(string strMessageAvai)
        {
            try
            {

                // When no account is connected, the method sends nothing and changes no fonts.
                if (Program.account.NumberAccountOnConnect > 0)
                {
                    #region AIM
                    // For each connected AIM account, the service object is looked up by UserID in
                    // chattingAIMAccount. Accounts with no entry are skipped. AIM is set Available
                    // with a null message, so any available message is not sent to AIM.
                    if (Program.account.AccountAIM.NumberAccountConnected > 0)
                    {
                        for (int i = 0; i < Program.account.AccountAIM.ConnectedAccount.Count; i++)
                        {
                            if (chattingAIMAccount.ContainsKey(Program.account.AccountAIM.ConnectedAccount[i].UserID))
                            {
                                ServiceAIM objChatAIM = (ServiceAIM)chattingAIMAccount[Program.account.AccountAIM.ConnectedAccount[i].UserID];
                                objChatAIM.SetStatusAccount((int)AIMAccountStatus.Available, null);
                                // Passing false restores the regular font on this account's
                                // contact nodes, undoing the italic style setInvisible applies.
                                SetNodeFontAccInvisible(Program.account.AccountAIM.ConnectedAccount[i], false);
                            }
                        }

                        // When AIM is the only service with connected accounts, miAvailable is
                        // checked, but only if neither with-message item nor Away is checked. A
                        // with-message item the caller has just checked therefore stays checked.
                        if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                            && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0
                            && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountICQ.NumberAccountConnected == 0)
                        {
                            if (!miAvailableWithMessage.Checked && !miAwayWithMessage.Checked && !miAway.Checked) miAvailable.Checked = true;
                        }
                    }
                    #endregion AIM

                    #region ICQ
                    // ICQ accounts are switched to STATUS_ONLINE. The message is not passed to
                    // ICQ.
                    if (Program.account.AccountICQ.ConnectedAccount.Count > 0)
                    {
                        for (int i = 0; i < Program.account.AccountICQ.ConnectedAccount.Count; i++)
                        {
                            if (chattingICQAccount.ContainsKey(Program.account.AccountICQ.ConnectedAccount[i].UserID))
                            {
                                ServiceICQ objChatICQ = (ServiceICQ)chattingICQAccount[Program.account.AccountICQ.ConnectedAccount[i].UserID];
                                objChatICQ.setICQStatus(ICQStatus.STATUS_ONLINE);
                                SetNodeFontAccInvisible(Program.account.AccountICQ.ConnectedAccount[i], false);
                            }
                        }

                        if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                            && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0
                            && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountAIM.NumberAccountConnected == 0)
                        {
                            if (!miAvailableWithMessage.Checked && !miAwayWithMessage.Checked && !miAway.Checked) miAvailable.Checked = true;
                        }
                    }
                    #endregion ICQ

                    #region Yahoo

                    // indexStatus records the last status sent: setInvisible sets it to 8, the
                    // plain path here sets it to 0, and the custom-message path sets it to 10.
                    if (Program.account.AccountYahoo.ConnectedAccount.Count > 0)
                    {
                        for (int i = 0; i < Program.account.AccountYahoo.ConnectedAccount.Count; i++)
                        {
                            if (chattingYahooAccount.ContainsKey(Program.account.AccountYahoo.ConnectedAccount[i].UserID))
                            {
                                ServiceYahoo objChatYahoo = (ServiceYahoo)chattingYahooAccount[Program.account.AccountYahoo.ConnectedAccount[i].UserID];
                                // Plain available: if the last status was not 8,
                                // YahooConnection_Available is called once before indexStatus is
                                // reset to 0 and it is called again. Coming from 8, there is a
                                // single call.
                                if (strMessageAvai == "")
                                {
                                    if (objChatYahoo.indexStatus != 8)
                                    {
                                        objChatYahoo.YahooConnection_Available();
                                    }
                                    objChatYahoo.indexStatus = 0;
                                    objChatYahoo.YahooConnection_Available();
                                }
                                else
                                {
                                    // Custom message: if the account was last set invisible (8),
                                    // it is first made available. It then sends a custom status
                                    // with the online icon and the message text, and records 10.
                                    if (objChatYahoo.indexStatus == 8)
                                    {
                                        objChatYahoo.YahooConnection_Available();
                                    }
                                    objChatYahoo.indexStatus = 10;
                                    objChatYahoo.YahooConnection_SendStatus(Convert.ToInt32(YStatusType.UserStatusCustom), Convert.ToInt32(YStatusIcon.UserStatusIconOnline), strMessageAvai);
                                }

                                SetNodeFontAccInvisible(Program.account.AccountYahoo.ConnectedAccount[i], false);
                            }
                        }
                    }

                    // Yahoo Japan accounts are also looked up in chattingYahooAccount, but cast to
                    // ServiceYahooJP and tracked through indexStatusJP, with the same 0, 8 and 10
                    // transitions as the Yahoo block above.
                    if (Program.account.AccountYahooJanpan.ConnectedAccount.Count > 0)
                    {
                        for (int i = 0; i < Program.account.AccountYahooJanpan.ConnectedAccount.Count; i++)
                        {
                            if (chattingYahooAccount.ContainsKey(Program.account.AccountYahooJanpan.ConnectedAccount[i].UserID))
                            {

                                ServiceYahooJP objChatYahoo = (ServiceYahooJP)chattingYahooAccount[Program.account.AccountYahooJanpan.ConnectedAccount[i].UserID];
                                if (strMessageAvai == "")
                                {
                                    if (objChatYahoo.indexStatusJP != 8)
                                    {
                                        objChatYahoo.YahooConnection_Available();
                                    }
                                    objChatYahoo.indexStatusJP = 0;
                                    objChatYahoo.YahooConnection_Available();
                                }
                                else
                                {
                                    if (objChatYahoo.indexStatusJP == 8)
                                    {
                                        objChatYahoo.YahooConnection_Available();
                                    }
                                    objChatYahoo.indexStatusJP = 10;
                                    objChatYahoo.YahooConnection_SendStatus(Convert.ToInt32(YStatusType.UserStatusCustom), Convert.ToInt32(YStatusIcon.UserStatusIconOnline), strMessageAvai);
                                }

                                SetNodeFontAccInvisible(Program.account.AccountYahooJanpan.ConnectedAccount[i], false);
                            }
                        }
                    }
                    #endregion Yahoo

                    #region Skype
                    // Skype is handled through the single chattingSkypeAccount object, and only
                    // when it reports isLogin. The message, possibly empty, is passed straight
                    // through.
                    if (Program.account.AccountSkype.ConnectedAccount.Count > 0)
                    {
                        if (chattingSkypeAccount.isLogin)
                        {
                            chattingSkypeAccount.setAvailableWithMessage(strMessageAvai);
                        }
                    }
                    #endregion Skype

                    #region MSN

                    // MSN iterates every service object in chattingMSNAccount rather than the
                    // account list. Only objects with SyncComplete get the status, and the owning
                    // account is found by the owner's Mail address together with Service.MSN.
                    foreach (ServiceMSN objChatMSN in chattingMSNAccount.Values)
                    {
                        if (objChatMSN.SyncComplete == true)
                        {
                            objChatMSN.SetStatus(MSNLibrary.PresenceStatus.Online);
                            SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)objChatMSN.Messenger.Owner).Mail, Service.MSN], false);
                        }
                    }
                    #endregion MSN

                    #region GTalk

                    // GTalk connections receive ShowType.NONE along with the message, and only
                    // when the connection is authenticated.
                    foreach (ServiceGTalk objChatGTalk in chattingGTalkAccount.Values)
                    {
                        if (objChatGTalk.GtalkConnection.Authenticated)
                            objChatGTalk.SetStatus(ShowType.NONE, strMessageAvai);
                    }
                    #endregion GTalk
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("setAvailableMess", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Set status Away
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miAway_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Same label, button, width and Tag sequence as miAvailable_Click, using the
                // "Away" key.
                lbStatus.Text = Program.Language["Away"];
                btStatus.Text = Program.Language["Away"];
                btStatus.Width = lbStatus.Width + 18;
                btStatus.Tag = "Away";
                UnCheckStatusMenuItem();
                if (miAway.CheckState == CheckState.Unchecked)
                {
                    miAway.Checked = true;
                    miStatusAway.Checked = true;
                }

                // Passes a one-space string, not an empty one. setAwayMess forwards it to ICQ, AIM
                // and Skype as the away message.
                setAwayMess(" ");
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAway_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Set status Awat with Message
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miAwayWithMessage_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Unlike the available version, the check-mark toggle here happens only when at
                // least one account exists.
                if (Program.account.Count > 0)
                {
                    string strMessageAway = null;
                    miAwayWithMessage.Checked = !miAwayWithMessage.Checked;
                    if (Program.account.NumberAccountOnConnect > 0)
                    {
                        FrmAvailableMessage f = new FrmAvailableMessage();
                        f.Text = Program.Language["AwayWithMessage"];
                        if (f.ShowDialog(this) == DialogResult.OK)
                        {
                            UnCheckStatusMenuItem();
                            // Trimmed text from the same dialog class used for available messages.
                            // The dialog title is set from the "AwayWithMessage" key.
                            strMessageAway = f.txtAvaMess.Text.Trim();
                            miAwayWithMessage.Checked = true;
                            miStatusAwayWithMessage.Checked = true;


                            string tsAwayMessage = strMessageAway;
                            // Same 15-character truncation as the available version. For example,
                            // "Back in twenty minutes" becomes "Back in twenty ..." on the label
                            // and button, and the tooltip keeps the full text.
                            if (tsAwayMessage.Length > 15)
                                tsAwayMessage = tsAwayMessage.Substring(0, 15) + "...";
                            //set text status
                            lbStatus.Text = Program.Language["Away"] + " (" + tsAwayMessage + ")";
                            btStatus.Text = Program.Language["Away"] + " (" + tsAwayMessage + ")";
                            btStatus.Width = lbStatus.Width + 18;
                            btStatus.Tag = "Away(" + tsAwayMessage + ")";
                            ttStatus.SetToolTip(btStatus, strMessageAway);
                        }
                        // Null means the dialog was not confirmed, so no service is told to go
                        // away.
                        if (strMessageAway != null)
                        {
                            setAwayMess(strMessageAway);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miAwayWithMessage_Click", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Forwards to miAway_Click so that both menus share one code path.
        /// </summary>
        private void miStatusAway_Click(object sender, EventArgs e)
        {
            try
            {
                this.miAway_Click(sender, e);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miStatusAway_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Forwards to miAwayWithMessage_Click, which opens the message dialog.
        /// </summary>
        private void miStatusAwayWithMessage_Click(object sender, EventArgs e)
        {
            try
            {
                this.miAwayWithMessage_Click(sender, e);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miStatusAwayWithMessage_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Set status Away for account
        /// </summary>
        /// <param name="strMessageAway">Away Message</param>
        private void setAwayMess(string strMessageAway)
        {
            try
            {
                // Covers ICQ, AIM, Skype and MSN only. Yahoo, Yahoo Japan and GTalk accounts get
                // no away status from this method.
                if (Program.account.NumberAccountOnConnect > 0)
                {
                    #region ICQ
                    if (Program.account.AccountICQ.NumberAccountConnected > 0)
                    {
                        for (int i = 0; i < Program.account.AccountICQ.ConnectedAccount.Count; i++)
                        {
                            if (chattingICQAccount.ContainsKey(Program.account.AccountICQ.ConnectedAccount[i].UserID))
                            {
                                ServiceICQ objChatICQ = (ServiceICQ)chattingICQAccount[Program.account.AccountICQ.ConnectedAccount[i].UserID];
                                // The away message is set on the ICQ connection before the status
                                // is switched to STATUS_AFK.
                                objChatICQ.setAwayMessICQ(strMessageAway);
                                objChatICQ.setICQStatus(ICQStatus.STATUS_AFK);
                                SetNodeFontAccInvisible(Program.account.AccountICQ.ConnectedAccount[i], false);
                            }
                        }

                        if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                            && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0
                            && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountAIM.NumberAccountConnected == 0)
                        {
                            // When ICQ is the only service with connected accounts, miAway is
                            // checked unless one of the other status items is already checked.
                            if (!miAvailableWithMessage.Checked && !miAwayWithMessage.Checked && !miAway.Checked) miAway.Checked = true;
                        }
                    }
                    #endregion ICQ

                    #region AIM
                    if (Program.account.AccountAIM.ConnectedAccount.Count > 0)
                    {
                        for (int i = 0; i < Program.account.AccountAIM.ConnectedAccount.Count; i++)
                        {
                            if (chattingAIMAccount.ContainsKey(Program.account.AccountAIM.ConnectedAccount[i].UserID))
                            {
                                ServiceAIM objChatAIM = (ServiceAIM)chattingAIMAccount[Program.account.AccountAIM.ConnectedAccount[i].UserID];
                                // AIM receives both the Away status and the message text in one
                                // call.
                                objChatAIM.SetStatusAccount((int)AIMAccountStatus.Away, strMessageAway);
                                SetNodeFontAccInvisible(Program.account.AccountAIM.ConnectedAccount[i], false);
                            }
                        }

                        if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                            && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0
                            && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountICQ.NumberAccountConnected == 0)
                        {
                            // Same only-this-service fallback as the ICQ block, here for AIM.
                            if (!miAvailableWithMessage.Checked && !miAwayWithMessage.Checked && !miAway.Checked) miAway.Checked = true;
                        }
                    }
                    #endregion AIM

                    #region Skype
                    if (Program.account.AccountSkype.ConnectedAccount.Count > 0)
                    {
                        if (chattingSkypeAccount.isLogin)
                        {
                            // Skype gets the away message through its own call, only while logged
                            // in.
                            chattingSkypeAccount.setAwayWithMessage(strMessageAway);
                        }
                    }
                    #endregion Skype

                    #region MSN

                    foreach (ServiceMSN objChatMSN in chattingMSNAccount.Values)
                    {
                        if (objChatMSN.SyncComplete == true)
                        {
                            // Sets MSN Away for every synced connection and restores the regular
                            // font on that account's contacts.
                            objChatMSN.SetStatus(MSNLibrary.PresenceStatus.Away);
                            SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)objChatMSN.Messenger.Owner).Mail, Service.MSN], false);
                        }
                    }
                    #endregion MSN
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("setAwayMess", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Set status Invisible
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void miInvisible_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Same label, button, width and Tag sequence as the other plain status handlers,
                // using the "Invisible" key.
                lbStatus.Text = Program.Language["Invisible"];
                btStatus.Text = Program.Language["Invisible"];
                btStatus.Width = lbStatus.Width + 18;
                btStatus.Tag = "Invisible";
                UnCheckStatusMenuItem();
                if (miInvisible.CheckState == CheckState.Unchecked)
                {
                    miInvisible.Checked = true;
                    miStatusInvisible.Checked = true;
                }
                // setInvisible has no NumberAccountOnConnect guard. Each service block does its
                // own connected-account check.
                setInvisible();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miInvisible_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Forwards to miInvisible_Click. Any error is logged under the "miInvisible_Click" label.
        /// </summary>
        private void miStatusInvisible_Click(object sender, EventArgs e)
        {
            try
            {
                this.miInvisible_Click(sender, e);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miInvisible_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Restyles the contact nodes of one account: italic when invisible is true, regular
        /// otherwise, both in Arial 8.5 pt. Where those nodes sit depends on SortType, so the
        /// parent node key is chosen first and the contact node is then looked up beneath it.
        /// </summary>
        private void SetNodeFontAccInvisible(AccountInfo ai, bool invisible)
        {
            try
            {
                foreach (ContactInfo cInfo in Program.contact.ContactOfAccount(ai))
                {
                    string name = cInfo.UserID + "@" + cInfo.AccountInfo.UserID + "." + cInfo.AccountInfo.Service;
                    string name1 = "";
                    switch (SortType)
                    {
                        // When sorted by service, contacts hang under a top-level node named after
                        // the account's service, such as "ICQ".
                        case (int)GARVAVIK.SortType.Service:        //---Sort by Account---
                            switch (ai.Service)
                            {
                                case Service.AIM:
                                    name1 = "AIM";
                                    break;
                                case Service.GTalk:
                                    name1 = "GTalk";
                                    break;
                                case Service.ICQ:
                                    name1 = "ICQ";
                                    break;
                                case Service.MSN:
                                    name1 = "MSN";
                                    break;
                                case Service.Skype:
                                    name1 = "Skype";
                                    break;
                                case Service.Yahoo:
                                    name1 = "Yahoo";
                                    break;
                                case Service.YahooJapan:
                                    name1 = "YahooJapan";
                                    break;
                            }
                            break;
                        // When sorted by status, the parent is "Online" for any status other than
                        // Offline, and "Offline" otherwise.
                        case (int)GARVAVIK.SortType.Status:        //---Sort by Status---
                            if (cInfo.Status != ContactStatus.Offline) { name1 = "Online"; } else { name1 = "Offline"; }
                            break;
                        // When sorted by group, the parent key is the contact's Group string.
                        case (int)GARVAVIK.SortType.Group:        //---Sort by Group---
                            name1 = cInfo.Group;
                            break;
                        // In any other sort mode, contacts are top-level nodes and are restyled
                        // here directly, with name1 left as "".
                        default:       //---Sort by Contact---
                            if (tvContacts.Nodes.ContainsKey(name))
                            {
                                if (invisible)
                                {
                                    tvContacts.Nodes[name].NodeFont = new Font("Arial", 8.5F, FontStyle.Italic, GraphicsUnit.Point, ((byte)(0)));
                                }
                                else
                                {
                                    tvContacts.Nodes[name].NodeFont = new Font("Arial", 8.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
                                }
                            }
                            break;
                    }

                    // Changes a node only when both the parent node and the contact node exist
                    // under the computed keys. Contacts with no node in the current view are left
                    // alone.
                    if (tvContacts.Nodes.ContainsKey(name1))
                    {
                        if (tvContacts.Nodes[name1].Nodes.ContainsKey(name))
                        {
                            if (invisible)
                            {
                                tvContacts.Nodes[name1].Nodes[name].NodeFont = new Font("Arial", 8.5F, FontStyle.Italic, GraphicsUnit.Point, ((byte)(0)));
                            }
                            else
                            {
                                tvContacts.Nodes[name1].Nodes[name].NodeFont = new Font("Arial", 8.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SetNodeFontAccInvisible", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Set status Invisible for account
        /// </summary>
        private void setInvisible()
        {
            // Unlike setAvailableMess and setAwayMess, this method also covers Yahoo and Yahoo
            // Japan, and it marks each affected account's contacts italic.
            try
            {
                #region ICQ
                if (Program.account.AccountICQ.NumberAccountConnected > 0)
                {
                    for (int i = 0; i < Program.account.AccountICQ.ConnectedAccount.Count; i++)
                    {
                        if (chattingICQAccount.ContainsKey(Program.account.AccountICQ.ConnectedAccount[i].UserID))
                        {
                            ServiceICQ objChatICQ = (ServiceICQ)chattingICQAccount[Program.account.AccountICQ.ConnectedAccount[i].UserID];
                            // ICQ is switched to STATUS_INVISIBLE, and the contact fonts are then
                            // set to italic.
                            objChatICQ.setICQStatus(ICQStatus.STATUS_INVISIBLE);
                            SetNodeFontAccInvisible(Program.account.AccountICQ.ConnectedAccount[i], true);
                        }

                    }

                    if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                      && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0
                      && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountAIM.NumberAccountConnected == 0)
                    {
                        // When ICQ is the only service with connected accounts, miInvisible is
                        // checked regardless of the other status items.
                        miInvisible.Checked = true;
                    }
                }

                #endregion ICQ

                #region AIM
                if (Program.account.AccountAIM.ConnectedAccount.Count > 0)
                {
                    for (int i = 0; i < Program.account.AccountAIM.ConnectedAccount.Count; i++)
                    {
                        if (chattingAIMAccount.ContainsKey(Program.account.AccountAIM.ConnectedAccount[i].UserID))
                        {
                            ServiceAIM objChatAIM = (ServiceAIM)chattingAIMAccount[Program.account.AccountAIM.ConnectedAccount[i].UserID];
                            // AIM receives the Invisible status together with the string "true" as
                            // its second argument.
                            objChatAIM.SetStatusAccount((int)AIMAccountStatus.Invisible, "true");
                            SetNodeFontAccInvisible(Program.account.AccountAIM.ConnectedAccount[i], true);
                        }

                    }

                    if (Program.account.AccountGTalk.NumberAccountConnected == 0 && Program.account.AccountYahooJanpan.NumberAccountConnected == 0
                        && Program.account.AccountYahoo.NumberAccountConnected == 0 && Program.account.AccountSkype.NumberAccountConnected == 0
                        && Program.account.AccountMSN.NumberAccountConnected == 0 && Program.account.AccountICQ.NumberAccountConnected == 0)
                    {
                        miInvisible.Checked = true;
                    }
                }
                #endregion AIM

                #region Yahoo
                if (Program.account.AccountYahoo.ConnectedAccount.Count > 0)
                {
                    for (int i = 0; i < Program.account.AccountYahoo.ConnectedAccount.Count; i++)
                    {
                        if (chattingYahooAccount.ContainsKey(Program.account.AccountYahoo.ConnectedAccount[i].UserID))
                        {
                            ServiceYahoo objChatYahoo = (ServiceYahoo)chattingYahooAccount[Program.account.AccountYahoo.ConnectedAccount[i].UserID];
                            // If the last recorded status is not 0, the account is first made
                            // available. It is then recorded as 8 and made invisible.
                            // setAvailableMess reads that 8 to decide whether to make the account
                            // available again.
                            if (objChatYahoo.indexStatus != 0)
                            {
                                objChatYahoo.YahooConnection_Available();
                            }
                            objChatYahoo.indexStatus = 8;
                            objChatYahoo.YahooConnection_Invisible();
                            SetNodeFontAccInvisible(Program.account.AccountYahoo.ConnectedAccount[i], true);
                        }

                    }
                }

                if (Program.account.AccountYahooJanpan.ConnectedAccount.Count > 0)
                {
                    for (int i = 0; i < Program.account.AccountYahooJanpan.ConnectedAccount.Count; i++)
                    {
                        if (chattingYahooAccount.ContainsKey(Program.account.AccountYahooJanpan.ConnectedAccount[i].UserID))
                        {
                            ServiceYahooJP objChatYahoo = (ServiceYahooJP)chattingYahooAccount[Program.account.AccountYahooJanpan.ConnectedAccount[i].UserID];
                            // Same sequence for Yahoo Japan through indexStatusJP.
                            if (objChatYahoo.indexStatusJP != 0)
                            {
                                objChatYahoo.YahooConnection_Available();
                            }
                            objChatYahoo.indexStatusJP = 8;
                            objChatYahoo.YahooConnection_Invisible();
                            SetNodeFontAccInvisible(Program.account.AccountYahooJanpan.ConnectedAccount[i], true);
                        }

                    }
                }

                #endregion Yahoo

                #region Skype
                if (Program.account.AccountSkype.ConnectedAccount.Count > 0)
                {
                    if (chattingSkypeAccount.isLogin)
                    {
                        // Skype is switched with setStatus(5), and only the first entry of
                        // AccountSkype is restyled.
                        chattingSkypeAccount.setStatus(5);
                        SetNodeFontAccInvisible(Program.account.AccountSkype[0], true);
                    }

                }
                #endregion Skype

                #region MSN
                foreach (ServiceMSN objChatMSN in chattingMSNAccount.Values)
                {
                    if (objChatMSN.SyncComplete == true)
                    {
                        // MSN uses PresenceStatus.Hidden for every synced connection.
                        objChatMSN.SetStatus(MSNLibrary.PresenceStatus.Hidden);
                        SetNodeFontAccInvisible(Program.account[((MSNLibrary.Contact)objChatMSN.Messenger.Owner).Mail, Service.MSN], true);
                    }
                }
                #endregion MSN
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("setInvisible", "FrmMain", ex.ToString());
            }
        }
        #endregion Status Menu

        private void tvContacts_ItemDrag(object sender, ItemDragEventArgs e)
        {
            try
            {
                // Only a left-button drag starts a move.
                if (e.Button == MouseButtons.Left)
                {
                    // Dragging is refused when the tree is sorted by service, by status, or when
                    // SortType is 4. Only the remaining sort modes allow regrouping.
                    if (this.SortType == (int)GARVAVIK.SortType.Service || this.SortType == (int)GARVAVIK.SortType.Status || this.SortType == 4) return;
                    // Set the drag node and initiate the DragDrop
                    this.DoDragDrop(e.Item, DragDropEffects.Move);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_ItemDrag", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Accepts whatever effect the drag source allows. ItemDrag only offers Move.
        /// </summary>
        private void tvContacts_DragEnter(object sender, DragEventArgs e)
        {
            try
            {
                e.Effect = e.AllowedEffect;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_DragEnter", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Selects the node under the cursor on each DragOver event, as visual feedback. DragDrop
        /// puts the selection back on the dragged node when it refuses a drop.
        /// </summary>
        private void tvContacts_DragOver(object sender, DragEventArgs e)
        {
            try
            {
                // Retrieve the client coordinates of the drop location.
                Point targetPoint =
                    tvContacts.PointToClient(new Point(e.X, e.Y));

                // Select the node at the tree view drop location
                tvContacts.SelectedNode = tvContacts.GetNodeAt(targetPoint);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_DragOver", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Contact nodes have a Tag and group nodes do not. After the checks below, the only
        /// accepted drop is a contact node onto a group node.
        /// </summary>
        private void tvContacts_DragDrop(object sender, DragEventArgs e)
        {
            try
            {
                // Retrieve the client coordinates of the drop location.
                Point targetPoint = tvContacts.PointToClient(new Point(e.X, e.Y));
                // Retrieve the node at the drop location.
                TreeNode targetNode = tvContacts.GetNodeAt(targetPoint);
                // Retrieve the node that was dragged.
                TreeNode draggedNode = (TreeNode) e.Data.GetData(typeof(TreeNode));
                #region unavailable to Drop
                // A group dropped onto a group is refused, and the selection returns to the
                // dragged node.
                if (targetNode.Tag == null && draggedNode.Tag == null)
                {
                    tvContacts.SelectedNode = draggedNode;
                    return;
                }
                // A contact dropped onto another contact is refused.
                if (targetNode.Tag != null && draggedNode.Tag != null)
                {
                    tvContacts.SelectedNode = draggedNode;
                    return;
                }
                // A group dropped onto a contact is refused.
                if (targetNode.Tag != null && draggedNode.Tag == null)
                {
                    tvContacts.SelectedNode = draggedNode;
                    return;
                }
                // In status view, an offline contact cannot be dropped on "Online", and any other
                // contact cannot be dropped on "Offline".
                if (this.miByStatus.Checked)
                {
                    if (((ContactInfo)draggedNode.Tag).Status == ContactStatus.Offline)
                    {
                        if (targetNode.Name.Equals("Online"))
                        {
                            tvContacts.SelectedNode = draggedNode;
                            return;
                        }
                    }
                    else
                    {
                        if (targetNode.Name.Equals("Offline"))
                        {
                            tvContacts.SelectedNode = draggedNode;
                            return;
                        }
                    }
                }
                if (targetNode.Tag != null && draggedNode.Tag == null)
                {
                    tvContacts.SelectedNode = draggedNode;
                    return;
                }
                // Dropping a contact onto its current group changes nothing.
                if (draggedNode.Parent == targetNode) return;

                // Refuses a drop onto the dragged node itself or onto any node inside its own
                // subtree.
                if (!draggedNode.Equals(targetNode) && !ContainsNode(draggedNode, targetNode))
                {
                    // If it is a move operation, remove the node from its current 
                    // location and add it to the node at the drop location.
                    if (e.Effect == DragDropEffects.Move)
                    {
                        // The node is detached before it is re-added under the target, because a
                        // TreeNode can belong to only one collection at a time.
                        draggedNode.Remove();
                        targetNode.Nodes.Add(draggedNode);
                        ((ContactInfo)draggedNode.Tag).Group = targetNode.Text;
                    }
                    // Expand the node at the location 
                    // to show the dropped node.
                    targetNode.Expand();
                }
                #endregion
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_DragDrop", "FrmMain", ex.ToString());
            }
        }

        // Determine whether child node is a child 
        // of the parent node or if parent and child are the same node.
        private bool ContainsNode(TreeNode node1, TreeNode node2)
        {
            // Returns true only when node1 is a proper ancestor of node2. It walks up node2's
            // parents one level per call, so the recursion depth equals node2's depth in the tree.
            // When both arguments are the same node it returns false, so the caller tests equality
            // separately.
            try
            {
                // Check the parent node of the second node.
                if (node2.Parent == null)
                {
                    // Reached the root without meeting node1, so node1 is not an ancestor.
                    return false;
                }

                // node1 is the direct parent at this level.
                if (node2.Parent.Equals(node1))
                {
                    return true;
                }

                // If the parent node is not null or equal to the first node, 
                // call the ContainsNode method recursively using the parent of 
                // the second node.
                return ContainsNode(node1, node2.Parent);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("ContainsNode", "FrmMain", ex.ToString());
            }
            // Reached only after an exception has been logged. The caller then treats the nodes as
            // unrelated.
            return false;
        }
    }
}
