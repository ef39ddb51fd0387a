/*
 * Builds and shows a TaskbarNotifier popup announcing email. A constructor picks a service's
 * online icon, Setting lays out the popup's bitmaps, clickable areas and text, and Show optionally
 * plays the alert sound before displaying it. Setting must have created task before Show is
 * called, since Show uses it directly.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using GARVAVIK.BaseModule;

namespace GARVAVIK
{
    public class FrmEmailAlert
    {
        private Image StatusImage = null;
        public TaskbarNotifier task = null;
        /// <summary>
        /// Maps the service to its online icon. Yahoo and YahooJapan share one icon, and every
        /// other value, Skype included, takes the Skype image.
        /// </summary>
        public FrmEmailAlert(Service srv, string emailMessage, string emailDetailMessage)
        {
            switch (srv)
            {
                case Service.AIM:
                    StatusImage = Properties.Resources.AIM_online;
                    break;
                case Service.ICQ:
                    StatusImage = Properties.Resources.ICQ_online;
                    break;
                case Service.MSN:
                    StatusImage = Properties.Resources.MSN_online;
                    break;
                case Service.GTalk:
                    StatusImage = Properties.Resources.Gtalk_online;
                    break;
                case Service.Yahoo:
                case Service.YahooJapan:
                    StatusImage = Properties.Resources.Yahoo_online;
                    break;
                default:
                    StatusImage = Properties.Resources.Skype_Online;
                    break;
            }
            this.Setting(emailMessage, emailDetailMessage);
        }

        /// <summary>
        /// Leaves StatusImage null, so Setting falls back to the MSN icon.
        /// </summary>
        public FrmEmailAlert(string emailMessage, string emailDetailMessage)
        {
            this.Setting(emailMessage, emailDetailMessage);
        }
        /// <summary>
        /// Creates a new notifier and passes the same RGB(255, 0, 255) colour with each bitmap. The
        /// points and rectangles place the close button, status icon, title and content on the
        /// background. Errors are shown and logged, leaving task null or partly configured.
        /// </summary>
        private void Setting(string emailMessage, string emailDetailMessage)
        {
            try
            {
                task = new TaskbarNotifier();
                task.SetBackgroundBitmap(Properties.Resources.TaskbarNotifier,
                    Color.FromArgb(255, 0, 255));
                task.SetCloseBitmap(Properties.Resources.close, Color.FromArgb(255, 0, 255), new Point(168, 6));
                if (StatusImage != null)
                    task.SetStatusBitmap(StatusImage, Color.FromArgb(255, 0, 255), new Point(27, 44));
                else
                    task.SetStatusBitmap(Properties.Resources.MSN_online, Color.FromArgb(255, 0, 255), 
                        new Point(27, 44));
                task.TitleRectangle = new Rectangle(45, 44, 135, 37);
                task.ContentRectangle = new Rectangle(8, 66, 175, 80);
                task.TitleClick += new EventHandler(TitleClick);
                task.ContentClick += new EventHandler(ContentClick);
                task.CloseClick += new EventHandler(CloseClick);
                // Title, content and close areas are all made clickable, and the popup stays up
                // while the pointer is over it.
                task.CloseClickable = true;
                task.TitleClickable = true;
                task.ContentClickable = true;
                task.EnableSelectionRectangle = false;
                task.KeepVisibleOnMousOver = true;
                task.ReShowOnMouseOver = true;
                task.Visible = true;
                task.TitleText = emailMessage;
                task.ContentText = emailDetailMessage;
                // The popup's window handle is excluded from the skinCrafter skin.
                Program.skinCrafter.ExcludeWnd(task.Handle.ToInt32(), true);
                
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.ToString());
                Program.SaveExceptionError("CloseClick", "FrmEmailAlert", ex.ToString());
            }
        }
        public void Show()
        {
            // Sound plays only when both the general alert-sound option and the email-alert sound
            // option are on.
            if (Program.configInfo.PageAlert.AlertSound && Program.configInfo.AlertReceiveEmail.ChkPlaySound)
            {
                Program.PlaySound(Program.configInfo.AlertReceiveEmail.PlaySound);
            }
            task.Show(500, 3000, 500);
        }
        #region Event
        private void CloseClick(object obj, EventArgs ea)
        {
            
        }
        private void TitleClick(object obj, EventArgs ea)
        {
           
            
        }
        private void ContentClick(object obj, EventArgs ea)
        {
            
        }
        #endregion
    }
}
