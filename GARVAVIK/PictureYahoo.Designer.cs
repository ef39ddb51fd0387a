namespace GARVAVIK
{
    partial class PictureYahoo
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.IsWebBrowserContextMenuEnabled = false;
            this.ScrollBarsEnabled = false;
            this.Visible = false;
            this.WebBrowserShortcutsEnabled = false;
            this.ResumeLayout(false);
        }
    }
}
