using System;
using System.Drawing;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace GARVAVIK
{
    /// <summary>
    /// The chat panel every conversation tab hosts as its first control: the history of the chat,
    /// the avatars, the typing notice and the input box with its font. The tab pages do the
    /// sending; this panel only shows, formats and logs.
    /// </summary>
    public partial class UsCtrTabpage : UserControl
    {
        #region "Var"
        private string service;
        private string me;
        private string friend;

        public ContactInfo ci;

        // The font of the input box, in the forms the networks need.
        public string fontName = "Arial";
        public float fontsize = 10;
        public Color color = Color.Black;
        public MSNLibrary.TextDecorations fontStyle = MSNLibrary.TextDecorations.None;

        /// <summary>Until this time a received typing notice is shown.</summary>
        public DateTime EndRecieveTyping = DateTime.MinValue;
        #endregion

        #region "Constructor"
        public UsCtrTabpage(string _service, string _me, string _friend)
            : this(_service, _me, _friend, _friend)
        {
        }

        public UsCtrTabpage(string _service, string _me, string _friend, string displayName)
        {
            InitializeComponent();

            this.Dock = DockStyle.Fill;
            service = _service;
            me = _me;
            Friend = string.IsNullOrEmpty(displayName) ? _friend : displayName;
            ImageSetMine(Program.imgCurrentAvatar);
            setFont();
        }
        #endregion

        #region "Properties"
        /// <summary>The contact's name shown in the header and in the typing notice.</summary>
        public string Friend
        {
            get { return friend; }
            set
            {
                friend = value;
                lblInfor.Text = "To : " + friend;
            }
        }

        /// <summary>The input font as an HTML font tag, put in front of a message body.</summary>
        public string FontHTML
        {
            get
            {
                string html = "<font face=\"" + fontName + "\" color=#" + color.R.ToString("x2") + color.G.ToString("x2") + color.B.ToString("x2") + " size=" + fontsize + "pt>";
                if ((fontStyle & MSNLibrary.TextDecorations.Bold) != 0) html += "<b>";
                if ((fontStyle & MSNLibrary.TextDecorations.Italic) != 0) html += "<i>";
                if ((fontStyle & MSNLibrary.TextDecorations.Underline) != 0) html += "<u>";
                if ((fontStyle & MSNLibrary.TextDecorations.Strikethrough) != 0) html += "<strike>";
                return html;
            }
        }

        /// <summary>The text of the input box as an HTML body.</summary>
        public string BodyHtmlInput
        {
            get { return GetTextBody(service, rtbInput.Text, true); }
        }

        /// <summary>The Yahoo escape codes for the input's colour and style.</summary>
        public string messageYahooText
        {
            get
            {
                string esc = "\x1b[";
                string text = esc + "#" + color.R.ToString("x2") + color.G.ToString("x2") + color.B.ToString("x2") + "m";
                if ((fontStyle & MSNLibrary.TextDecorations.Bold) != 0) text += esc + "1m";
                if ((fontStyle & MSNLibrary.TextDecorations.Italic) != 0) text += esc + "2m";
                if ((fontStyle & MSNLibrary.TextDecorations.Underline) != 0) text += esc + "4m";
                return text;
            }
        }

        /// <summary>The contact's avatar.</summary>
        public Image SetAvatar
        {
            set { ImageSetFriend(value); }
        }

        /// <summary>The service folder of the chat log: the name FrmViewChat reads.</summary>
        private string LogService
        {
            get { return service == "Google" ? Service.GTalk.ToString() : service; }
        }
        #endregion

        #region "Methods"
        /// <summary>Turns a font tag of FontHTML into the font tag Yahoo sends (face and size).</summary>
        public string BodyHtmlInputFontYahoo(string fontHtml)
        {
            Match face = Regex.Match(fontHtml, "face=\"([^\"]*)\"");
            Match size = Regex.Match(fontHtml, "size=\"?([0-9]+)");
            return "<font face=\"" + (face.Success ? face.Groups[1].Value : fontName) + "\" size=\"" + (size.Success ? size.Groups[1].Value : ((int)fontsize).ToString()) + "\">";
        }

        /// <summary>Plain text as HTML (encoded, with line breaks); text that is already HTML is kept.</summary>
        public string GetTextBody(string _service, string text, bool encode)
        {
            if (!encode)
                return text;
            return WebUtility.HtmlEncode(text).Replace("\r", "").Replace("\n", "<br>").Replace("  ", " &nbsp;");
        }

        public void ImageSetMine(Image img)
        {
            pbMine.Image = img;
        }

        public void ImageSetFriend(Image img)
        {
            pbFriend.Image = img;
        }

        /// <summary>Empties the input box.</summary>
        public void Clear()
        {
            rtbInput.Clear();
        }

        /// <summary>Gives the input box the chosen font and colour.</summary>
        public void setFont()
        {
            FontStyle style = FontStyle.Regular;
            if ((fontStyle & MSNLibrary.TextDecorations.Bold) != 0) style |= FontStyle.Bold;
            if ((fontStyle & MSNLibrary.TextDecorations.Italic) != 0) style |= FontStyle.Italic;
            if ((fontStyle & MSNLibrary.TextDecorations.Underline) != 0) style |= FontStyle.Underline;
            if ((fontStyle & MSNLibrary.TextDecorations.Strikethrough) != 0) style |= FontStyle.Strikeout;
            rtbInput.Font = new Font(fontName, fontsize, style);
            rtbInput.ForeColor = color;
        }

        /// <summary>Clears the typing notice.</summary>
        public void SetStatusOnline()
        {
            lblStatus.Text = string.Empty;
        }

        /// <summary>true shows that the contact is typing (for 5 seconds unless renewed); false clears it.</summary>
        public void SetStatusOnline(bool typing)
        {
            if (typing)
            {
                lblStatus.Text = friend + " is typing a message...";
                EndRecieveTyping = DateTime.Now.AddSeconds(5);
            }
            else
                SetStatusOnline();
        }

        /// <summary>Shows the contact's new name in the header and on the tab.</summary>
        public void ReNameContact(string name)
        {
            Friend = name;
            if (Parent is FarsiLibrary.Win.FATabStripItem)
                ((FarsiLibrary.Win.FATabStripItem)Parent).Title = name + " (" + LogService + ")";
        }

        public void AddSendMessage(string from, string html)
        {
            AddHistory(from, html, Color.Gray, color);
        }

        public void AddReceivedMessage(string from, string html)
        {
            AddHistory(from, html, Color.Blue, Color.Black);
        }

        /// <summary>
        /// Appends HTML text to the chat log Messages\&lt;service&gt;\&lt;account&gt;\&lt;contact&gt;\&lt;date&gt;.html,
        /// below the current folder (where FrmViewChat reads it), unless instant messages are not logged.
        /// </summary>
        public void SaveLogFile(string text, string account, string contact)
        {
            try
            {
                if (Program.configInfo != null && Program.configInfo.PageArchive != null && !Program.configInfo.PageArchive.InstMess)
                    return;
                string dir = Path.Combine(Path.Combine(Path.Combine(Path.Combine(Environment.CurrentDirectory, "Messages"), LogService), account), contact);
                Directory.CreateDirectory(dir);
                File.AppendAllText(Path.Combine(dir, DateTime.Now.ToString("yyyy-MM-dd") + ".html"), text + Environment.NewLine, Encoding.UTF8);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("SaveLogFile", "UsCtrTabpage", ex.ToString());
            }
        }

        /// <summary>One chat log line: the sender and the time, grey when sent and blue when received, then the message.</summary>
        public static string LogLine(string from, string html, bool sent)
        {
            string head = sent ? "<b><font color=Gray>" + from + "(" + DateTime.Now.ToString() + ") :</font>  </b>"
                : "<font color=blue><b>" + from + "(" + DateTime.Now.ToString() + ") : </font> </b>";
            return head + html + "<br>";
        }

        /// <summary>Logs one chat line (see LogLine).</summary>
        public void SaveLogLine(string from, string html, bool sent, string account, string contact)
        {
            SaveLogFile(LogLine(from, html, sent), account, contact);
        }

        /// <summary>Adds a line "from (time):" and the message as text; an empty from adds a notice only.</summary>
        private void AddHistory(string from, string html, Color headColor, Color bodyColor)
        {
            rtbHistory.SelectionStart = rtbHistory.TextLength;
            rtbHistory.SelectionLength = 0;
            if (!string.IsNullOrEmpty(from))
            {
                rtbHistory.SelectionFont = new Font(rtbHistory.Font, FontStyle.Bold);
                rtbHistory.SelectionColor = headColor;
                rtbHistory.SelectedText = from + " (" + DateTime.Now.ToString("HH:mm:ss") + "):" + "\n";
            }
            rtbHistory.SelectionFont = rtbHistory.Font;
            rtbHistory.SelectionColor = string.IsNullOrEmpty(from) ? Color.Gray : bodyColor;
            rtbHistory.SelectedText = HtmlToText(html) + "\n";

            vScrollBar1.Maximum = Math.Max(0, rtbHistory.Lines.Length - 1);
            vScrollBar1.Value = vScrollBar1.Maximum;
            rtbHistory.ScrollToCaret();
        }

        /// <summary>Line breaks kept; Yahoo escape codes and tags dropped; entities decoded.</summary>
        private static string HtmlToText(string html)
        {
            string text = Regex.Replace(html ?? string.Empty, @"<br\s*/?>", "\n", RegexOptions.IgnoreCase);
            text = Regex.Replace(text, "\x1b\\[[^m]*m", string.Empty);
            text = Regex.Replace(text, "<[^>]*>", string.Empty);
            return WebUtility.HtmlDecode(text).Trim('\n');
        }
        #endregion

        #region "Events"
        private void rtbInput_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter sends (the tab page handles it), so it must not leave a new line behind.
            if (e.KeyCode == Keys.Enter && !e.Control)
                e.SuppressKeyPress = true;
        }

        private void rtbInput_TextChanged(object sender, EventArgs e)
        {
            btSend.Enabled = rtbInput.Text.Trim().Length > 0;
        }

        private void btFont_Click(object sender, EventArgs e)
        {
            try
            {
                using (FontDialog fd = new FontDialog())
                {
                    fd.ShowColor = true;
                    fd.Font = rtbInput.Font;
                    fd.Color = color;
                    if (fd.ShowDialog(this) != DialogResult.OK)
                        return;
                    fontName = fd.Font.Name;
                    fontsize = fd.Font.Size;
                    color = fd.Color;
                    fontStyle = MSNLibrary.TextDecorations.None;
                    if (fd.Font.Bold) fontStyle |= MSNLibrary.TextDecorations.Bold;
                    if (fd.Font.Italic) fontStyle |= MSNLibrary.TextDecorations.Italic;
                    if (fd.Font.Underline) fontStyle |= MSNLibrary.TextDecorations.Underline;
                    if (fd.Font.Strikeout) fontStyle |= MSNLibrary.TextDecorations.Strikethrough;
                    setFont();
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("btFont_Click", "UsCtrTabpage", ex.ToString());
            }
        }

        private void vScrollBar1_Scroll(object sender, ScrollEventArgs e)
        {
            int index = rtbHistory.GetFirstCharIndexFromLine(e.NewValue);
            if (index >= 0)
            {
                rtbHistory.SelectionStart = index;
                rtbHistory.ScrollToCaret();
            }
        }
        #endregion
    }
}
