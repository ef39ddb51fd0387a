using System;
using System.Windows.Forms;

namespace GARVAVIK
{
    /// <summary>Asks for the name of a new group; FrmMain checks and adds it after OK.</summary>
    public partial class FrmAddGroup : Form
    {
        #region "Constructor"
        public FrmAddGroup()
        {
            InitializeComponent();

            this.Text = Program.Language["addgroup"];
            lbGroupName.Text = Program.Language["Group"];
            btCancel.Text = Program.Language["Cancel"];
        }
        #endregion

        #region "Form Events"
        private void FrmAddGroup_Move(object sender, EventArgs e)
        {
            if (Owner != null)
                Owner.Refresh();
        }
        #endregion
    }
}
