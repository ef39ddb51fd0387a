/*
 * Hosts one chat conversation over a Yahoo or Yahoo Japan connection as a tab strip item. The
 * constructor subscribes to the connection's PersonMessage event, builds the inner UsCtrTabpage,
 * resolves the account and contact, and starts a one-second timer. Keys typed in the input box
 * send typing notices. Enter or the send button goes through sendMessage, which shows, logs,
 * formats and sends the text. Incoming messages from the peer are moved onto the UI thread, have
 * their font-size markup rewritten and are re-decoded before they are shown and logged.
 * MeTypingStart, lastTyping and countTimeSend are shared by the key handler, the timer and
 * sendMessage.
 */
using System;
using System.Text;
using System.Windows.Forms;
using FarsiLibrary.Win;
using LibYahoo;
using System.Data;
using Microsoft.Win32;

namespace GARVAVIK
{
    public partial class TabPageYahoo : FATabStripItem
    {
        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        public static extern int GetACP();

        #region "Var"
        /// <summary>
        /// The remote peer: PMs are sent to this name and only messages from it are accepted.
        /// </summary>
        private string buddyFrom;
        /// <summary>
        /// The local account name: it is used to look up the account and as the sender label for
        /// outgoing text.
        /// </summary>
        private string buddyTo;
        private LibYahoo.YahooClient yahooConn;
        public UsCtrTabpage tabpageYahoo;

        private string time;
        private Timer timer;

        public String Mail;
        private String _service;

        public AccountInfo ai;
        public ContactInfo ci;

        /// <summary>
        /// True while a typing notice is treated as active; it is cleared by Enter or by the
        /// timer's stop notice.
        /// </summary>
        bool MeTypingStart = false;
        private FrmMain mainForm;
        /// <summary>
        /// Deadline for the typing notice; once the clock passes it, the timer sends the stop
        /// notice.
        /// </summary>
        private DateTime lastTyping;
        /// <summary>
        /// Number of sends since the last timer tick; the timer resets it every second.
        /// </summary>
        private short countTimeSend = 0;
        #endregion

        #region "Constructor"
        public TabPageYahoo(string toBuddy, string fromBuddy, LibYahoo.YahooClient YConn, string service, FrmMain _mainForm)
        {
            try
            {
                mainForm = _mainForm;

                time = DateTime.Now.Second.ToString();

                InitializeComponent();

                yahooConn = YConn;

                buddyTo = toBuddy;
                buddyFrom = fromBuddy;

                this.Title = fromBuddy + "  (" + service + ")";

                // Every tab subscribes to the same connection event, so the handler must filter by
                // sender.
                yahooConn.PersonMessage += new LibYahoo.YahooClient.PersonMessageEventHandler(yahooConn_PersonMessage);

                tabpageYahoo = new UsCtrTabpage(service, toBuddy, fromBuddy);
               
                _service = service;

                // Any service string other than "Yahoo" selects the Yahoo Japan account.
                if (_service == "Yahoo")
                    ai = Program.account[toBuddy, Service.Yahoo];
                else
                    ai = Program.account[toBuddy, Service.YahooJapan];

                // An unknown sender gets a ContactInfo built with only the account and name, with
                // the other fields null.
                if (!Program.contact.Contains(fromBuddy, ai))
                {
                    #region "ADD CONTACT"

                    ci = new ContactInfo(ai, fromBuddy, null, null, null, null, null, null, null);

                    #endregion
                }
                else
                    ci = Program.contact[fromBuddy, ai];

                this.Controls.Add(tabpageYahoo);
                tabpageYahoo.ci = ci;
                tabpageYahoo.btSend.Click += new EventHandler(btSend_Click);
                tabpageYahoo.rtbInput.KeyDown += new KeyEventHandler(rtbInput_KeyDown);
                tabpageYahoo.ImageSetMine(Program.imgCurrentAvatar);
                tabpageYahoo.ImageSetFriend(ci.Avatar);
                tabpageYahoo.btSend.Enabled = false;

                SetupTimer();
                lastTyping = DateTime.Now;

				// Action_Click returns false when ci is among the account's contacts and true
				// otherwise, so unknown senders are marked as not existing.
				NotExistContact = Action_Click();
			}
            catch (Exception ex)
            {
                // On error the tab may be only partly set up; the error is shown and then logged.
                System.Windows.Forms.MessageBox.Show("ERR contructor tabpageYahoo" + ex.Message, "Tab Yahoo");
                Program.SaveExceptionError("TabPageYahoo", "TabPageYahoo", ex.ToString());
            }

        }
        #endregion

        #region "RichTextbox Events"

        public bool NotExistContact = true;
        public void rtbInput_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                tabpageYahoo.rtbInput.Tag = tabpageYahoo.rtbInput.ImeMode;

