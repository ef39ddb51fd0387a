/*
 * Builds and shows a small popup that reports a contact going online or offline. The constructor
 * picks a status icon from the service and the status, then calls Setting, which creates and lays
 * out a TaskbarNotifier with that icon, the contact name and a localized status line. Show is
 * called afterwards: it may play a configured sound, then displays the popup that Setting built.
 * The statusContact field carries the status from construction to Show.
 */
using System;
using GARVAVIK.BaseModule;
using System.Drawing;
namespace GARVAVIK
{
    public class FrmStatusAlert
    {
        /// <summary>
        /// Kept so that Show can decide which alert sound, if any, to play.
        /// </summary>
        ContactStatus statusContact;
        /// <summary>
        /// Set by the switch in the constructor and read by Setting, so it must be assigned before
        /// Setting runs.
        /// </summary>
        Image StatusImage;
        /// <summary>
        /// Created in Setting and displayed in Show.
        /// </summary>
        private TaskbarNotifier task = null;
        public FrmStatusAlert(string contact, Service srv, ContactStatus status)
        {
            statusContact = status;
            // Each service maps to an online/offline icon pair, and any status other than Online
            // gets the offline icon; for example Service.ICQ with ContactStatus.Offline yields
            // ICQ_offline.
            switch (srv)
            {
                case Service.AIM:
                    {
                        StatusImage = status == ContactStatus.Online ? Properties.Resources.AIM_online : Properties.Resources.AIM_offline;
                        break;
                    }
                case Service.ICQ:
                    {
                        StatusImage = status == ContactStatus.Online ? Properties.Resources.ICQ_online : Properties.Resources.ICQ_offline;
                        break;
                    }
                case Service.MSN:
                    {
                        StatusImage = status == ContactStatus.Online ? Properties.Resources.MSN_online : Properties.Resources.MSN_offline;
                        break;
                    }
                case Service.GTalk:
                    {
                        StatusImage = status == ContactStatus.Online ? Properties.Resources.Gtalk_online : Properties.Resources.Gtalk_offline;
                        break;
                    }
                case Service.Yahoo:
                // Both Yahoo services share the same icons.
                case Service.YahooJapan:
                    {
                        StatusImage = status == ContactStatus.Online ? Properties.Resources.Yahoo_online : Properties.Resources.Yahoo_offline;
                        break;
                    }
                // Every service not listed above, Service.Skype among them, uses the Skype icons.
                default:
                    {
                        StatusImage = status == ContactStatus.Online ? Properties.Resources.Skype_Online : Properties.Resources.Skype_Offline;
                        break;
                    }
            }
            // Runs last because Setting reads StatusImage.
            Setting(contact, status);
        }
        private void Setting(string contact, ContactStatus status)
        {
            try
            {
                task = new TaskbarNotifier();
                // Every bitmap on the popup is passed the same magenta color (255, 0, 255).
                task.SetBackgroundBitmap(Properties.Resources.TaskbarNotifier, Color.FromArgb(255, 0, 255));
                task.SetCloseBitmap(Properties.Resources.close, Color.FromArgb(255, 0, 255), new Point(168, 6));
                // If no icon was chosen, the MSN online icon is used in its place.
                if (StatusImage != null)
                    task.SetStatusBitmap(StatusImage, Color.FromArgb(255, 0, 255), new Point(27, 44));
                else
                    task.SetStatusBitmap(Properties.Resources.MSN_online, Color.FromArgb(255, 0, 255), new Point(27, 44));
                // The title starts at x 45, just right of the status icon drawn at (27, 44), and
                // the content area sits below it from y 60.
                task.TitleRectangle = new Rectangle(45, 44, 135, 37);
                task.ContentRectangle = new Rectangle(8, 60, 175, 80);
                task.TitleClick += new EventHandler(TitleClick);
                task.ContentClick += new EventHandler(ContentClick);
                task.CloseClick += new EventHandler(CloseClick);
                task.CloseClickable = true;
                task.TitleClickable = true;
                task.ContentClickable = true;
                task.EnableSelectionRectangle = false;
                // Hovering keeps the popup on screen, and hovering while it hides brings it back.
                task.KeepVisibleOnMousOver = true;
                task.ReShowOnMouseOver = true;
                task.Visible = true;
                task.TitleText = contact;
                // The status line comes from the localized string table, keyed "IsOnline" for
                // Online and "IsOffline" for every other status.
                task.ContentText = status == ContactStatus.Online ? Program.Language["IsOnline"] : Program.Language["IsOffline"];
                Program.skinCrafter.ExcludeWnd(task.Handle.ToInt32(), true);
            }
            catch (Exception ex)
            {
                // Setup failures are only logged, tagged "CloseClick", so the constructor still
                // returns.
                Program.SaveExceptionError("CloseClick", "FrmStatusAlert", ex.ToString());
            }
        }

        public void Show()
        {
            try
            {
                // A sound needs both the global alert-sound switch and the checkbox for that
                // event; statuses other than Online and Offline never play one.
                if (Program.configInfo.PageAlert.AlertSound && Program.configInfo.AlertContactOnline.ChkPlaySound && statusContact == ContactStatus.Online)
                {
                    Program.PlaySound(Program.configInfo.AlertContactOnline.PlaySound);                    
                }
                if (Program.configInfo.PageAlert.AlertSound && Program.configInfo.AlertContactOffline.ChkPlaySound && statusContact == ContactStatus.Offline)
                {
                    Program.PlaySound(Program.configInfo.AlertContactOffline.PlaySound);                    
                }
                task.Show(500, 3000, 500);
            }
            catch (Exception ex)
            {               
                // Unlike Setting, which logs, errors here are shown to the user in a message box.
                System.Windows.Forms.MessageBox.Show(ex.ToString());
            }
        }
        private void CloseClick(object obj, EventArgs ea)
        {
        }
        private void TitleClick(object obj, EventArgs ea)
        {

        }
        private void ContentClick(object obj, EventArgs ea)
        {

        }
    }
}
