using System;
using System.Windows.Forms;

namespace GARVAVIK
{
    /// <summary>
    /// The card shown while the mouse rests on a contact: FrmMain fills it, places it and starts
    /// liveTime; the card hides itself when liveTime runs out. It is made once and reused, so
    /// closing it only hides it.
    /// </summary>
    public partial class FrmProfile : Form
    {
        #region "Constructor"
        public FrmProfile()
        {
            InitializeComponent();
        }
        #endregion

        #region "Form Events"
        private void liveTime_Tick(object sender, EventArgs e)
        {
            liveTime.Stop();
            this.Visible = false;
        }

        private void FrmProfile_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason != CloseReason.UserClosing)
                return;
            liveTime.Stop();
            this.Visible = false;
            e.Cancel = true;
        }
        #endregion
    }
}