                // KeyValue 13 is Enter. Ctrl+Enter matches neither branch, so it is left to the
                // control's default handling.
                if (e.KeyValue == 13 && !e.Control)
                {
                    sendMessage();
                    MeTypingStart = false;
                }
                else if ((e.KeyValue >= 48 && e.KeyValue <= 57) ||
                    (e.KeyValue >= 65 && e.KeyValue <= 90) ||
					(e.KeyValue >= 96 && e.KeyValue <= 111) ||
					e.KeyData == Keys.ProcessKey)
                {
                    // The notice goes out only on the first qualifying key of a burst, and only if
                    // the configuration allows notices to new contacts or the contact is known.
                    if (!MeTypingStart)
                    {
						if (Program.configInfo.TypingNotify.NewContact || !NotExistContact)
							yahooConn.MeTying(buddyFrom);
                    }

                    // Example: a key at 10:00:00 with an expired deadline sets MeTypingStart and
                    // moves the deadline to 10:00:05; each later key pushes it forward another
                    // five seconds.
                    if (DateTime.Now > lastTyping)
                        MeTypingStart = true;

                    if (MeTypingStart)
                        lastTyping = DateTime.Now.AddSeconds(5);
                }
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("rtbInput_KeyDown", "TabPageYahoo", ex.ToString());
            }

        }

        #endregion

        #region "Timer"
        private void SetupTimer()
        {
            timer = new Timer();
            timer.Interval = 1000;
            timer.Tick += new EventHandler(timer_Tick);
            timer.Start();
            this.Disposed += new EventHandler(_Disposed);
        }

        private void timer_Tick(object sender, EventArgs e)
        {
            try
            {
                // Both times are compared as formatted strings with one-second resolution, so the
                // stop notice fires on the tick whose second equals the deadline.
                if (lastTyping.ToString().Equals(DateTime.Now.ToString()) && MeTypingStart)
                {
                    yahooConn.MeTyingStop(buddyFrom);
                    MeTypingStart = false;
                }

                // The peer's typing indicator is replaced by the online status in the same way
                // once its end time is reached.
                if (tabpageYahoo.EndRecieveTyping.ToString().Equals(DateTime.Now.ToString()))
                    tabpageYahoo.SetStatusOnline();

                // Resetting the counter every tick makes the send limit apply per second.
                countTimeSend = 0;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("timer_Tick", "TabPageYahoo", ex.ToString());
            }
        }
        /// <summary>
        /// Stops the timer with the tab so ticks stop touching the disposed control.
        /// </summary>
        private void _Disposed(object sender, EventArgs e)
        {
            timer.Stop();
        }
        #endregion

        #region "Libyahoo Events"
        private void yahooConn_PersonMessage(YUserInfo YaUserInfo)
        {
            try
            {
                if (YaUserInfo.Mess == null) return;

                // Events for other peers reach every tab and are ignored here.
                if (YaUserInfo.From.ToString().Equals(buddyFrom))
                {
                    // The library event may be raised off the UI thread, so the call is queued
                    // with BeginInvoke.
                    if (this.InvokeRequired)
                    {
                        this.BeginInvoke(
                            new incomingMessageDelegate(incomingMessage),
                            new object[] { YaUserInfo });
                    }
                    else
                        incomingMessage(YaUserInfo);
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(" yahooConn_PersonMessage --- " + ex.Message, "Tab Yahoo");
                Program.SaveExceptionError("yahooConn_PersonMessage", "TabPageYahoo", ex.ToString());
            }
        }
        #endregion

        #region "Events"

        #region "Controls"
        private void btSend_Click(object sender, EventArgs e)
        {
            try
            {
                tabpageYahoo.btSend.Enabled = false;
                sendMessage();

            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "Tab Yahoo");
                Program.SaveExceptionError("btSend_Click", "TabPageYahoo", ex.ToString());
            }
        }
        #endregion

        private void sendMessage()
        {
            try
            {
                // Whitespace-only input is cleared, nothing is sent and the counter is left
                // unchanged.
                if (tabpageYahoo.rtbInput.Text.Trim() == "")
                {
                    tabpageYahoo.rtbInput.Text = "";

                    return;
                }

                // The fourth send within one timer second shows a warning and resets the counter,
                // but the message is still sent.
                countTimeSend++;
                if (countTimeSend > 3)
                {
                    countTimeSend = 0;
                    MessageBox.Show(this, Program.Language["PleaseWait"] + "\n" + Program.Language["CanNotThreeMessage"],
                        Program.Language["Warning"], 
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }

                String message = tabpageYahoo.rtbInput.Text;

                #region "HTML Handle"

                // The text was already captured in message, so the input can be cleared and
                // refocused before sending.
                tabpageYahoo.Clear();
                tabpageYahoo.setFont();
                tabpageYahoo.rtbInput.Focus();

                #endregion

                // The local echo uses the FontHTML prefix, while the log line is built by
                // GetTextBody.
                tabpageYahoo.AddSendMessage(buddyTo, tabpageYahoo.FontHTML + message);
                tabpageYahoo.SaveLogLine(buddyTo, tabpageYahoo.GetTextBody(_service, " " + message, true), true, buddyTo, buddyFrom);

                // Wire payload: the Yahoo font markup, then messageYahooText, then the trimmed
                // text with "<BR>" removed.
                message = tabpageYahoo.BodyHtmlInputFontYahoo(tabpageYahoo.FontHTML) +
                    tabpageYahoo.messageYahooText + message.Trim().Replace("<BR>", "");

                #region "SEND"

                try
                {
                    if (_service == "Yahoo")
                        yahooConn.SendPM(buddyFrom, message);
                    else
                        yahooConn.SendPMJP(buddyFrom, message);

                    // Moving the deadline to now lets the next keystroke start a fresh typing
                    // notice.
                    lastTyping = DateTime.Now;
                }
                catch (Exception sendEx)
                {
                    MessageBox.Show(sendEx.Message);
                    Program.SaveExceptionError("sendMessage", "TabPageYahoo", sendEx.ToString());
                }

                #endregion
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("sendMessage() --- " + ex.Message, "Tab Yahoo");
                Program.SaveExceptionError("sendMessage", "TabPageYahoo", ex.ToString());
            }
        }

        public void incomingMessage(YUserInfo yaUserInfo)
        {
            try
            {
                String message = yaUserInfo.Mess.ToString();

                // Example: <font size="10">hi gives the substring "10"> (index 11, length 15-10).
                // Stripping > and quotes and adding pt" gives 10pt". Inserting at the closing >
                // yields <font size="10"><SPAN style="font-size: 10pt">hi. The ptpt replace covers
                // values that already end in pt.
                if (message.IndexOf("size=") >= 0)
                {
                    String sizeFont = message.Substring(message.IndexOf("=", message.IndexOf("size=")) + 1,
                        message.IndexOf(">", message.IndexOf("size=")) - message.IndexOf("=", message.IndexOf("size=") + 1));

                    sizeFont = sizeFont.Replace(">", "");
                    sizeFont = sizeFont.Replace("\"", "");
                    sizeFont += "pt\"";
                    sizeFont = sizeFont.Replace("ptpt", "pt");

                    message = message.Insert(message.IndexOf(">", message.IndexOf("size=") + 1),
                        "><SPAN style=\"font-size: " + sizeFont);
                }
                else if (message.IndexOf("font-size:") >= 0)
                {
                    // In the other form, "styleZ" becomes "><SPAN Style=" and all double quotes
                    // are removed.
                    message = message.Replace("styleZ", "><SPAN Style=");

                    message = message.Replace("\"", "");
                }

                String messageT;

                if (_service == "Yahoo")
                {
                    // The characters are turned back into bytes under code page 1252. Those bytes
                    // are then decoded as UTF-8 for Yahoo, or as code page 932 for Yahoo Japan.
                    byte[] messageByte = Encoding.GetEncoding(1252).GetBytes(message);

                    messageT = System.Text.Encoding.UTF8.GetString(messageByte);
                }
                else
                {
                    byte[] messageByte = Encoding.GetEncoding(1252).GetBytes(message);
                    messageT = System.Text.Encoding.GetEncoding(932).GetString(messageByte);
                }

                tabpageYahoo.AddReceivedMessage(buddyFrom, messageT);
                tabpageYahoo.SaveLogLine(buddyFrom, messageT, false, buddyTo, buddyFrom);
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("incomingMessage", "TabPageYahoo", ex.ToString());
            }

        }

        private void TabPageYahoo_SizeChanged(object sender, EventArgs e)
        {
            try
            {
                // Keeps the inner control the same size as the tab.
                this.tabpageYahoo.Height = this.Height;
                this.tabpageYahoo.Width = this.Width;
            }
            catch (Exception ex)
            {
                Program.SaveExceptionError("TabPageYahoo_SizeChanged", "TabPageYahoo", ex.ToString());
            }

        }

        #endregion

        /// <summary>
        /// Lets incomingMessage be queued onto the UI thread by BeginInvoke.
        /// </summary>
        public delegate void incomingMessageDelegate(YUserInfo YaUserInfo);

		/// <summary>
		/// Sets NotExistContact to true, then scans the account's contacts and compares each with
		/// ci using ==. It returns false on a match and true otherwise, including when the lookup
		/// throws.
		/// </summary>
		public bool Action_Click()
		{
			NotExistContact = true;

			try
			{
				foreach (ContactInfo cta in Program.contact.ContactOfAccount(ai))
				{
					if (cta == ci)
						return !NotExistContact;
				}

			}
			catch (Exception ex)
			{
				System.Windows.Forms.MessageBox.Show("ERROR: " + ex.Message, "Tab Yahoo");
				Program.SaveExceptionError("Action_Click", "TabPageYahoo", ex.ToString());
			}

			return NotExistContact;
		}
	}

}
