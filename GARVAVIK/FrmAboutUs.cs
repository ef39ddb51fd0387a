/*
 * Sets up the about box: a title from the language table, and a product label filled with the
 * application's name and version.
 */
using System;
using System.Windows.Forms;

namespace GARVAVIK
{
    /// <summary>Name and version of the program.</summary>
    public partial class FrmAboutUs : Form
    {
        #region "Constructor"
        public FrmAboutUs()
        {
            // Must run first, because it creates lbProduct.
            InitializeComponent();

            this.Text = Program.Language["AboutNorlefenMessenger"];
            lbProduct.Text = Application.ProductName + " " + Application.ProductVersion;
        }
        #endregion
    }
}
