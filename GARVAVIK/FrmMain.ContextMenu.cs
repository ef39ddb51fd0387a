/*
 * Handles the main window's contact tree and menus: a hover popup with a contact's profile,
 * right-click menus for contacts and groups, renaming of groups and contacts, and the File and
 * View menus whose items are enabled or hidden to match account state. When the pointer hovers a
 * node, formProfile is filled in, placed near the cursor and shown; any mouse press or right-click
 * hides it again. A right-click first adjusts the designer menu cmContact, then
 * LoadRightClickMenuItem builds and shows a new menu whose click handlers lead to miRename_Click
 * and the other handlers. Each handler catches every exception and passes it to
 * Program.SaveExceptionError with its own method name, so a failure never reaches the caller.
 */
using System;
using System.Collections.Generic;

using System.Media;

using System.Drawing;
using System.Text;
using System.Text.RegularExpressions;

using System.Windows.Forms;
using GARVAVIK.Services;
using Yahoo;
using optlynxntc.OscarLib;
using Microsoft.Win32;

using Manva.Web.SkinCrafter;
using MSNLibrary;

namespace GARVAVIK
{
    public partial class FrmMain : Form
    {
        /// <summary>
        /// Fills the shared formProfile popup from the ContactInfo in the hovered node's Tag and
        /// shows it just below and to the right of the cursor. Group nodes carry a null Tag and get
        /// no popup. The popup is hidden first, so each hover rebuilds it from scratch rather than
        /// showing text left over from the previous contact.
        /// </summary>
        private void tvContacts_NodeMouseHover(object sender, TreeNodeMouseHoverEventArgs e)
        {
            try
            {
                if ((e.Node.Tag == null))
                {
                    return;
                }
                if ((formProfile.Visible)) formProfile.Visible = false;
                ContactInfo contactInfo = ((ContactInfo)(e.Node.Tag));
                AccountInfo account = contactInfo.AccountInfo;
                // The title and status set here are defaults; the switch below overwrites one or
                // both for most services. Every title assignment in this method puts six spaces
                // before the name, so a change to the padding has to be made in every branch.
                formProfile.btTitle.Text = ("      " + contactInfo.NickName);
                formProfile.lbContactID.Text = contactInfo.UserID;
                formProfile.lbStatus.Text = Program.Language[contactInfo.Status.ToString()];
                formProfile.lbAccount.Text = (Program.Language["Account"] + ":");
                formProfile.lbAccountID.Text = account.UserID;
                // The fallback image is written back into contactInfo, so later hovers and
                // anything else reading Avatar see noavatar instead of null.
                if ((contactInfo.Avatar == null))
                {
                    contactInfo.Avatar = Properties.Resources.noavatar;
                }
                formProfile.pbAvatar.Image = contactInfo.Avatar;
                switch (account.Service)
                {
                    case Service.AIM:
                        #region
                        // AIM and ICQ titles prefer ScreenName and fall back to UserID when it is
                        // null; the nickname set above is always replaced.
                        if (contactInfo.ScreenName == null)
                        {
                            formProfile.btTitle.Text = ("      " + contactInfo.UserID);
                        }
                        else
                        {
                            formProfile.btTitle.Text = ("      " + contactInfo.ScreenName);
                        }
                        if ((contactInfo.Status != ContactStatus.Offline))
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.AIM_online));
                        }
                        else
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.AIM_offline));
                        }
                        #endregion

                        break;
                    case Service.GTalk:
                        #region
                        // The GTalk status comes from the node's image key instead of
                        // contactInfo.Status. The comparisons are case sensitive, so only the
                        // exact keys "GTalk_online" and "gtalk_busy" match, and any other key is
                        // shown as offline.
                        if (e.Node.ImageKey.Equals("GTalk_online"))
                        {
                            formProfile.lbStatus.Text = Program.Language["Available"];
                        }
                        else if (e.Node.ImageKey.Equals("gtalk_busy"))
                        {
                            formProfile.lbStatus.Text = Program.Language["Busy"];
                        }
                        else
                        {
                            formProfile.lbStatus.Text = Program.Language["offline"];
                        }
                        if ((contactInfo.Status != ContactStatus.Offline))
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Gtalk_online));
                        }
                        else
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Gtalk_offline));
                        }
                        #endregion

                        break;

                    case Service.ICQ:
                        #region
                        if (contactInfo.ScreenName == null)
                        {
                            formProfile.btTitle.Text = ("      " + contactInfo.UserID);
                        }
                        else
                        {
                            formProfile.btTitle.Text = ("      " + contactInfo.ScreenName);
                        }

                        if ((contactInfo.Status != ContactStatus.Offline))
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.ICQ_online));
                        }
                        else
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.ICQ_offline));
                        }
                        #endregion

                        break;
                    case Service.MSN:
                        #region
                        // This assumes an MSN contact's Tag holds an MSNLibrary Contact; any other
                        // object in Tag throws here and the exception is logged. Idle is the only
                        // state shown as a fixed string rather than a Program.Language lookup, and
                        // every presence not listed, Offline included, is shown as offline.
                        switch (((Contact)contactInfo.Tag).Status)
                        {
                            case PresenceStatus.Online:
                                formProfile.lbStatus.Text = Program.Language["Online"];
                                break;
                            case PresenceStatus.Busy:
                                formProfile.lbStatus.Text = Program.Language["Busy"];
                                break;
                            case PresenceStatus.BRB:
                                formProfile.lbStatus.Text = Program.Language["BeRightBack"];
                                break;
                            case PresenceStatus.Away:
                                formProfile.lbStatus.Text = Program.Language["Away"];
                                break;
                            case PresenceStatus.Phone:
                                formProfile.lbStatus.Text = Program.Language["InACall"];
                                break;
                            case PresenceStatus.Lunch:
                                formProfile.lbStatus.Text = Program.Language["OutToLunch"];
                                break;
                            case PresenceStatus.Idle:
                                formProfile.lbStatus.Text = "Idle";
                                break;
                            default:
                                formProfile.lbStatus.Text = Program.Language["Offline"];
                                break;
                        }

                        if ((contactInfo.Status != ContactStatus.Offline))
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.MSN_online));
                        }
                        else
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.MSN_offline));
                        }
                        #endregion

                        break;
                    // Yahoo and Yahoo Japan share the Yahoo icons, show the raw UserID as the
                    // title and restore the status text from contactInfo.Status.
                    case Service.YahooJapan:
                        #region
                        if ((contactInfo.Status != ContactStatus.Offline))
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Yahoo_online));
                        }
                        else
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Yahoo_offline));
                        }
                        formProfile.btTitle.Text = ("      " + contactInfo.UserID);
                        formProfile.lbStatus.Text = Program.Language[contactInfo.Status.ToString()];
                        #endregion

                        break;

                    case Service.Yahoo:
                        #region
                        if ((contactInfo.Status != ContactStatus.Offline))
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Yahoo_online));
                        }
                        else
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Yahoo_offline));
                        }
                        formProfile.btTitle.Text = ("      " + contactInfo.UserID);
                        formProfile.lbStatus.Text = Program.Language[contactInfo.Status.ToString()];
                        #endregion

                        break;
                    // Every service not listed above, Skype included, takes the Skype icons.
                    // Unlike the other branches, only ContactStatus.Online counts as online here,
                    // so any other non-offline status gets the offline icon.
                    default:
                        #region
                        if (contactInfo.Status == ContactStatus.Online)
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Skype_Online));
                        }
                        else
                        {
                            formProfile.btTitle.Image = ((System.Drawing.Image)(Properties.Resources.Skype_Offline));
                        }
                        formProfile.btTitle.Text = ("      " + contactInfo.UserID);
                        #endregion

                        break;
                }
                if ((this.tvContacts.SelectedNode==e.Node))
                {
                    if ((formProfile.Visible))
                        formProfile.Close();
                }
                // MousePosition is in screen coordinates, which is what Location uses for a
                // top-level form, so the popup appears 10 pixels right of and 5 pixels below the
                // cursor.
                formProfile.Location = new Point(Control.MousePosition.X + 10, Control.MousePosition.Y + 5);
                // Stopping before starting resets the liveTime timer's countdown, so each hover
                // gives the popup a full interval no matter how long it was already open.
                this.formProfile.liveTime.Stop();
                this.formProfile.liveTime.Start();
                if ((!formProfile.Visible))
                {
                    // Show activates the popup, so the main window is activated again to keep the
                    // focus on the contact list.
                    formProfile.Show();
                    this.Activate();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_NodeMouseHover", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Any mouse button pressed on the tree hides the hover popup before the button is released
        /// and tvContacts_MouseUp runs.
        /// </summary>
        private void tvContacts_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                if ((formProfile.Visible))
                {
                    formProfile.Visible = false;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_MouseDown", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Relabels the four items of the cmContact menu in the current language. It runs before
        /// every right-click menu so a change of language takes effect the next time the menu
        /// opens.
        /// </summary>
        private void ApplyContextMenuLanguage()
        {
            try
            {
                this.miSendMessage.Text = Program.Language["SendMessage"];
                this.miViewProfile.Text = Program.Language["ViewProfile"];
                this.miRename.Text = Program.Language["Rename"];
                this.miRemove.Text = Program.Language["Remove"];
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("ApplyContextMenuLanguage", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Builds a new ContextMenuStrip on every call and shows it at showHere, a point in this
        /// form's client coordinates. A null ci means a group node; any other ci yields the contact
        /// menu, whose items depend on ci.AccountInfo.Service. Blocked only chooses between the
        /// Block and UnBlock captions of the block item.
        /// </summary>
        private void LoadRightClickMenuItem(Point showHere, ContactInfo ci, bool Blocked)
        {
            try
            {
                ContextMenuStrip cms = new ContextMenuStrip();
                if ((ci == null))
                {
                    // The group named "Others" (compared case-insensitively with the node's Name)
                    // gets no menu at all, so it can be neither removed nor renamed. Any other
                    // group gets Remove, a separator and RenameGroup.
                    if ((!this.tvContacts.SelectedNode.Name.ToLower().Equals("Others".ToLower())))
                    {
                        ToolStripMenuItem mItemRemove = new ToolStripMenuItem(Program.Language["Remove"]);
                        mItemRemove.Click += new EventHandler(this.miRemove_Click);

                        cms.Items.Add(mItemRemove);
                        ToolStripMenuItem mItem = new ToolStripMenuItem(Program.Language["RenameGroup"]);
                        mItem.Click += new EventHandler(this.miRename_Click);
                        ToolStripSeparator seperator = new ToolStripSeparator();
                        cms.Items.Add(seperator);
                        cms.Items.Add(mItem);
                        cms.Show(this, showHere);
                    }
                }
                else
                {
                    ToolStripMenuItem mItem1 = new ToolStripMenuItem(Program.Language["SendMessage"]);
                    mItem1.Click += new EventHandler(this.miSendMessage_Click);
                    cms.Items.Add(mItem1);
                    ToolStripSeparator seperator0 = new ToolStripSeparator();
                    cms.Items.Add(seperator0);
                    ToolStripMenuItem mItem2 = new ToolStripMenuItem(Program.Language["ViewProfile"]);
                    mItem2.Click += new EventHandler(this.miViewProfile_Click);
                    cms.Items.Add(mItem2);
                    // Rename is left out for GTalk, MSN, AIM, Skype and Yahoo Japan, and for an
                    // ICQ buddy still awaiting authorization. That leaves Yahoo, authorized ICQ
                    // buddies and any other service. The SSIBuddy cast is evaluated only when the
                    // service is ICQ, because the && stops first for every other service.
                    if (!(((ci.AccountInfo.Service == Service.GTalk) || ((ci.AccountInfo.Service == Service.MSN) || ((ci.AccountInfo.Service == Service.AIM) || ((ci.AccountInfo.Service == Service.Skype) || ((ci.AccountInfo.Service == Service.YahooJapan) || ((ci.AccountInfo.Service == Service.ICQ) && (((SSIBuddy)ci.Tag).AwaitingAuthorization)))))))))
                    {
                        ToolStripMenuItem mItem = new ToolStripMenuItem(Program.Language["Rename"]);
                        mItem.Click += new EventHandler(this.miRename_Click);
                        ToolStripSeparator seperator = new ToolStripSeparator();
                        cms.Items.Add(seperator);
                        cms.Items.Add(mItem);
                    }
                    // The Block item is offered for every service except GTalk, ICQ, Skype and
                    // Yahoo Japan, for example MSN, AIM and Yahoo. Its caption reads UnBlock when
                    // the caller reports the contact as blocked.
                    if (!(((ci.AccountInfo.Service == Service.GTalk) || ((ci.AccountInfo.Service == Service.ICQ) || ((ci.AccountInfo.Service == Service.Skype) || (ci.AccountInfo.Service == Service.YahooJapan))))))
                    {
                        ToolStripMenuItem mItemBlock = new ToolStripMenuItem(Program.Language["Block"]);
                        if ((Blocked))
                        {
                            mItemBlock.Text = Program.Language["UnBlock"];
                        }
                        mItemBlock.Click += new EventHandler(miBock_Click);
                        ToolStripSeparator seperator = new ToolStripSeparator();
                        cms.Items.Add(seperator);
                        cms.Items.Add(mItemBlock);
                    }
                    // Privacy is offered for the networks whose accounts FrmPrivacy lists.
                    if (!((ci.AccountInfo.Service == Service.GTalk) || (ci.AccountInfo.Service == Service.ICQ) || (ci.AccountInfo.Service == Service.YahooJapan)))
                    {
                        ToolStripMenuItem mItemPrivacy = new ToolStripMenuItem(Program.Language["PrivacyOption"]);
                        mItemPrivacy.Click += new EventHandler(miPrivacy_Click);
                        cms.Items.Add(mItemPrivacy);
                    }
                    // Remove is added for every contact, always after a separator, so it is the
                    // last item unless the ICQ re-request item follows it.
                    ToolStripMenuItem mItemRemove = new ToolStripMenuItem(Program.Language["Remove"]);
                    mItemRemove.Click += new EventHandler(this.miRemove_Click);
                    ToolStripSeparator seperator1 = new ToolStripSeparator();
                    cms.Items.Add(seperator1);
                    cms.Items.Add(mItemRemove);
                    // An ICQ buddy awaiting authorization also gets an item to ask for
                    // authorization again. The Tag must hold an SSIBuddy for ICQ contacts, or the
                    // cast throws and the menu is not shown.
                    if ((ci.AccountInfo.Service == Service.ICQ))
                    {
                        if ((((SSIBuddy)ci.Tag).AwaitingAuthorization))
                        {
                            ToolStripMenuItem mItemRequest = new ToolStripMenuItem(Program.Language["Re-requestAuthorization"]);
                            mItemRequest.Click += new EventHandler(miRequestICQ_Click);
                            ToolStripSeparator seperator = new ToolStripSeparator();
                            cms.Items.Add(seperator);
                            cms.Items.Add(mItemRequest);
                        }
                    }
                    cms.Show(this, showHere);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("LoadRightClickMenuItem", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// On a right-click, selects the node under the pointer, brings the designer menu cmContact
        /// in line with the node's service, then has LoadRightClickMenuItem show its own menu for
        /// the node. On any other button, records the clicked node's text in strTextNode when it is
        /// a top-level node, unless SortType is 4. A click on empty space does nothing.
        /// </summary>
        private void tvContacts_MouseUp(object sender, MouseEventArgs e)
        {
            try
            {
                if ((e.Button == System.Windows.Forms.MouseButtons.Right))
                {
                    if ((formProfile.Visible)) formProfile.Visible = false;
                    // The event's X and Y are relative to tvContacts; they are converted to screen
                    // coordinates and then to this form's client coordinates, because
                    // LoadRightClickMenuItem shows its menu relative to the form.
                    Point loc = new Point(e.X, e.Y);
                    if ((this.tvContacts.GetNodeAt(loc) == null))
                        return;
                   
                    TreeNode node = this.tvContacts.GetNodeAt(loc);
                    ContactInfo ci = ((ContactInfo)node.Tag);

                    if (node == null)
                        return;
                    Point showHere1 = tvContacts.PointToScreen(loc);

                    Point newPoint = this.PointToClient(showHere1);
                    // The node is selected before any menu is shown because the menu handlers,
                    // miRename_Click for one, act on tvContacts.SelectedNode and not on the
                    // clicked point.
                    this.tvContacts.SelectedNode = node;
                    if ((node.Tag == null))
                    {
                        // A group node gets a menu only when contacts are sorted by group and its
                        // text is not "Others", matched case-sensitively on Text here while
                        // LoadRightClickMenuItem matches Name case-insensitively.
                        if (((SortType != (int)GARVAVIK.SortType.Group) || tvContacts.SelectedNode.Text.Equals("Others")))
                        {
                            return;
                        }
                        else
                        {
                            this.miSendMessage.Visible = false;
                            this.miViewProfile.Visible = false;
                            this.toolStripSeparator18.Visible = false;
                            this.miBock.Visible = false;
                            this.miRename.Visible = true;
                        }
                    }
                    else
                    {
                        #region Add Item Menu to ContextMenuStrip
                        // Block state is read from the node's image key: any key containing
                        // "block" in any case counts as blocked. The same test is passed on to
                        // LoadRightClickMenuItem at the end of this method.
                        if ((node.ImageKey.ToLower().Contains("block")))
                        {
                            this.miBock.Text = Program.Language["UnBlock"];
                            this.miBock.Tag = 0;
                        }
                        else
                        {
                            this.miBock.Text = Program.Language["Block"];
                            this.miBock.Tag = 1;
                        }
                        // For ICQ, an awaiting buddy swaps miRename for miRequestICQ in cmContact
                        // and an authorized one swaps them back. Every other service drops
                        // miRequestICQ, so it never remains from an earlier ICQ right-click.
                        if ((ci.AccountInfo.Service == Service.ICQ))
                        {
                            if ((((SSIBuddy)ci.Tag).AwaitingAuthorization))
                            {
                                this.cmContact.Items.Remove(this.miRename);
                                this.toolStripSeparator17.Visible = false;
                                if (!(this.cmContact.Items.Contains(this.miRequestICQ)))
                                    this.cmContact.Items.Add(miRequestICQ);
                            }
                            else
                            {
                                this.cmContact.Items.Add(this.miRename);
                                this.toolStripSeparator17.Visible = true;
                                if ((this.cmContact.Items.Contains(this.miRequestICQ)))
                                    this.cmContact.Items.Remove(this.miRequestICQ);
                            }
                        }
                        else
                        {
                            if ((this.cmContact.Items.Contains(this.miRequestICQ)))
                                this.cmContact.Items.Remove(this.miRequestICQ);
                        }

                        // toolStripSeparator16 is hidden for GTalk and any Yahoo service but never
                        // shown again in this method, so once hidden it stays hidden for later
                        // contacts too.
                        if ((ci.AccountInfo.Service == Service.GTalk))
                        {
                            toolStripSeparator16.Visible = false;
                        }
                        if (((ci.AccountInfo.Service == Service.GTalk) || ((ci.AccountInfo.Service == Service.Skype) || ((ci.AccountInfo.Service == Service.YahooJapan) || (ci.AccountInfo.Service == Service.ICQ)))))
                        {
                            this.cmContact.Items.Remove(this.miBock);
                        }
                        else
                        {
                            if (!this.cmContact.Items.Contains(this.miBock))
                            {
                                this.cmContact.Items.Add(this.miBock);
                            }
                        }
                        // Unlike the rule in LoadRightClickMenuItem, this list leaves out MSN, so
                        // cmContact keeps miRename for MSN contacts.
                        if (((ci.AccountInfo.Service == Service.GTalk) || ((ci.AccountInfo.Service == Service.AIM) || ((ci.AccountInfo.Service == Service.Skype) || ((ci.AccountInfo.Service == Service.YahooJapan) || ((ci.AccountInfo.Service == Service.ICQ) && (((SSIBuddy)ci.Tag).AwaitingAuthorization)))))))
                        {
                            this.cmContact.Items.Remove(this.miRename);
                            toolStripSeparator17.Visible = false;
                        }
                        else
                        {
                            if ((!this.cmContact.Items.Contains(this.miRename)))
                            {
                                this.cmContact.Items.Add(this.miRename);
                            }
                        }
                        // The enum name is tested as text, so both Yahoo and YahooJapan match
                        // "Yahoo".
                        if ((ci.AccountInfo.Service.ToString().Contains("Yahoo")))
                        {
                            this.toolStripSeparator16.Visible = false;
                        }
                        #endregion
                    }
                    ApplyContextMenuLanguage();
                    LoadRightClickMenuItem(newPoint, ci, node.ImageKey.ToLower().Contains("block"));  
                }
                else
                {
                    if (!(SortType == 4))
                    {
                        Point loc = new Point(e.X, e.Y);

                        if ((this.tvContacts.GetNodeAt(loc) == null))
                            return;
                        TreeNode node = this.tvContacts.GetNodeAt(loc);
                        // ContainsKey looks only at top-level nodes and matches by Name, so
                        // strTextNode is set only for a root node whose Name equals its Text, as
                        // group nodes renamed in miRename_Click are. For any other node it is
                        // cleared to null.
                        if ((this.tvContacts.Nodes.ContainsKey(node.Text)))
                        {
                            this.tvContacts.SelectedNode = node;
                            strTextNode = node.Text;
                        }
                        else
                        {
                            strTextNode = null;
                            return;
                        }
                    }
                }
            
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("tvContacts_MouseUp", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Pending window messages are processed first, so the menu closes and the window repaints
        /// before the modal preferences dialog blocks this thread. The menu item is only ever
        /// checked here, never unchecked.
        /// </summary>
        private void miMyProfile_Click(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                this.miMyProfile.CheckState = System.Windows.Forms.CheckState.Checked;
                this.formSettingPreference.ShowDialog(this);
                this.Refresh();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miMyProfile_Click", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Encodes str with code page 51932 and checks that decoding the bytes gives back the same
        /// text; otherwise the input is returned as is. When the round trip holds, the bytes are
        /// converted to UTF-8 and decoded as UTF-8, so the result is the text as decoded from that
        /// code page. On any exception, such as the code page not being available, the error is
        /// logged and the input is returned.
        /// </summary>
        internal static string getUnicode(string str)
        {
            string strReturn = str;
            try
            {
                Encoding utf8 = Encoding.UTF8;
                Encoding sjis = Encoding.GetEncoding(51932);
                byte[] byteSjis = sjis.GetBytes(strReturn);
                // Text the code page can't hold (Korean, accented letters) comes back unchanged.
                if (sjis.GetString(byteSjis) != strReturn)
                    return strReturn;
                byte[] byteUtf8 = Encoding.Convert(sjis, utf8, byteSjis);
                // GetCharCount sizes the buffer exactly, so the new string has no trailing unused
                // characters.
                char[] resultUtf8 = new Char[utf8.GetCharCount(byteUtf8, 0, byteUtf8.Length)];
                utf8.GetChars(byteUtf8, 0, byteUtf8.Length, resultUtf8, 0);
                return new string(resultUtf8);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("getUnicode", "FrmMain", ex.ToString());
            }
            return strReturn;
        }
        /// <summary>
        /// The branch is chosen by SortType, not by the kind of node. When contacts are sorted by
        /// group, the selected node is renamed as a group; otherwise it must carry a ContactInfo,
        /// and the contact's display name is changed. An empty name, a reserved name or a name that
        /// already exists shows a message box and changes nothing.
        /// </summary>
        private void miRename_Click(object sender, EventArgs e)
        {
            try
            {
                if (SortType == (int)GARVAVIK.SortType.Group)
                {
                    if (!tvContacts.SelectedNode.Text.Equals("Others"))
                    {
                        FrmRenameContact frmRenameContact = new FrmRenameContact(tvContacts.SelectedNode.Text);
                        if (DialogResult.OK == frmRenameContact.ShowDialog(this))
                        {
                            string str = getUnicode(frmRenameContact.tbDisplayName.Text);
                            // Service names and "online"/"offline" are refused as group names
                            // after trimming and ignoring case, so " msn " is refused too. This
                            // check runs on the trimmed dialog text, before the empty-name check
                            // below.
                            if (frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "AIM".ToLower() || 
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "ICQ".ToLower() ||
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "MSN".ToLower() ||
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "GTalk".ToLower() ||
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "Skype".ToLower()||
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "Yahoo".ToLower() ||
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "YahooJapan".ToLower() || 
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "online" ||
                                frmRenameContact.tbDisplayName.Text.Trim().ToLower() == "offline")
                            {
                                OMMessageBox msg = new OMMessageBox();
                                msg.Show(Program.Language["PleaseEnteredAnOther"]);
                                return;
                            }
                            if (string.IsNullOrEmpty(frmRenameContact.tbDisplayName.Text.Trim()))
                            {
                                OMMessageBox msg = new OMMessageBox();
                                msg.Show(Program.Language["GroupNameCanNot"]);
                                return;
                            }
                            // Existing names are compared case-insensitively with both the tree's
                            // top-level nodes and Program.GroupList. The group being renamed is
                            // one of those nodes, so renaming "Friends" to "friends" matches
                            // itself and is refused as already existing.
                            foreach (TreeNode node in tvContacts.Nodes)
                            {
                                if (node.Text.ToLower() == str.ToLower())
                                {
                                    OMMessageBox msg = new OMMessageBox();
                                    msg.Show(Program.Language["GroupHasBeenExisted"]);
                                    return;
                                }
                            }
                            foreach (string strTemp in Program.GroupList)
                            {
                                if (strTemp.ToLower() == str.ToLower())
                                {
                                    OMMessageBox msg = new OMMessageBox();
                                    msg.Show(Program.Language["GroupHasBeenExisted"]);
                                    return;
                                }
                            }
                            // Each contact under the group is moved to the new group name through
                            // Program.contact, looked up by the contact's UserID and account,
                            // before the group node itself is renamed.
                            foreach (TreeNode node in tvContacts.SelectedNode.Nodes)
                            {
                                Program.contact[((ContactInfo)node.Tag).UserID, ((ContactInfo)(node.Tag)).AccountInfo].Group = str;
                                
                            }
                            // The old name is replaced by the new one in both Program.GroupList
                            // and the GroupList setting. Name is kept equal to Text, which
                            // tvContacts_MouseUp relies on when it finds the node with
                            // ContainsKey.
                            Program.GroupList.Remove(tvContacts.SelectedNode.Text);
                            Properties.Settings.Default.GroupList.Remove(tvContacts.SelectedNode.Text);
                            tvContacts.SelectedNode.Text = str;
                            tvContacts.SelectedNode.Name = str;
                            Program.GroupList.Add(str);
                            Properties.Settings.Default.GroupList.Add(str);
                        }
                    }
                }
                else
                {
                    if ((this.tvContacts.SelectedNode.Tag == null))
                        return;
                    ContactInfo ci = ((ContactInfo)(this.tvContacts.SelectedNode.Tag));
                    AccountInfo account = ci.AccountInfo;
                    string strName = this.tvContacts.SelectedNode.Text;
                    string str = "";
                    FrmRenameContact frmRenameContact;
                    // For services other than Skype, the dialog is pre-filled with the node text
                    // cut at its first "(": "Alice (busy)" becomes "Alice ", keeping the trailing
                    // space. Text without "(" is used whole.
                    if (account.Service != Service.Skype)
                    {
                        if (strName.IndexOf("(") == -1)
                        {
                            str = this.tvContacts.SelectedNode.Text;
                        }
                        else
                        {
                            str = strName.Remove(strName.IndexOf("("), strName.Length - strName.IndexOf("("));
                        }
                        frmRenameContact = new FrmRenameContact(str);
                    }
                    else
                    {
                        // For Skype, the name is the text before " - (": "Bob - (Online)" gives
                        // "Bob". Without that marker str stays empty and the dialog opens blank.
                        int i = strName.IndexOf(" - (");
                        if (!(i < 0))
                        {
                            str = strName.Substring(0, i);
                        }
                        frmRenameContact = new FrmRenameContact(str);
                    }
                    
                    if ((DialogResult.OK == frmRenameContact.ShowDialog(this)))
                    {
                        if (string.IsNullOrEmpty(frmRenameContact.tbDisplayName.Text.Trim()))
                        {
                            OMMessageBox msg = new OMMessageBox();
                            msg.Show(Program.Language["DisplayNameCannotBeBlank"]);
                            return;
                        }
                        // Only the name that passed the blank check is converted; the untrimmed
                        // dialog text is used, so leading and trailing spaces are kept.
                        string strTemp = getUnicode(frmRenameContact.tbDisplayName.Text);
                        switch (account.Service)
                        {
                            case Service.AIM:
                                #region
                                // Open conversations are found in both tab collections by the key
                                // account UserID + contact UserID, and each open page is told the
                                // new name. This branch leaves the tree node's text as it is.
                                ServiceAIM s = (ServiceAIM)chattingAIMAccount[(((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID)];
                                SSIBuddy SSIBud1 = (SSIBuddy)((ContactInfo)(this.tvContacts.SelectedNode.Tag)).Tag;
                                if (formConversation.tabItemCollection.Items.ContainsKey(((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID))
                                    ((UsCtrTabpage)((Control)formConversation.tabItemCollection.Items[((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID]).Controls[0]).ReNameContact(strTemp);
                                if (formConversation.tabConversation.Items.ContainsKey(((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID))
                                    ((UsCtrTabpage)((System.Windows.Forms.Control)(formConversation.tabConversation.Items[((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID])).Controls[0]).ReNameContact(strTemp);
                                #endregion
                                break;

                            case Service.GTalk:
                                break;

                            case Service.ICQ:
                                #region
                                ServiceICQ serICQ = (ServiceICQ)chattingICQAccount[((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID];
                                SSIBuddy SSIBud = (SSIBuddy)((ContactInfo)(this.tvContacts.SelectedNode.Tag)).Tag;
                                // The new name is set on the SSIBuddy before RenameContactICQ is
                                // called, so the service gets the buddy with its new display name.
                                // The open tabs are then updated the same way as for AIM.
                                SSIBud.DisplayName = strTemp;
                                serICQ.RenameContactICQ(SSIBud);
                                if (formConversation.tabItemCollection.Items.ContainsKey(((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID))
                                    ((UsCtrTabpage)((Control)formConversation.tabItemCollection.Items[((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID]).Controls[0]).ReNameContact(strTemp);
                                if (formConversation.tabConversation.Items.ContainsKey(((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID))
                                    ((UsCtrTabpage)((System.Windows.Forms.Control)(formConversation.tabConversation.Items[((ContactInfo)(this.tvContacts.SelectedNode.Tag)).AccountInfo.UserID + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID])).Controls[0]).ReNameContact(strTemp);
                                #endregion
                                break;
                            // GTalk, MSN, Yahoo and Yahoo Japan take no action after the dialog
                            // closes, so their names stay as they were.
                            case Service.MSN:
                                break;
                            case Service.Yahoo:
                                break;
                            case Service.YahooJapan:
                                break;
                            default:
                                #region
                                // Any service not listed above, Skype included, renames through
                                // chattingSkypeAccount. The tree node shows the string Rename
                                // returns rather than the typed name, and conversation tabs are
                                // keyed by skypeUsername + contact UserID.
                                tvContacts.SelectedNode.Text = chattingSkypeAccount.Rename(ci.UserID, strTemp);
                                if ((formConversation.tabItemCollection.Items.ContainsKey(chattingSkypeAccount.skypeUsername + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID)))
                                    ((UsCtrTabpage)((System.Windows.Forms.Control)(formConversation.tabItemCollection.Items[chattingSkypeAccount.skypeUsername + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID])).Controls[0]).ReNameContact(strTemp);
                                if (formConversation.tabConversation.Items.ContainsKey(chattingSkypeAccount.skypeUsername + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID))
                                    ((UsCtrTabpage)((System.Windows.Forms.Control)(formConversation.tabConversation.Items[chattingSkypeAccount.skypeUsername + ((ContactInfo)(this.tvContacts.SelectedNode.Tag)).UserID])).Controls[0]).ReNameContact(strTemp);
                                #endregion

                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miRename_Click", "FrmMain", ex.ToString());
            }
        }
     
        /// <summary>
        /// Shows a new status menu for AIM at the cursor on each click. Its items come from
        /// addMenuStatusAIM, the same source miFile_DropDownOpening uses for the AIM submenu.
        /// </summary>
        private void pbAIM_Click(object sender, EventArgs e)
        {
            try
            {
                ContextMenuStrip contMnuStrip = new ContextMenuStrip();
                contMnuStrip.Font = new Font("MS UI Gothic", 10);
                contMnuStrip.Items.Clear();
                contMnuStrip.Items.AddRange(addMenuStatusAIM());
                contMnuStrip.Show(new Point(MousePosition.X, MousePosition.Y));
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("pbAIM_Click", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Same as pbAIM_Click, but fills the menu from addMenuStatusICQ.
        /// </summary>
        private void pbICQ_Click(object sender, EventArgs e)
        {
            try
            {
                ContextMenuStrip contMnuStrip = new ContextMenuStrip();
                contMnuStrip.Font = new Font("MS UI Gothic", 10);
                contMnuStrip.Items.Clear();
                contMnuStrip.Items.AddRange(addMenuStatusICQ());
                contMnuStrip.Show(new Point(MousePosition.X, MousePosition.Y));
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("pbICQ_Click", "FrmMain", ex.ToString());
            }
        }
        /// <summary>
        /// Runs each time the File menu opens, so item states always reflect the current accounts.
        /// Sign-in is disabled only when every account is connected; sign-off, status and log need
        /// at least one connected account. With 3 accounts and 1 connected, all four are enabled;
        /// with 3 of 3 connected, only sign-in is disabled. With no accounts at all, these items
        /// are hidden.
        /// </summary>
        private void miFile_DropDownOpening(object sender, EventArgs e)
        {
            try
            {
                if ((Program.account.Count > 0))
                {
                    if ((Program.account.Count == Program.account.NumberAccountConnected))
                    {
                        miAllSignIn.Enabled = false;
                    }
                    else
                    {
                        miAllSignIn.Enabled = true;
                    }
                    this.toolStripSeparator2.Visible = true;
                    miAllSignIn.Visible = true;
                    miAllSignOff.Visible = true;
                    miViewLog.Visible = true;
                    miStatus.Visible = true;
                    if (Program.account.NumberAccountConnected > 0)
                    {
                        this.miAllSignOff.Enabled = true;
                        this.miStatus.Enabled = true;
                        this.miViewLog.Enabled = true;
                    }
                    else
                    {
                        this.miAllSignOff.Enabled = false;
                        this.miStatus.Enabled = false;
                        this.miViewLog.Enabled = false;
                    }

                    // Each network with at least one account gets its submenu under miStatus, and
                    // the submenu's items are rebuilt every time the menu opens. No submenu is
                    // added here for Yahoo Japan.
                    if (Program.account.AccountYahoo.Count > 0)
                    {
                        miStatus.DropDownItems.Add(this.miYahoo);
                        this.miYahoo.DropDownItems.Clear();
                        this.miYahoo.DropDownItems.AddRange(getMenuYahoo());
                    }
                    if (Program.account.AccountMSN.Count > 0)
                    {
                        miStatus.DropDownItems.Add(this.miMSN);
                        this.miMSN.DropDownItems.Clear();
                        this.miMSN.DropDownItems.AddRange(getMenuMSN());
                    }
                    if (Program.account.AccountSkype.Count > 0)
                    {
                        miStatus.DropDownItems.Add(this.miSkype);
                        this.miSkype.DropDownItems.Clear();
                        this.miSkype.DropDownItems.Add(skypeMenuItem());
                    }
                    if (Program.account.AccountICQ.Count > 0)
                    {
                        miStatus.DropDownItems.Add(this.miICQ);
                        this.miICQ.DropDownItems.Clear();
                        this.miICQ.DropDownItems.AddRange(addMenuStatusICQ());
                    }
                    if (Program.account.AccountAIM.Count > 0)
                    {
                        miStatus.DropDownItems.Add(this.miAIM);
                        this.miAIM.DropDownItems.Clear();
                        this.miAIM.DropDownItems.AddRange(addMenuStatusAIM());
                    }
                    if (Program.account.AccountGTalk.Count > 0)
                    {
                        miStatus.DropDownItems.Add(this.miGTalk);
                        this.miGTalk.DropDownItems.Clear();
                        this.miGTalk.DropDownItems.AddRange(getMenuGTalk());
                    }
                }
                else
                {
                    this.miStatus.Visible = false;
                    this.miAllSignIn.Visible = false;
                    this.toolStripSeparator2.Visible = false;
                    // toolStripSeparator3 is hidden when there are no accounts but is not made
                    // visible again in the branch above.
                    this.toolStripSeparator3.Visible = false;
                    this.miAllSignOff.Visible = false;
                    this.miAllSignOff.Enabled=false;
                    this.miViewLog.Enabled = false;
                    this.miViewLog.Visible = false;
                }
                // Opening the File menu always resets ExitSysTray to false.
                this.ExitSysTray = false;
                Application.DoEvents();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miFile_DropDownOpening", "FrmMain", ex.ToString());
            }
        }	

        /// <summary>
        /// Runs each time the View menu opens and sets the contact-editing items from the account
        /// state. With accounts but NumberAccountOnConnect at 0, or with no accounts at all, they
        /// are disabled.
        /// </summary>
        private void miView_DropDownOpening(object sender, EventArgs e)
        {
            try
            {
                if ((Program.account.Count > 0))
                {
                    if ((Program.account.NumberAccountOnConnect == 0))
                    {
                        miAddGroup.Enabled = false;
                        miAddContact.Enabled = false;
                        miShowOfflineContacts.Enabled = false;
                        miSort.Enabled = false;
                        sepView1.Enabled = false;
                        sepView3.Enabled = false;

                        // Clearing the check raises miShowOfflineContacts_CheckedChanged, so the
                        // contact list is refreshed as well.
                        if ((miShowOfflineContacts.Checked))
                        {
                            miShowOfflineContacts.Checked = false;
                        }
                    }

                    else if ((Program.account.ConnectedAccount.Count > 0))
                    {
                        miAddGroup.Enabled = true;
                        miAddContact.Enabled = true;
                        miShowOfflineContacts.Enabled = true;
                        miSort.Enabled = true;
                        sepView1.Enabled = true;
                        sepView3.Enabled = true;
                    }

                }
                else
                {
                    miAddGroup.Enabled = false;
                    miAddContact.Enabled = false;
                    miShowOfflineContacts.Enabled = false;
                    miSort.Enabled = false;
                    sepView1.Enabled = false;
                    sepView3.Enabled = false;
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miView_DropDownOpening", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Runs whenever the check state changes, whether the user toggled it or
        /// miView_DropDownOpening cleared it. Pending messages are processed first so the menu
        /// closes before ShowOfflineContact rebuilds the list.
        /// </summary>
        private void miShowOfflineContacts_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                Application.DoEvents();
                ShowOfflineContact();
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miShowOfflineContacts_CheckedChanged", "FrmMain", ex.ToString());
            }
        }

        /// <summary>
        /// Hovering the Skype status item runs the same handler as clicking pbSkype, passing on the
        /// hover's sender and arguments.
        /// </summary>
        private void miSkype_MouseHover(object sender, EventArgs e)
        {
            try
            {
                 pbSkype_Click(sender,e);
                 
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("miSkype_MouseHover", "FrmMain", ex.ToString());
            }
        }
    }
}
