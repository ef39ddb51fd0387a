/*
 * Displays one image inside a WebBrowser control by writing a small HTML page whose img tag is
 * sized to the requested dimensions, and sets the control's visibility from navigation events.
 * Navigating hides the control, while Navigated and DocumentCompleted call show, which makes it
 * visible only if the page holds an image. Those two skip show when the top-level form is named
 * "FrmGetInforProfile". Each visibility change goes through the top-level control's Invoke, so
 * nothing changes while the control has no top-level parent.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
namespace GARVAVIK
{
    public partial class PictureYahoo : WebBrowser
    {
        private delegate void Show();
        public PictureYahoo()
            : base()
        {
            InitializeComponent();
        }
        public void Image(string urlImage, Size size)
        {
            try
            {
                this.IsWebBrowserContextMenuEnabled =false;
                this.ScrollBarsEnabled =false;
                this.AllowWebBrowserDrop = false;
                // The control is made 13 pixels wider and 18 taller than the image; for example,
                // 100x80 becomes 113x98.
                this.Size = new Size(size.Width + 13, size.Height + 18);
                this.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(PictureYahoo_DocumentCompleted);
                this.Navigating += new WebBrowserNavigatingEventHandler(PictureYahoo_Navigating);
                this.Navigated += new WebBrowserNavigatedEventHandler(PictureYahoo_Navigated);
                // Assigning DocumentText starts a navigation, so the handlers registered above run
                // for this page.
                this.DocumentText =
                                 "<html><div align='left'><table border='1' cellpadding='0' cellspacing='0' width='40' height ='40' id='table1'>" +
                                 "	<tr><td><img src='" + urlImage + "'" +
                                 " width='" + size.Width.ToString() +
                                 " ' height='" + size.Height.ToString() + "'>" +
                                 "</td></tr></table></div></html>";
                // A path that is not an existing local file, such as a web address, hides the
                // control at once, though the later document events can show it again.
                if (System.IO.File.Exists(urlImage) == false)
                {
                    if (this.TopLevelControl != null)
                        this.TopLevelControl.Invoke(new Show(hide)); 
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }
        void PictureYahoo_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            if(this.TopLevelControl != null)
                if(this.TopLevelControl.Name != "FrmGetInforProfile")
                this.TopLevelControl.Invoke(new Show(show));
               
        }

        void PictureYahoo_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            if (this.TopLevelControl != null)
                this.TopLevelControl.Invoke(new Show(hide));
        }

        void PictureYahoo_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            if (this.TopLevelControl != null)
                if (this.TopLevelControl.Name != "FrmGetInforProfile")
                    this.TopLevelControl.Invoke(new Show(show));
        }
        private void show()
        {
            // Counts the img elements in the loaded page.
            if (this.Document.Images.Count > 0)
            {
                this.Visible = true;
            }
            else { this.Visible = false; }
        }
        private void hide()
        {
            this.Visible = false;
        }
    }
}
