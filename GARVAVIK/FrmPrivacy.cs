/*
 * Lets the user pick one connected account and one of four privacy options from two drop-down
 * menus, then applies that option to the account's contacts when OK is pressed. SetValuectmUser
 * fills the account menu during construction and preselects the last eligible account in Ai.
 * mi_click replaces that account, and the option handlers store the chosen option as an integer
 * code in btPrivacyOption.Tag. btOK_Click reads that code and Ai's service name, checks each
 * contact's blocked state the way that service stores it, and hands the matching contacts to
 * formMain.RemoveBlockContact. The "below" options single out the contact ci, and they are enabled
 * only while ci belongs to the chosen account.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace GARVAVIK
{
    public partial class FrmPrivacy : Form
    {
        /// <summary>
        /// Service name from the caller, with "Google" stored as the GTalk enum name.
        /// </summary>
        string service;
        /// <summary>
        /// Account the OK action works on. SetValuectmUser sets it to the last eligible connected
        /// account, and mi_click replaces it.
        /// </summary>
        AccountInfo Ai;
        /// <summary>
        /// Form whose RemoveBlockContact is called once for each affected contact.
        /// </summary>
        FrmMain formMain;
        /// <summary>
        /// Contact singled out by the "below" options. It stays null when the single-argument
        /// constructor is used.
        /// </summary>
        ContactInfo ci;
        /// <summary>
        /// Used when the dialog is opened for a specific contact. After the menus are filled, it
        /// shows the preselected account and enables the two "below" options only if _ci is among
        /// that account's contacts.
        /// </summary>
        public FrmPrivacy(string _Service, FrmMain _formMain, ContactInfo _ci)
        {
            this.InitializeComponent();
            service = _Service;
            if (service == "Google")
                service = Service.GTalk.ToString();
            // Runs before SetValuectmUser, so the option button copies the translated text of
            // miAllowAll rather than the designer text.
            this.ApplyLanguge();
            SetValuectmUser();
            formMain = _formMain;
            ci = _ci;
            // Ai is null when no connected account passes the service filter, or when
            // SetValuectmUser threw before reaching any account.
            if (Ai != null)
            {
                btSelectUser.Text = Ai.UserID + "(" + Ai.Service.ToString() + ")";
                btSelectUser.Tag = Ai;
            }
            // With no account shown, OK stays disabled until an account or an option is chosen.
            if (btSelectUser.Text == "")
                btOK.Enabled = false;
            miAllowBelow.Enabled = false;
            miblockBelow.Enabled = false;
            // Each contact is compared with _ci using ==, and the return ends the constructor at
            // the first match.
            foreach (var c in Program.contact.ContactOfAccount(Ai))
            {
                if (c == _ci)
                {
                    miAllowBelow.Enabled = true;
                    miblockBelow.Enabled = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Used without a target contact, so ci stays null and the "below" options keep their
        /// designer state. Every check on ci != null in btOK_Click is skipped, and c != ci holds
        /// for every contact. formMain is taken from the open forms, and FirstOrDefault yields null
        /// if no FrmMain is open.
        /// </summary>
        public FrmPrivacy(string _Service)
        {
            this.InitializeComponent();
            service = _Service;
            if (service == "Google")
                service = Service.GTalk.ToString();
            SetValuectmUser();
            ApplyLanguge();
            formMain = Application.OpenForms.OfType<FrmMain>().FirstOrDefault();
        }

        /// <summary>
        /// Builds one menu item for each connected account of an accepted service and tags each
        /// item with its AccountInfo, then resets the option to allow-all. Any exception is shown
        /// in a message box, which can leave the menu partly filled.
        /// </summary>
        private void SetValuectmUser()
        {
            try
            {
                foreach (AccountInfo ai in Program.account.ConnectedAccount)
                {
                    // GTalk, Facebook, YahooJapan and ICQ accounts are never offered. btOK_Click
                    // handles msn, yahoo, skype, gtalk and aim.
                    if (ai.Service != Service.GTalk && ai.Service != Service.Facebook && ai.Service != Service.YahooJapan && ai.Service != Service.ICQ)
                    {
                        var mi = new ToolStripMenuItem();

                        // The indices follow the key order set on imageList1: aim, MSN, Skype. Any
                        // other accepted service gets no image.
                        if (ai.Service == Service.AIM)
                            mi.Image = imageList1.Images[0];
                        else if (ai.Service == Service.MSN)
                            mi.Image = imageList1.Images[1];
                        else if (ai.Service == Service.Skype)
                            mi.Image = imageList1.Images[2];

                        mi.Text = ai.UserID + "(" + ai.Service + ")";
                        mi.Tag = ai;
                        mi.Click += mi_click;
                        // Overwritten on each pass, so after the loop Ai holds the last accepted
                        // account. For example, connected AIM and then MSN accounts leave Ai on
                        // the MSN one.
                        Ai = ai;
                        ctmUser.Items.Add(mi);
                    }
                }

                // Code 1 is the allow-all code that btOK_Click switches on.
                btPrivacyOption.Text = miAllowAll.Text;
                btPrivacyOption.Tag = 1;
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERR SetValuectmUser" + ex.Message);
            }


        }

        /// <summary>
        /// Handler shared by every account menu item. The item's Tag carries the AccountInfo it was
        /// built from.
        /// </summary>
        void mi_click(object sender, EventArgs e)
        {
            btSelectUser.Text = ((ToolStripMenuItem)sender).Text;
            btSelectUser.Tag = ((ToolStripMenuItem)sender).Tag;
            Ai = (AccountInfo)((ToolStripMenuItem)sender).Tag;
            btOK.Enabled = true;


            // Both options start disabled and are enabled only if ci is found among the new
            // account's contacts. The return then skips the reset of a "below" option that
            // follows.
            miAllowBelow.Enabled = false;
            miblockBelow.Enabled = false;
            foreach (var c in Program.contact.ContactOfAccount(Ai))
            {
                if (c == ci)
                {
                    miAllowBelow.Enabled = true;
                    miblockBelow.Enabled = true;
                    return;
                }
            }
            // A "below" option chosen for another account does not carry over to this one.
            if ((int)btPrivacyOption.Tag == 3 || (int)btPrivacyOption.Tag == 5)
            {
                btPrivacyOption.Text = miAllowAll.Text;
                btPrivacyOption.Tag = 1;
            }
        }

        /// <summary>
        /// The point (0, Height) is in button coordinates, so the menu opens directly under the
        /// button.
        /// </summary>
        private void btSelectUser_Click(object sender, EventArgs e)
        {
            ctmUser.Show(btSelectUser, new System.Drawing.Point(0, btSelectUser.Height));
        }

        /// <summary>
        /// OK is enabled as soon as the menu opens, before any option is picked.
        /// </summary>
        private void btPrivacyOption_Click(object sender, EventArgs e)
        {
            btOK.Enabled = true;

            ctmPrivacyOption.Show(btPrivacyOption, new System.Drawing.Point(0, btPrivacyOption.Height));
        }

        private void btClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Option codes stored in btPrivacyOption.Tag are 1 allow all, 3 allow only below, 4 block
        /// all and 5 block only below. btOK_Click and mi_click read these numbers.
        /// </summary>
        private void miAllowAll_Click(object sender, EventArgs e)
        {
            btPrivacyOption.Text = miAllowAll.Text;
            btPrivacyOption.Tag = 1;
            btOK.Enabled = true;
        }

        private void miAllowBelow_Click(object sender, EventArgs e)
        {
            btPrivacyOption.Text = miAllowBelow.Text;
            btPrivacyOption.Tag = 3;
            btOK.Enabled = true;
        }

        private void miBlockAllUsers_Click(object sender, EventArgs e)
        {
            btPrivacyOption.Text = miBlockAllUsers.Text;
            btPrivacyOption.Tag = 4;
            btOK.Enabled = true;
        }

        private void miblockBelow_Click(object sender, EventArgs e)
        {
            btPrivacyOption.Text = miblockBelow.Text;
            btPrivacyOption.Tag = 5;
            btOK.Enabled = true;
        }

        /// <summary>
        /// Clears the check on every option item, then toggles the sender. If the sender is one of
        /// those items it has just been cleared, so it ends up checked.
        /// </summary>
        private void SetCheck(Object sender)
        {
            foreach (ToolStripMenuItem cItem in ctmPrivacyOption.Items)
            {
                cItem.Checked = false;
            }
            ((ToolStripMenuItem)sender).Checked = !((ToolStripMenuItem)sender).Checked;
        }

        /// <summary>
        /// Replaces the designer texts with strings looked up by key in Program.Language. btOK and
        /// btSelectUser keep their current text.
        /// </summary>
        public void ApplyLanguge()
        {
            btClose.Text = Program.Language["Close"];
            miAllowAll.Text = Program.Language["AllowAllUsersToContactMe"];
            miAllowBelow.Text = Program.Language["AllowOnlytheUsersBelow"];
            miBlockAllUsers.Text = Program.Language["BlockAllUsers"];
            miblockBelow.Text = Program.Language["BlockOnlyTheUsersBelow"];
            lblInfor.Text = Program.Language["ChangesToPrivacySettingsTakeEffect"];
            lblPrivacyOption.Text = Program.Language["PrivacyOption"];
            lblSelectUser.Text = Program.Language["SetPrivacyFor"];
        }

        /// <summary>
        /// The outer switch is on the option code and the inner one on Ai's service name in lower
        /// case; gtalk and any unlisted service do nothing. Each service reads blocked state
        /// differently: MSN from Blocked on the MSNLibrary.Contact in the contact's Tag, yahoo and
        /// skype from whether the status text contains "Block", and AIM from the IAccUser blocked
        /// property. If no account was picked, Ai can be null and the resulting exception is shown
        /// by the catch below.
        /// </summary>
        private void btOK_Click(object sender, EventArgs e)
        {
            try
            {
                switch ((int)btPrivacyOption.Tag)
                {
                    case 1://Allow all user to contact me
                        // For example, Service.MSN gives "MSN", which lowers to "msn".
                        switch (Ai.Service.ToString().ToLower())
                        {
                            case "msn":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    // Tag is cast without a null check, so a contact with no Tag
                                    // throws, and the catch below reports it and stops the loop.
                                    if (((MSNLibrary.Contact)c.Tag).Blocked)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                            case "yahoo":
                            case "skype":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (c.Status.ToString().Contains("Block"))
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                            case "gtalk":
                                break;
                            case "aim":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    // Null contacts and null Tags are skipped before the blocked
                                    // property is read.
                                    if (c != null && c.Tag != null && (bool)((AccCoreLib.IAccUser)c.Tag).get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked))
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                        }
                        break;
                    case 2://Allow all user to contact me
                        switch (Ai.Service.ToString().ToLower())
                        {
                            case "msn":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (((MSNLibrary.Contact)c.Tag).Blocked)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                            case "yahoo":
                            case "skype":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (c.Status.ToString().Contains("Block"))
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                            case "gtalk":
                                break;
                            case "aim":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (c != null && c.Tag != null && (bool)((AccCoreLib.IAccUser)c.Tag).get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked))
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                        }
                        break;
                    //Allow only user...
                    case 3:
                        // Contacts other than ci that are not blocked are passed on, then ci
                        // itself if it is blocked. For example, with A blocked, B not blocked and
                        // ci blocked, B and ci are passed and A is not.
                        switch (Ai.Service.ToString().ToLower())
                        {
                            case "msn":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (((MSNLibrary.Contact)c.Tag).Blocked == false && c != ci)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                if (ci != null && ((MSNLibrary.Contact)ci.Tag).Blocked)
                                {
                                    formMain.RemoveBlockContact(ci, false);
                                }
                                break;
                            case "yahoo":
                            case "skype":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (!c.Status.ToString().Contains("Block") && c != ci)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                if (ci != null && ci.Status.ToString().Contains("Block"))
                                {
                                    formMain.RemoveBlockContact(ci, false);
                                }
                                break;
                            case "gtalk":
                                break;
                            case "aim":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (c != null && c.Tag != null && (bool)((AccCoreLib.IAccUser)c.Tag).get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked) == false)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                if (ci != null && ci.Tag != null && (bool)((AccCoreLib.IAccUser)ci.Tag).get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked))
                                {
                                    formMain.RemoveBlockContact(ci, false);
                                }
                                break;
                        }
                        break;
                    //Block all user
                    case 4:
                        // Every contact of the account that is not currently blocked is passed on.
                        switch (Ai.Service.ToString().ToLower())
                        {
                            case "msn":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (((MSNLibrary.Contact)c.Tag).Blocked == false)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                            case "yahoo":
                            case "skype":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (!c.Status.ToString().Contains("Block"))
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                            case "gtalk":
                                break;
                            case "aim":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (c != null && c.Tag != null && (bool)((AccCoreLib.IAccUser)c.Tag).get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked) == false)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                break;
                        }
                        break;
                    //Block only user
                    case 5:
                        // Contacts other than ci that are blocked are passed on, then ci itself if
                        // it is not blocked. For example, with A blocked, B not blocked and ci not
                        // blocked, A and ci are passed and B is not.
                        switch (Ai.Service.ToString().ToLower())
                        {
                            case "msn":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (((MSNLibrary.Contact)c.Tag).Blocked == true && c != ci)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                if (ci != null && ((MSNLibrary.Contact)ci.Tag).Blocked == false)
                                {
                                    formMain.RemoveBlockContact(ci, false);
                                }
                                break;
                            case "yahoo":
                            case "skype":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (c.Status.ToString().Contains("Block") && c != ci)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                if (ci != null && !ci.Status.ToString().Contains("Block"))
                                {
                                    formMain.RemoveBlockContact(ci, false);
                                }
                                break;
                            case "gtalk":
                                break;
                            case "aim":
                                foreach (ContactInfo c in Program.contact.ContactOfAccount(Ai))
                                {
                                    if (c != null && c.Tag != null && (bool)((AccCoreLib.IAccUser)c.Tag).get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked) == true && c != ci)
                                    {
                                        formMain.RemoveBlockContact(c, false);
                                    }
                                }
                                if (ci != null && ci.Tag != null && (bool)((AccCoreLib.IAccUser)ci.Tag).get_Property(AccCoreLib.AccUserProp.UserProp_IsBlocked) == false)
                                {
                                    formMain.RemoveBlockContact(ci, false);
                                }
                                break;
                        }
                        break;
                }
                // Reached only when no exception occurred. Choosing an account or an option
                // enables OK again.
                btOK.Enabled = false;
            }
            catch (Exception ex)
            {
                MessageBox.Show("ERR  btOK_Click  " + ex.Message);
            }
        }

        /// <summary>
        /// Repaints the owner while the dialog is dragged, and when the owner is a conversation
        /// window it also repaints that window's main form. Errors go to the exception log instead
        /// of a message box.
        /// </summary>
        private void FrmPrivacy_Move(object sender, EventArgs e)
        {
            try
            {
                if (this.Owner != null)
                {
                    if (this.Owner != null)
                    {
                        this.Owner.Refresh();
                        // Matches on the owner's string form, which for a Form includes its type
                        // name.
                        if (this.Owner.ToString().Contains("FrmConversation"))
                            ((FrmConversation)this.Owner).formMain.Refresh();
                    }
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmPrivacy_Move", "FrmPrivacy", ex.ToString());
            }
        }
    }
}
