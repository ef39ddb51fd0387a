/*
 * A dialog that collects a short message of at most 100 characters; its title and Cancel text come
 * from Program.Language. OK stays disabled while the box is empty, and moving the dialog repaints
 * its owner.
 */
using System;
using System.Windows.Forms;

namespace GARVAVIK
{
    public partial class FrmAvailableMessage : Form
    {
        #region "Constructor"
        public FrmAvailableMessage()
        {
            InitializeComponent();

            this.Text = Program.Language["AvailableWithMessage"];
            btCancelAvaMess.Text = Program.Language["Cancel"];
        }
        #endregion 
        #region "Form Events"
        private void txtAvaMess_TextChanged(object sender, EventArgs e)
        {
            // OK is also the accept button, so keeping it disabled means an empty message cannot
            // be confirmed.
            if (txtAvaMess.Text.Length > 0)
                btOKAvaMess.Enabled = true;
            else
                btOKAvaMess.Enabled = false;

        }

        private void FrmAvailableMessage_Move(object sender, EventArgs e)
        {
            if (Owner != null)
            {
                Owner.Refresh();
                // The owner's type is checked through its ToString text before the cast. A FrmMain
                // owner also repaints its formConversation.
                if (Owner.ToString().Contains("FrmMain"))
                    ((FrmMain)Owner).formConversation.Refresh();
            }
        }
        #endregion
    }
}
