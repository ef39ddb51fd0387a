/*
 * Fills a fixed dialog with one contact's profile. The constructor loads the avatar and adds one
 * labelled row per field. It keeps the Status row so the Status setter can later rewrite that
 * row's value in place. Row labels go through Program.Language and fall back to the raw key.
 * Moving the dialog repaints FormMain when it is set.
 */
using System;
using System.Windows.Forms;

namespace GARVAVIK
{
    /// <summary>What the contact list knows of one contact (View profile).</summary>
    public partial class FrmGetInforProfile : Form
    {
        public FrmMain FormMain;
        /// <summary>
        /// Set in the constructor; the Status setter writes its second cell, SubItems[1].
        /// </summary>
        private ListViewItem itemStatus;

        #region "Constructor"
        public FrmGetInforProfile(ContactInfo ci)
        {
            InitializeComponent();

            this.Text = Program.Language["ViewProfile"];
            btClose.Text = Program.Language["Close"];
            pbAvatar.Image = ci.Avatar;
            AddRow("UserID", ci.UserID);
            AddRow("Screenname", ci.ScreenName);
            AddRow("Name", ci.NickName);
            AddRow("FirstName", ci.FirstName);
            AddRow("LastName", ci.LastName);
            AddRow("Email", ci.Email);
            AddRow("Group", ci.Group);
            // The Account row is added only when AccountInfo is set, so Status is the seventh or
            // eighth row.
            if (ci.AccountInfo != null)
                AddRow("Account", ci.AccountInfo.UserID + " (" + ci.AccountInfo.Service.ToString() + ")");
            itemStatus = AddRow("Status", Program.Language[ci.Status.ToString()]);
        }
        #endregion

        /// <summary>
        /// The status as the contact list shows it: an image key such as "Yahoo_online" gives the
        /// text of its last part.
        /// </summary>
        public string Status
        {
            set
            {
                // Example: "Yahoo_online" gives LastIndexOf 5, so the substring from 6 is
                // "online". A value without '_' gives -1 + 1 = 0, which keeps the whole string.
                string status = value.Substring(value.LastIndexOf('_') + 1);
                itemStatus.SubItems[1].Text = Program.Language[status] ?? status;
            }
        }

        private ListViewItem AddRow(string key, string value)
        {
            // A null value becomes empty, so every row gets exactly two cells.
            ListViewItem item = new ListViewItem(Program.Language[key] ?? key);
            item.SubItems.Add(value ?? string.Empty);
            lvInfor.Items.Add(item);
            return item;
        }

        #region "Form Events"
        private void FrmGetInforProfile_Move(object sender, EventArgs e)
        {
            if (FormMain != null)
                FormMain.Refresh();
        }
        #endregion
    }
}
