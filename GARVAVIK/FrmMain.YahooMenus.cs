/*
 * Builds the per-account Yahoo section of the main form's menu and handles clicks on it.
 * getMenuYahoo makes one entry per saved Yahoo and Yahoo Japan account, each with a fixed submenu
 * from getSubMenuYahoo. It then enables, disables and checks items according to whether the
 * account's UserID is a key in chattingYahooAccount. The click handlers climb from the clicked
 * item to its account entry through OwnerItem. They read the "US"/"JP" Tag to pick ServiceYahoo or
 * ServiceYahooJP, and the entry's text to find the live connection, then record a status index and
 * send the matching status. Every method logs exceptions through Program.SaveExceptionError
 * instead of letting them escape.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Media;
using System.Runtime.Serialization.Formatters.Soap;
using System.Security.Principal;
using System.Windows.Forms;
using GARVAVIK.Properties;
using GARVAVIK.Services;
using Timer = System.Windows.Forms.Timer;
namespace GARVAVIK
{
    public partial class FrmMain : Form
    {
        /// <summary>
        /// Returns one top-level item per account, US accounts first, then Japan accounts, or null
        /// if anything throws. The caller gets either a complete array or nothing, never a partial
        /// one. An account counts as signed in only if chattingYahooAccount has its UserID as a
        /// key. That key is also how the status handlers find the connection later.
        /// </summary>
        private ToolStripItem[] getMenuYahoo()
        {
            // Shared by both loops; each iteration overwrites them, so nothing carries over
            // between accounts.
            ToolStripItem[] toolstripitem;
            ToolStripMenuItem miAccount;
            ToolStripMenuItem miStatus;
            ToolStripMenuItem tsmiStatus;
            try
            {
                // Size is the sum of both counts (the -1 +1 cancels). With 2 US and 3 Japan
                // accounts it is 5 slots: US in 0–1, Japan in 2–4. With no accounts the array is
                // empty, not null.
                ToolStripItem[] tsiMenuYahoo = new ToolStripItem[Program.account.AccountYahoo.Count + Program.account.AccountYahooJanpan.Count - 1 + 1];
                // Counts the US entries written, so the second loop can offset its indices past
                // them.
                int yahooAcccounts_num = 0;
                int i0 = 0;
                for (; i0 < Program.account.AccountYahoo.Count; i0++)
                {
                    // Text and Name are both the UserID. Handlers use Text as the key into
                    // chattingYahooAccount and Program.account, so the text must stay equal to the
                    // UserID.
                    miAccount = new ToolStripMenuItem(Program.account.AccountYahoo[i0].UserID);
                    miAccount.Name = Program.account.AccountYahoo[i0].UserID;
                    // The Tag is what every click handler compares with "US". Any other value,
                    // here "JP", is routed to the Japan service types.
                    miAccount.Tag = "US";
                    // Submenu layout from getSubMenuYahoo: 0 SignIn, 1 SignOut, 2 separator, 3
                    // Status, 4 separator, 5 CheckEmail, 6 separator, 7 Account. The fixed indices
                    // used below depend on this order.
                    miAccount.DropDownItems.AddRange(getSubMenuYahoo(false));
                    if (chattingYahooAccount.ContainsKey(Program.account.AccountYahoo[i0].UserID))
                    {
                        // Signed in: Sign In is greyed out, while Sign Out and Status stay usable.
                        miAccount.DropDownItems[0].Enabled = false;
                        miAccount.Image = Resources.Yahoo_online;
                        // Index 3 of the account submenu is the Status item. Its children are: 0
                        // Available, 1 separator, 2 BRB, 3 Busy, 4 NotAtMyDesk, 5 OnThePhone, 6
                        // SteppedOut, 7 separator, 8 Invisible, 9 separator, 10 Custom.
                        miStatus = (ToolStripMenuItem)miAccount.DropDownItems[3];
                        // indexStatus is used directly as a child index, so the status handlers
                        // store the position of their own item. For example, Busy sets 3, and here
                        // it checks child 3, the Busy item. A value that lands on a separator
                        // would fail the cast and end in the catch.
                        tsmiStatus = (ToolStripMenuItem)miStatus.DropDownItems[((ServiceYahoo)chattingYahooAccount[miAccount.Text]).indexStatus];
                        tsmiStatus.Checked = true;
                        // Status 8 is the Invisible item. While invisible, BRB, Busy, NotAtMyDesk,
                        // OnThePhone, SteppedOut and Custom are disabled, leaving only Available
                        // and Invisible selectable.
                        if (((ServiceYahoo)chattingYahooAccount[miAccount.Text]).indexStatus == 8)
                        {
                            miStatus.DropDownItems[2].Enabled = false;
                            miStatus.DropDownItems[3].Enabled = false;
                            miStatus.DropDownItems[4].Enabled = false;
                            miStatus.DropDownItems[5].Enabled = false;
                            miStatus.DropDownItems[6].Enabled = false;
                            miStatus.DropDownItems[10].Enabled = false;
                        }
                        else
                        {
                            // Not invisible: all of those status items are set enabled explicitly.
                            miStatus.DropDownItems[2].Enabled = true;
                            miStatus.DropDownItems[3].Enabled = true;
                            miStatus.DropDownItems[4].Enabled = true;
                            miStatus.DropDownItems[5].Enabled = true;
                            miStatus.DropDownItems[6].Enabled = true;
                            miStatus.DropDownItems[10].Enabled = true;
                        }
                    }
                    else
                    {
                        // Not signed in: Sign Out (1) and Status (3) are disabled, so none of the
                        // status handlers can run without an entry in chattingYahooAccount.
                        miAccount.DropDownItems[1].Enabled = false;
                        miAccount.DropDownItems[3].Enabled = false;
                        miAccount.Image = Resources.Yahoo_offline;
                    }
                    // US entries occupy slots 0 to AccountYahoo.Count - 1 in list order.
                    tsiMenuYahoo[i0] = miAccount;
                    yahooAcccounts_num += 1;
                }
                // Resetting i0 lets the Japan loop start its own 0-based count; placement uses i0
                // + yahooAcccounts_num.
                i0 = 0;
                for (; i0 < Program.account.AccountYahooJanpan.Count; i0++)
                {
                    miAccount = new ToolStripMenuItem(Program.account.AccountYahooJanpan[i0].UserID);
                    miAccount.Name = Program.account.AccountYahooJanpan[i0].UserID;
                    // "JP" Tag plus a submenu built with true, so Check Email opens the Japan mail
                    // page.
                    miAccount.Tag = "JP";
                    miAccount.DropDownItems.AddRange(getSubMenuYahoo(true));
                    if (chattingYahooAccount.ContainsKey(Program.account.AccountYahooJanpan[i0].UserID))
                    {
                        miAccount.DropDownItems[0].Enabled = false;
                        miAccount.Image = Resources.Yahoo_online;
                        miStatus = (ToolStripMenuItem)miAccount.DropDownItems[3];
                        // Same index scheme as the US branch, read from indexStatusJP on a
                        // ServiceYahooJP connection. The same UserID key space in
                        // chattingYahooAccount is shared by both account kinds.
                        tsmiStatus = (ToolStripMenuItem)miStatus.DropDownItems[((ServiceYahooJP)chattingYahooAccount[miAccount.Text]).indexStatusJP];
                        tsmiStatus.Checked = true;
                        if (((ServiceYahooJP)chattingYahooAccount[miAccount.Text]).indexStatusJP == 8)
                        {
                            miStatus.DropDownItems[2].Enabled = false;
                            miStatus.DropDownItems[3].Enabled = false;
                            miStatus.DropDownItems[4].Enabled = false;
                            miStatus.DropDownItems[5].Enabled = false;
                            miStatus.DropDownItems[6].Enabled = false;
                            miStatus.DropDownItems[10].Enabled = false;
                        }
                        else
                        {
                            miStatus.DropDownItems[2].Enabled = true;
                            miStatus.DropDownItems[3].Enabled = true;
                            miStatus.DropDownItems[4].Enabled = true;
                            miStatus.DropDownItems[5].Enabled = true;
                            miStatus.DropDownItems[6].Enabled = true;
                            miStatus.DropDownItems[10].Enabled = true;
                        }
                    }
                    else
                    {
                        miAccount.DropDownItems[1].Enabled = false;
                        miAccount.DropDownItems[3].Enabled = false;
                        miAccount.Image = Resources.Yahoo_offline;
                    }
                    // Offset by the US count. With 2 US accounts, the first Japan account goes to
                    // slot 2.
                    tsiMenuYahoo[i0 + yahooAcccounts_num] = miAccount;
                }
                toolstripitem = tsiMenuYahoo;
            }
            catch (Exception ex)
            {
                // On any failure the whole result becomes null, so callers must handle a null
                // array.
                Program.SaveExceptionError("getMenuYahoo","FrmMain",ex.ToString());
                toolstripitem = null;
            }
            return toolstripitem;
        }

        /// <summary>
        /// Builds a fresh set of eight items per account, with their click handlers attached.
        /// Nothing is shared between accounts, and each item's OwnerItem chain leads back to its
        /// own account entry. The only difference between kinds is which mail handler Check Email
        /// gets. Returns null if construction throws.
        /// </summary>
        private ToolStripItem[] getSubMenuYahoo(bool isYahooJapanAccount)
        {
            ToolStripItem[] toolstripitem;
            try
            {
                // Exactly eight top-level slots. getMenuYahoo and the handlers rely on Sign In at
                // 0, Sign Out at 1 and Status at 3.
                ToolStripItem[] tsiSubMenuYahoo = new ToolStripItem[8];
                // Labels come from the Program.Language lookup, so every key used here must exist
                // in the loaded language table.
                ToolStripMenuItem miYahooStatusSignIn = new ToolStripMenuItem(Program.Language["SignIn"]);
                miYahooStatusSignIn.Click += miYahooStatusSignIn_Click;
                tsiSubMenuYahoo[0] = miYahooStatusSignIn;
                ToolStripMenuItem miYahooStatusSignOut = new ToolStripMenuItem(Program.Language["SignOut"]);
                miYahooStatusSignOut.Click += miYahooStatusSignOut_Click;
                tsiSubMenuYahoo[1] = miYahooStatusSignOut;
                // Separators are counted in the indices. Removing one would shift Status away from
                // index 3.
                tsiSubMenuYahoo[2] = new ToolStripSeparator();
                // The Status item has no Click handler; only its children act. Their OwnerItem is
                // this item, whose OwnerItem is the account entry. That is why status handlers go
                // up two levels.
                ToolStripMenuItem miYahooStatus = new ToolStripMenuItem(Program.Language["Status"]);
                ToolStripMenuItem miYahooStatusAvailable = new ToolStripMenuItem(Program.Language["Available"]);
                // CheckOnClick lets the clicked status item show a check right away. getMenuYahoo
                // sets the check from indexStatus when it builds the menu.
                miYahooStatusAvailable.CheckOnClick = true;
                miYahooStatusAvailable.Click += miYahooStatusAvailable_Click;
                ToolStripMenuItem miYahooStatusBusy = new ToolStripMenuItem(Program.Language["Busy"]);
                miYahooStatusBusy.CheckOnClick = true;
                miYahooStatusBusy.Click += miYahooStatusBusy_Click;
                ToolStripMenuItem miYahooStatusBRB = new ToolStripMenuItem(Program.Language["BeRightBack"]);
                miYahooStatusBRB.CheckOnClick = true;
                miYahooStatusBRB.Click += miYahooStatusBRB_Click;
                ToolStripMenuItem miYahooStatusNAMD = new ToolStripMenuItem(Program.Language["NotAtMyDesk"]);
                miYahooStatusNAMD.CheckOnClick = true;
                miYahooStatusNAMD.Click += miYahooStatusNAMD_Click;
                ToolStripMenuItem miYahooStatusOTP = new ToolStripMenuItem(Program.Language["OnThePhone"]);
                miYahooStatusOTP.CheckOnClick = true;
                miYahooStatusOTP.Click += miYahooStatusOTP_Click;
                ToolStripMenuItem miYahooStatusSO = new ToolStripMenuItem(Program.Language["SteppedOut"]);
                miYahooStatusSO.CheckOnClick = true;
                miYahooStatusSO.Click += miYahooStatusSO_Click;
                ToolStripMenuItem miYahooStatusInvisible = new ToolStripMenuItem(Program.Language["InvisibleForEveryOne"]);
                miYahooStatusInvisible.CheckOnClick = true;
                miYahooStatusInvisible.Click += miYahooStatusInvisible_Click;
                ToolStripMenuItem miYahooStatusCustom = new ToolStripMenuItem(Program.Language["Custom"]);
                miYahooStatusCustom.CheckOnClick = true;
                miYahooStatusCustom.Click += miYahooStatusCustom_Click;
                // The order here defines the child indices that match indexStatus values:
                // Available 0, BRB 2, Busy 3, NotAtMyDesk 4, OnThePhone 5, SteppedOut 6, Invisible
                // 8, Custom 10. Separators sit at 1, 7 and 9.
                miYahooStatus.DropDownItems.AddRange(new ToolStripItem[]{ miYahooStatusAvailable, new ToolStripSeparator(), miYahooStatusBRB, miYahooStatusBusy, miYahooStatusNAMD, miYahooStatusOTP, miYahooStatusSO, new ToolStripSeparator(), miYahooStatusInvisible, new ToolStripSeparator(), miYahooStatusCustom });
                tsiSubMenuYahoo[3] = miYahooStatus;
                tsiSubMenuYahoo[4] = new ToolStripSeparator();
                ToolStripMenuItem miCheckMail = new ToolStripMenuItem(Program.Language["CheckEmail"]);
                // Only the mail handler differs between the two kinds of account; the rest of the
                // submenu is identical.
                if (isYahooJapanAccount)
                {
                    miCheckMail.Click += miYahooStatusCheckYJMail_Click;
                }
                else
                {
                    miCheckMail.Click += miYahooStatusCheckYMail_Click;
                }
                tsiSubMenuYahoo[5] = miCheckMail;
                tsiSubMenuYahoo[6] = new ToolStripSeparator();
                // Opens the account editor; see miYahooStatusAccount_Click for the
                // disconnected-only rule.
                ToolStripMenuItem miYahooStatusAccount = new ToolStripMenuItem(Program.Language["Account"]);
                miYahooStatusAccount.Click += miYahooStatusAccount_Click;
                tsiSubMenuYahoo[7] = miYahooStatusAccount;
                toolstripitem = tsiSubMenuYahoo;
                return toolstripitem;
            }
            catch (Exception ex)
            {
                // Logged under this method's name; getMenuYahoo would then pass null to AddRange,
                // and that throw lands in its own catch.
                Program.SaveExceptionError("getSubMenuYahoo", "FrmMain", ex.ToString());
                toolstripitem = null;
                return toolstripitem;
            }
        }

        /// <summary>
        /// Expects to be a direct child of an account entry (one OwnerItem step). It asks that
        /// account's live connection to start its room-list request.
        /// </summary>
        private void miYahooStatusChatRoom_Click(object sender, EventArgs e)
        {
            try
            {
                // A missing key in chattingYahooAccount or a wrong cast throws here and is only
                // logged.
                if (((ToolStripMenuItem)sender).OwnerItem.Tag.ToString() == "US")
                {
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.Text]).YahooConnection_InitRoomList();
                }
                else
                {
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.Text]).YahooConnection_InitRoomList();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusChatRoom_Click", "FrmMain", ex.ToString());
            }
        }

        private void miYahooStatusJoinChat_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Asks for a message in FrmAvailableMessage. Only on OK does it set status index 10 and
        /// send a custom status with the online icon and the typed text. Cancel changes nothing.
        /// </summary>
        private void miYahooStatusCustom_Click(object sender, EventArgs e)
        {
            try
            {
                string strCustom = "";
                FrmAvailableMessage frm = new FrmAvailableMessage();
                // The dialog is modal with this form as owner, so the handler blocks until it
                // closes.
                if (frm.ShowDialog(this) == DialogResult.OK)
                {
                    strCustom = frm.txtAvaMess.Text;
                    // Two OwnerItem steps: the custom item, then Status, then the account entry
                    // holding the Tag and UserID.
                    if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                    {
                        // When leaving invisible (8), the connection is first made available. The
                        // custom status is then sent from a visible state.
                        if (((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus == 8)
                            ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                        ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 10;
                        ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusCustom), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconOnline), strCustom);
                    }
                    else
                    {
                        if (((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP == 8)
                            ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                        ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 10;
                        ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusCustom), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconOnline), strCustom);
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusCustom_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Switches an account to invisible. Unless the stored index is already 0 (Available), it
        /// first calls YahooConnection_Available. Then it records 8, sends invisible, and marks the
        /// account's tree node through SetNodeFontAccInvisible with true.
        /// </summary>
        private void miYahooStatusInvisible_Click(object sender, EventArgs e)
        {
            try
            {
                if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                {
                    // From Available (0) the availability call is skipped; every other stored
                    // index goes through it first.
                    if (((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus != 0)
                    {
                        ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                    }
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 8;
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Invisible();
                    // Program.account is looked up by UserID and Service.Yahoo. The Japan branch
                    // uses Service.YahooJapan, so the lookup matches the account kind.
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.Yahoo], true);
                }
                else
                {
                    if (((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP != 0)
                    {
                        ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                    }
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 8;
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Invisible();
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.YahooJapan], true);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusInvisible_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Stepped Out: records index 6 and sends that status with the idle icon through
        /// SendBusyStatus. It then clears the invisible marking on the account node. The
        /// OnThePhone, NotAtMyDesk and BRB handlers below follow the same pattern with indices 5, 4
        /// and 2.
        /// </summary>
        private void miYahooStatusSO_Click(object sender, EventArgs e)
        {
            try
            {
                // Disabled while invisible (see getMenuYahoo), so this normally runs from a
                // visible state.
                if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                {
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 6;
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusSteppedOut), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    // false clears any invisible font on the account node, since the account is
                    // now shown with a status.
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.Yahoo], false);
                }
                else
                {
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 6;
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusSteppedOut), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.YahooJapan], false);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusSO_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// On The Phone: index 5, sent via SendBusyStatus with the idle icon, with the invisible
        /// marking cleared.
        /// </summary>
        private void miYahooStatusOTP_Click(object sender, EventArgs e)
        {
            try
            {
                if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                {
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 5;
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusOnThePhone), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.Yahoo], false);
                }
                else
                {
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 5;
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusOnThePhone), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.YahooJapan], false);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusOTP_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Not At My Desk: index 4, sent via SendBusyStatus with the idle icon, with the invisible
        /// marking cleared.
        /// </summary>
        private void miYahooStatusNAMD_Click(object sender, EventArgs e)
        {
            try
            {
                if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                {
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 4;
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusNotAtMyDesk), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.Yahoo], false);
                }
                else
                {
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 4;
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusNotAtMyDesk), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.YahooJapan], false);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusNAMD_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Be Right Back: index 2, sent via SendBusyStatus with the idle icon, with the invisible
        /// marking cleared.
        /// </summary>
        private void miYahooStatusBRB_Click(object sender, EventArgs e)
        {
            try
            {
                if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                {
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 2;
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusBRB), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.Yahoo], false);
                }
                else
                {
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 2;
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendBusyStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusBRB), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle));
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.YahooJapan], false);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusBRB_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Sign In is a direct child of the account entry, so one OwnerItem step reaches the Tag
        /// and UserID. The account record goes to ConnectService.
        /// </summary>
        private void miYahooStatusSignIn_Click(object sender, EventArgs e)
        {
            try
            {
                // Pumps pending window messages, so queued painting is handled before the connect
                // call runs on this same UI thread.
                Application.DoEvents();
                // Tag "US" selects the Service.Yahoo record; anything else selects
                // Service.YahooJapan.
                if (((ToolStripMenuItem)sender).OwnerItem.Tag.ToString() == "US")
                {
                    ConnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.Yahoo]);
                }
                else
                {
                    ConnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.YahooJapan]);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusSignIn_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Mirror of sign in: it resolves the account record the same way and passes it to
        /// DisconnectService.
        /// </summary>
        private void miYahooStatusSignOut_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                if (((ToolStripMenuItem)sender).OwnerItem.Tag.ToString() == "US")
                {
                    // The record is looked up by the entry's text, which getMenuYahoo set to the
                    // UserID.
                    DisconnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.Yahoo]);
                }
                else
                {
                    DisconnectService(Program.account[((ToolStripMenuItem)sender).OwnerItem.Text, Service.YahooJapan]);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusSignOut_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Japan accounts' Check Email: hands the Yahoo Japan mail address to CheckMail.
        /// </summary>
        private void miYahooStatusCheckYJMail_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                CheckMail("http://mail.yahoo.co.jp");
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusCheckYJMail_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Check Email for US accounts, passing the other Yahoo mail address to CheckMail.
        /// </summary>
        private void miYahooStatusCheckYMail_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                CheckMail("http://mail.yahoo.com");
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusCheckYMail_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Opens FrmAddAccount to edit the account, but only while its ConnectionState is
        /// Disconnected. Otherwise it shows a message asking the user to disconnect first. The
        /// record comes from AccountYahoo or AccountYahooJanpan, chosen by the Tag.
        /// </summary>
        private void miYahooStatusAccount_Click(object sender, EventArgs e)
        {
            try
            {
                if (((ToolStripMenuItem)sender).OwnerItem.Tag.ToString() == "US")
                {
                    // Editing is refused for any state other than Disconnected, including
                    // connecting or connected.
                    if (Program.account.AccountYahoo[((ToolStripMenuItem)sender).OwnerItem.Text, Service.Yahoo].ConnectionState == ConnectionState.Disconnected)
                    {
                        FrmAddAccount frm = new FrmAddAccount();
                        frm.modifyAccount = Program.account.AccountYahoo[((ToolStripMenuItem)sender).OwnerItem.Text, Service.Yahoo];
                        // The editor gets the existing record through modifyAccount and is owned
                        // by formAccountManager, not by this form.
                        frm.ShowDialog(formAccountManager);
                    }
                    else
                    {
                        // A message box with a warning icon and only an OK button; the account is
                        // left unchanged.
                        OMMessageBox MsgBox = new OMMessageBox();
                        MsgBox.Show(this, Program.Language["HaveToDisconnectBeforeModifying"], Program.Language["ModifyAccount"], MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                }
                else
                {
                    if (Program.account.AccountYahooJanpan[((ToolStripMenuItem)sender).OwnerItem.Text, Service.YahooJapan].ConnectionState == ConnectionState.Disconnected)
                    {
                        FrmAddAccount frm = new FrmAddAccount();
                        frm.modifyAccount = Program.account.AccountYahooJanpan[((ToolStripMenuItem)sender).OwnerItem.Text, Service.YahooJapan];
                        frm.ShowDialog(formAccountManager);
                    }
                    else
                    {
                        OMMessageBox MsgBox = new OMMessageBox();
                        MsgBox.Show(this, Program.Language["HaveToDisconnectBeforeModifying"], Program.Language["ModifyAccount"], MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusAccount_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Returns an account to Available (index 0). If the stored index is not 8,
        /// YahooConnection_Available is called once before the index is reset, and it is always
        /// called after. Coming from any non-invisible status it runs twice; coming from invisible
        /// it runs once. It then clears the invisible marking on the node.
        /// </summary>
        private void miYahooStatusAvailable_Click(object sender, EventArgs e)
        {
            try
            {
                if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                {
                    // The stored index is read before it is overwritten below, so this test sees
                    // the previous status.
                    if (((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus != 8)
                    {
                        ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                    }
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 0;
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                    // false because the account is visible again after going Available.
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.Yahoo], false);
                }
                else
                {
                    if (((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP != 8)
                    {
                        ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                    }
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 0;
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_Available();
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.YahooJapan], false);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusAvailable_Click", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Busy: records index 3 and sends the status through SendStatus with the idle icon and the
        /// literal text "Busy", unlike the other away statuses, which use SendBusyStatus. It then
        /// clears the invisible marking.
        /// </summary>
        private void miYahooStatusBusy_Click(object sender, EventArgs e)
        {
            try
            {
                // Like the other away statuses, this is disabled while invisible, so it assumes a
                // visible state.
                if (((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Tag.ToString() == "US")
                {
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatus = 3;
                    ((ServiceYahoo)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusBusy), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle), "Busy");
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.Yahoo], false);
                }
                else
                {
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).indexStatusJP = 3;
                    ((ServiceYahooJP)chattingYahooAccount[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text]).YahooConnection_SendStatus(Convert.ToInt32(LibYahoo.YStatusType.UserStatusBusy), Convert.ToInt32(LibYahoo.YStatusIcon.UserStatusIconIdle), "Busy");
                    SetNodeFontAccInvisible(Program.account[((ToolStripMenuItem)sender).OwnerItem.OwnerItem.Text, Service.YahooJapan], false);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miYahooStatusBusy_Click", "FrmMain", ex.ToString());
            }
        }
    }
}
