/*
 * A dialog for editing a contact's display name, prefilled with the name passed to the constructor
 * and captioned from Program.Language. The edited name stays in the public tbDisplayName box.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace GARVAVIK
{
    public partial class FrmRenameContact : Form
    {
        #region "Constructor"

        public FrmRenameContact(string UserName)
        {
            InitializeComponent();

            this.Text = Program.Language["Rename"];
			btCancel.Text = Program.Language["Cancel"];

            tbDisplayName.Text = UserName;
        }
        #endregion 

        #region "Form Events"
        /// <summary>
        /// Shows a warning for an empty name but leaves e.Cancel unchanged, so it does not block
        /// validation.
        /// </summary>
        private void FrmRenameContact_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (string.IsNullOrEmpty(tbDisplayName.Text))
            {
                OMMessageBox frm = new OMMessageBox();
                frm.Show(Program.Language["DisplayNameCannotBeBlank"]);
            }
        }
        /// <summary>
        /// Repaints the owner while the dialog is dragged. Any exception is logged rather than
        /// rethrown, so a failed repaint cannot end the move.
        /// </summary>
        private void FrmRenameContact_Move(object sender, EventArgs e)
        {
            try
            {
                if (Owner != null)
                {
                    Owner.Refresh();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("FrmRenameContact_Move", "FrmRenameContact", ex.ToString());
            }
        }
        #endregion
    }
}
