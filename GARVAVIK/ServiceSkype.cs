/*
 * Wraps a libSkype Access object so the main form can attach to a running Skype client, fill in
 * its login window, and mirror the account's contacts, presence, mood text, avatars and incoming
 * chats into the program's contact store and conversation tabs. The constructor subscribes
 * handlers to the Access events. Raw API replies reach ResultDebug as space-separated words and
 * update the protocol version, silent mode, avatars, mood text and a three-step disconnect
 * detector. Public flags such as isLogin, isAPIConnect, isLoaded, isUserNotLogin and
 * loadContactIsFinish are shared between callers and the event handlers, and they gate most of the
 * work. The usual order is StartSkypeClient to connect and start the polling timer, then SignIn to
 * drive the login form; an online user status then triggers LoadContactUser, and Logout resets the
 * flags and stops the timer.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using libSkype;
using GARVAVIK.BaseModule;


namespace GARVAVIK
{
    public partial class ServiceSkype
    {
        #region private member
        /// <summary>
        /// Window that was in the foreground when HookValue last polled; it is also passed by ref
        /// as the lParam of EnumChildWindows.
        /// </summary>
        private IntPtr hWndForegroundWindow;
        /// <summary>
        /// Handles found inside Skype's login window by the child-enumeration callbacks; each call
        /// overwrites them for the child being visited.
        /// </summary>
        private IntPtr hWndSendButton;
        private IntPtr hWndEditLogin;
        private IntPtr hWndEdit;

        /// <summary>
        /// Gates FriendStatusChange, LoadContactUser, UserStatusChange and the reconnect check;
        /// Logout and conAttachingUninitialized set it false.
        /// </summary>
        public bool isLogin;
        /// <summary>
        /// True after apiAttachSuccess or apiAttachAvailable; false when the API is reported not
        /// available or the attachment is uninitialized.
        /// </summary>
        public bool isAPIConnect;
        /// <summary>
        /// Set when a PROTOCOL reply arrives, which is taken as the sign that the API answers
        /// commands.
        /// </summary>
        public bool isLoaded;
        /// <summary>
        /// Set true on apiAttachNotAvailable and cleared on refused or available;
        /// WaitForSkypeClientLoginIn returns it.
        /// </summary>
        public bool isUserNotLogin;
        /// <summary>
        /// Cleared by Logout. A true value arms the disconnect detector, and the value read before
        /// CreatTreeNode decides whether this is the first contact load.
        /// </summary>
        public bool loadContactIsFinish;
        /// <summary>
        /// Mirrors SILENT_MODE replies, and is also set by the polling timer when it switches
        /// silent mode on itself.
        /// </summary>
        public bool SilentMode;
        /// <summary>
        /// Set when the user's status turns online; conLoggedIn then reloads contacts once and
        /// clears it, and the CONNECTING check requires it.
        /// </summary>
        bool isConnect;
        /// <summary>
        /// Disconnect detector: 1 after ONLINE is seen once contacts are loaded, 2 after a
        /// following OFFLINE, and a CONNECTING in stage 2 forces a logout.
        /// </summary>
        private byte networkIsDisconnect;
        /// <summary>
        /// Only assigned when the protocol version is 7, so it stays null otherwise.
        /// </summary>
        private string AvatarDirectory;

        /// <summary>
        /// Highest version seen in PROTOCOL replies; 0 until the first one arrives.
        /// </summary>
        private byte protocolVersion;
        /// <summary>
        /// Windows Forms timer, so StartCheckSkypeClient runs on the UI thread; no Interval is set
        /// here, so the default applies.
        /// </summary>
        private System.Windows.Forms.Timer checkSkypeClient;
        private FrmMain frmMain;

        private Access skype;
        /// <summary>
        /// Credentials that SignIn stores for the login callbacks; a CURRENTUSERHANDLE reply also
        /// overwrites userName.
        /// </summary>
        private string userName;
        private string passWord;

        /// <summary>
        /// Only wires the events; the polling timer does not run until StartSkypeClient starts it.
        /// </summary>
        public ServiceSkype(FrmMain _frmMain)
        {
            frmMain = _frmMain;
            skype = new Access();
            checkSkypeClient = new System.Windows.Forms.Timer();
            checkSkypeClient.Tick += new EventHandler(StartCheckSkypeClient);
            skype.Command += SendedDebug;
            skype.Result += ResultDebug;
            skype.MessageReceived += IMMessageReceived;
            skype.ConnectionStatusChanged += IncomeConnection;
            skype.APIStatusChanged += APIStatusChange;
            skype.UserStatusChanged += UserStatusChange;
            skype.ChatMessageReceived += OutComeMessage;
        }

        /// <summary>
        /// A contact's presence changed: its status and icon key are refreshed and its node is
        /// moved to match; pending and blocked contacts go with the offline ones, as in
        /// UpdateNewMoodText.
        /// </summary>
        private void FriendStatusChange(User friendSkype, SkypeOnlineStatus onlineStatus)
        {
            // Updates that arrive before login, or that are for handles not in this account's
            // contact store, are dropped before the indexer below is used.
            if (!isLogin || !Program.contact.Contains(friendSkype.Handle, Program.account[skypeUsername, Service.Skype])) return;
            ContactInfo contact = Program.contact[friendSkype.Handle, Program.account[skypeUsername, Service.Skype]];
            contact.Status = getFriendStatus(friendSkype);
            contact.Tag = getFriendStatusImage(friendSkype);
            string statusName = contact.Status.ToString();
            // Matching on the enum name's text sends every Offline, Pending or Block variant to
            // the offline list.
            if (statusName.Contains("Offline") || statusName.Contains("Pending") || statusName.Contains("Block")) frmMain.OfflineContacts(contact);
            else frmMain.OnlineContacts(contact);
        }

        /// <summary>
        /// Handler for outgoing commands; they are ignored.
        /// </summary>
        private void SendedDebug(string messSend)
        {
        }

        /// <summary>
        /// Each reply is trimmed and split on single spaces, and its first or second word selects a
        /// branch; the checks are independent ifs, so one reply can pass through several of them.
        /// </summary>
        private void ResultDebug(string messFromService)
        {
            string[] splitString = messFromService.Trim().Split(" ".ToCharArray());
            byte receiveProtocolVersion;
            if (splitString[0] == "PROTOCOL")
            {
                isLoaded = true;
                // For example, "PROTOCOL 7" yields 7. The stored version only ever rises.
                receiveProtocolVersion = System.Convert.ToByte(splitString[1]);
                if (receiveProtocolVersion > protocolVersion)
                {
                    protocolVersion = receiveProtocolVersion;
                }

            }

            // Reply to the GET CURRENTUSERHANDLE that LoadContactUser sends.
            if (splitString[0] == "CURRENTUSERHANDLE")
            {
                userName = splitString[1];
            }

            #region SILENT_MODE - Check the silent mode
            // Any value other than OFF counts as silent mode being on.
            if (splitString[0] == "SILENT_MODE")
            {
                if (splitString[1] == "OFF")
                {

                    SilentMode = false;
                }
                else
                {
                    SilentMode = true;
                }
            }
            #endregion

            #region USER - Receive friend status
            if (splitString[0] == "USER")
            {
                // Either property leads to a fresh user lookup and a full status and icon refresh
                // through FriendStatusChange.
                if (splitString[2] == "LASTONLINETIMESTAMP" || splitString[2] == "ONLINESTATUS")
                {

                    User friendSkype = skype.GetUser(splitString[1]);
                    #region OnlineStatus
                    FriendStatusChange(friendSkype, friendSkype.OnlineStatus);
                    #endregion


                }
                #region AVATAR
                // Arrives after LoadContactUser has asked the client to save the picture as
                // handle.png in AvatarDirectory; the bytes are read into memory first, so the
                // Image does not keep the file open.
                if (splitString[2] == "AVATAR")
                {
                    ContactInfo contact2 = Program.contact[splitString[1], Program.account[skypeUsername, Service.Skype]];
                    contact2.Avatar = Image.FromStream(new MemoryStream(File.ReadAllBytes(AvatarDirectory + "\\" + splitString[1] + ".png")));
                }
                #endregion
            }
            #endregion

            #region USERSTATUS == CONNECTING
            // Matches any reply whose second word is ONLINE, such as the user's own status reply,
            // but it only arms the detector once contacts are loaded.
            if (splitString.Length > 1 && splitString[1] == "ONLINE")
            {
                if (loadContactIsFinish)
                {
                    networkIsDisconnect = 1;
                }


            }
            #endregion
            // OFFLINE only advances the detector when ONLINE was seen first.
            if (splitString.Length > 1 && splitString[1] == "OFFLINE")
            {
                if (loadContactIsFinish)
                {
                    if (networkIsDisconnect == 1)
                    {
                        networkIsDisconnect = 2;

                    }
                }


            }
            // Trace: ONLINE sets 1, OFFLINE sets 2, then CONNECTING while logged in with isConnect
            // set shows the disconnect notice and calls Logout(false), which does not send an
            // offline status.
            if (splitString.Length > 1 && splitString[1] == "CONNECTING")
            {
                if (loadContactIsFinish)
                {
                    if (isLogin)
                    {
                        if (isConnect)
                        {
                            if (networkIsDisconnect == 2)
                            {
                                OMMessageBox show = new OMMessageBox();
                                show.Show(Program.Language["HasBeenDisconnected"], "Skype Service", MessageBoxButtons.OK);
                                Logout(false);
                            }
                        }
                    }
                }
            }
            // For example, "USER bob MOOD_TEXT at lunch" has the mood words from index 3 on.
            if (splitString.Length > 2 && splitString[2] == "MOOD_TEXT")
            {

                #region define fristtime
                ContactInfo contact2 = Program.contact[splitString[1], Program.account[skypeUsername, Service.Skype]];
                #endregion
                if (contact2 == null) return;
                string strUpdate = contact2.ScreenName;
                // Any earlier mood suffix, which starts with " - ( ", is cut off so that repeated
                // updates do not pile up.
                int moodStart = strUpdate.IndexOf(" - ( ");
                if (moodStart >= 0)
                {
                    strUpdate = strUpdate.Remove(moodStart);
                }
                // Trace: ScreenName "Bob - ( old )" and words "at lunch" give "Bob" and then "Bob
                // - ( at lunch )"; a reply with no mood words leaves just "Bob".
                if (splitString.Length > 3)
                {
                    strUpdate = strUpdate + " - ( ";
                    for (int i = 3; i < splitString.Length; i++)
                    {
                        strUpdate = strUpdate + splitString[i] + " ";
                    }
                    strUpdate = strUpdate + ")";
                }
                contact2.ScreenName = strUpdate;
                // Pushes the same text into the contact's tree node as well.
                UpdateNewMoodText(splitString[1], strUpdate);

            }
        }
        #endregion
        #region public member
        /// <summary>
        /// Exposes the Access object so other classes, such as conversation tabs, can use the same
        /// connection.
        /// </summary>
        public Access skypeConnection
        {
            get { return skype; }
        }
        public byte ProtocolVersion
        {
            get { return protocolVersion; }
        }

        /// <summary>
        /// Read from the client on every call, not from the userName field.
        /// </summary>
        public string skypeUsername
        {
            get { return skype.CurrentUserHandle; }
        }

        /// <summary>
        /// Raw SkypeOnlineStatus enum value; setStatus uses its own 0–6 table, so its codes do not
        /// necessarily match this number.
        /// </summary>
        public int skypeStatus
        {
            get { return (int)skype.CurrentUserStatus; }
        }

        /// <summary>
        /// Null until LoadContactUser runs with protocol version 7.
        /// </summary>
        public string AvartarPath
        {
            get { return AvatarDirectory; }
        }
        /// <summary>
        /// Maps the user's own status to a ContactStatus name; any unlisted value counts as
        /// Offline.
        /// </summary>
        public string getUserStatus()
        {
            switch (skype.CurrentUserStatus)
            {
                case SkypeOnlineStatus.olAway:
                    return ContactStatus.Away.ToString();
                case SkypeOnlineStatus.olDND:
                    return ContactStatus.DoNotDisturb.ToString();

                case SkypeOnlineStatus.olInvisible:
                    return ContactStatus.Invisible.ToString();

                case SkypeOnlineStatus.olNotAvailable:
                    return ContactStatus.NotAvailable.ToString();

                case SkypeOnlineStatus.olOffline:
                    return ContactStatus.Offline.ToString();

                case SkypeOnlineStatus.olOnline:
                    return ContactStatus.Online.ToString();
                case SkypeOnlineStatus.olSkypeMe:
                    return ContactStatus.SkypeMe.ToString();
                default:
                    return ContactStatus.Offline.ToString();
            }
        }
        /// <summary>
        /// Icon key for the user's own status: away, do-not-disturb and not-available share
        /// Skype_Busy, and invisible shows as offline.
        /// </summary>
        public string getUserStatusImageKey()
        {
            switch (skype.CurrentUserStatus)
            {
                case SkypeOnlineStatus.olAway:
                    return "Skype_Busy";
                case SkypeOnlineStatus.olDND:
                    return "Skype_Busy";

                case SkypeOnlineStatus.olInvisible:
                    return "Skype_Offline";

                case SkypeOnlineStatus.olNotAvailable:
                    return "Skype_Busy";

                case SkypeOnlineStatus.olOffline:
                    return "Skype_Offline";

                case SkypeOnlineStatus.olOnline:
                    return "Skype_Online";
                case SkypeOnlineStatus.olSkypeMe:
                    return "Skype_Online";
                default:
                    return "Skype_Offline";
            }
        }

        /// <summary>
        /// Only smsIncoming messages are acted on, and they trigger a check for waiting contact
        /// requests; other types are ignored.
        /// </summary>
        void IMMessageReceived(IMessage imMess)
        {
            SkypeMessageType meType = imMess.Type;
            switch (meType)
            {
                case SkypeMessageType.smsIncoming:
                    DisplayAuthorizedUser();
                    break;
            }
        }
        #region property


        #endregion
        #region function
        /// <summary>
        /// Codes: 0 offline, 1 online, 2 away, 3 not available, 4 do-not-disturb, 5 invisible, 6
        /// SkypeMe; for example, setStatus(4) sets olDND. Any other number writes the current
        /// status back unchanged.
        /// </summary>
        public void setStatus(int skypeStatus)
        {
            SkypeOnlineStatus skonStatus = skype.CurrentUserStatus;
            switch (skypeStatus)
            {
                case 0:
                    skonStatus = SkypeOnlineStatus.olOffline;
                    break;
                case 1:
                    skonStatus = SkypeOnlineStatus.olOnline;
                    break;
                case 2:
                    skonStatus = SkypeOnlineStatus.olAway;
                    break;
                case 3:
                    skonStatus = SkypeOnlineStatus.olNotAvailable;
                    break;
                case 4:
                    skonStatus = SkypeOnlineStatus.olDND;
                    break;
                case 5:
                    skonStatus = SkypeOnlineStatus.olInvisible;
                    break;
                case 6:
                    skonStatus = SkypeOnlineStatus.olSkypeMe;
                    break;
            }
            skype.CurrentUserStatus = skonStatus;
        }
        /// <summary>
        /// Sets the status to online first, then puts the message in the profile's mood text.
        /// </summary>
        public void setAvailableWithMessage(string messWantToShow)
        {
            setStatus(1);
            Profile skonProfile = skype.Profile;
            skonProfile.MoodText = messWantToShow;
        }
        /// <summary>
        /// Same as the method above but with the status set to away.
        /// </summary>
        public void setAwayWithMessage(string messWantToShow)
        {
            setStatus(2);
            Profile skonProfile = skype.Profile;
            skonProfile.MoodText = messWantToShow;
        }

        /// <summary>
        /// Passes index 1 and the image path to the profile's avatar setter.
        /// </summary>
        public void setAvatar(string imagePath)
        {
            skype.Profile.set_AvatarFileName(1, imagePath);
        }

	#region Check Skype Client
        /// <summary>
        /// Timer poll. If the main window class is missing, the client is treated as gone: the
        /// flags are cleared, Logout(true) runs and polling stops. Because isAPIConnect was just
        /// cleared, that Logout sends no offline status.
        /// </summary>
        private void StartCheckSkypeClient(object sender, EventArgs e)
        {
            IntPtr checkExits = Win32API.FindWindowNullWindowCaption("tSkMainForm.UnicodeClass", 0);
            if (checkExits == IntPtr.Zero)
            {
                // Are not login
                isAPIConnect = isUserNotLogin = isLoaded = false;
                Logout(true);
                checkSkypeClient.Stop();
            }
            else
            {
                // Check chat window
                IntPtr hWndSkypeMainWindow = Win32API.FindWindowNullWindowCaption("TskMultiChatForm.UnicodeClass", 0);
                if (hWndSkypeMainWindow == IntPtr.Zero)
                {
                    // Not find chat window => check skype main form
                    if (!Win32API.IsWindowVisible(checkExits))
                    {
                        if (!SilentMode)
                        {
                            IntPtr hSkypeWindowLogin = Win32API.FindWindowNullWindowCaption("TskConfirmForm.UnicodeClass", 0);
                            if (hSkypeWindowLogin == IntPtr.Zero)
                            {
                                if (loadContactIsFinish)
                                {
                                    SilentMode = true;
                                    skype.SendCommand("SET SILENT_MODE ON");
                                }
                            }
                        }
                    }
                    else
                    {
                        if (!loadContactIsFinish)
                        {
                        }
                    }
                }
            }

        }

        /// <summary>
        /// True when the main window exists and is visible, or when any chat window exists, visible
        /// or not.
        /// </summary>
        public bool CheckSkypeWindow()
        {
            IntPtr checkExits = Win32API.FindWindowNullWindowCaption("tSkMainForm.UnicodeClass", 0);
            if (checkExits != IntPtr.Zero)
            {
                if (Win32API.IsWindowVisible(checkExits))
                {
                    return true;
                }
            }
            
            checkExits = Win32API.FindWindowNullWindowCaption("TskMultiChatForm.UnicodeClass", 0);
            if (checkExits != IntPtr.Zero)
            {

                return true;
            }
            return false;
        }

        public bool CheckSkypeChatWindow()
        {
            IntPtr checkExits = Win32API.FindWindowNullWindowCaption("TskMultiChatForm.UnicodeClass", 0);
            if (checkExits != IntPtr.Zero)
            {

                return true;
            }
            return false;
        }

        /// <summary>
        /// Sends WM_CLOSE to one chat window at a time with a 100 ms pause, blocking the caller;
        /// the loop ends only once no chat window is found.
        /// </summary>
        public void CloseSkypeChatWindow()
        {
            while (this.CheckSkypeChatWindow())
            {
                IntPtr window = Win32API.FindWindowNullWindowCaption("TskMultiChatForm.UnicodeClass", 0);
                Win32API.SendMessage(window, (uint)Win32API.Message.WM_CLOSE, 0, 0);
                Thread.Sleep(100);
            }
        }

        /// <summary>
        /// Closes the Skype main window by asking each Skype process to close its main window.
        /// </summary>
        public void CloseSkypeMainWindow()
        {
            this.HideSkypeForm();
        }

        /// <summary>
        /// Block thread until skype client shows main form
        /// </summary>
        /// <returns>Return isUserNotLogin</returns>
        public bool WaitForSkypeClientLoginIn()
        {
            // DoEvents pumps the message queue so the API event handlers can run and set the flags
            // this loop polls. It waits with no limit until the API is attached and loaded, or
            // until the user is reported as not logged in.
            while (true)
            {
                Application.DoEvents();
                Thread.Sleep(100);
                if (isLoaded && isAPIConnect)
                {
                    break;
                }
                if (this.isUserNotLogin)
                {
                    break;
                }
            }
            if (isUserNotLogin)
            {
                // Did not Login => turn to login mode
                int count = 0;
                // Second phase, at most 50 rounds of 100 ms; it ends early when an
                // apiAttachAvailable clears isUserNotLogin and sets isAPIConnect.
                while (true)
                {
                    Application.DoEvents();
                    Thread.Sleep(100);
                    count++;
                    if (!isUserNotLogin && isAPIConnect)
                    {
                        break;
                    }
                    if (count == 50) // 5 seconds
                    {
                        break;
                    }
                }
            }
            return isUserNotLogin;
        }
        #endregion


        /// <summary>
        /// Order matters: connect, wait for the attach flags, pause 3 s while pumping messages,
        /// then start polling the client windows.
        /// </summary>
        public void StartSkypeClient()
        {
            
            skype.Connect();
            WaitForSkypeClientLoginIn();
            System.Threading.Thread.Sleep(3000);
            Application.DoEvents();
            checkSkypeClient.Start(); // check client
        }


        #region Login
        /// <summary>
        /// EnumChildWindows-style callback: it looks for a button under the given child and returns
        /// true, which keeps the enumeration going, until one is found.
        /// </summary>
        private bool Skype_Confirm(IntPtr hWnd, IntPtr lParam)
        {
            hWndSendButton = Win32API.FindWindowEx(hWnd, IntPtr.Zero, "TTntButton.UnicodeClass", IntPtr.Zero);
            if (hWndSendButton != IntPtr.Zero)
            {

            }
            if (hWndSendButton == IntPtr.Zero)
                return true;
            else
                return false;
        }
        /// <summary>
        /// Called for each child of the foreground window. It types the password into an edit box
        /// and the user name into a combo box, then enables and clicks the button. It returns
        /// false, which stops the enumeration, only when all three controls were found under the
        /// same child.
        /// </summary>
        public bool Skype_HandleEnumChild(IntPtr hWnd, IntPtr lParam)
        {

            hWndEditLogin = Win32API.FindWindowEx(hWnd, IntPtr.Zero, "TTntEdit.UnicodeClass", IntPtr.Zero);
            if (hWndEditLogin != IntPtr.Zero)
            {
                Win32API.SendMessage(hWndEditLogin, Win32API.WM_SETTEXT, 0, passWord);
            }

            hWndEdit = Win32API.FindWindowEx(hWnd, IntPtr.Zero, "TTntComboBox.UnicodeClass", IntPtr.Zero);
            if (hWndEdit != IntPtr.Zero)
            {
                Win32API.SendMessage(hWndEdit, Win32API.WM_SETTEXT, 0, userName);
            }


            hWndSendButton = Win32API.FindWindowEx(hWnd, IntPtr.Zero, "TTntButton.UnicodeClass", IntPtr.Zero);
            if (hWndSendButton != IntPtr.Zero)
            {
                Win32API.EnableWindow(hWndSendButton, true);
                ClickButton(hWndSendButton);
            }


            if (hWndEditLogin == IntPtr.Zero || hWndEdit == IntPtr.Zero || hWndSendButton == IntPtr.Zero)
                return true;
            else
                return false;
        }


        /// <summary>
        /// Sends a press and a release to make the button act as if clicked, then sets its pushed
        /// state.
        /// </summary>
        private void ClickButton(IntPtr ButtonHandle)
        {
            Win32API.SendMessage(ButtonHandle, 0x0201, 0, IntPtr.Zero); // WM_LBUTTONDOWN
            Win32API.SendMessage(ButtonHandle, 0x0202, 0, IntPtr.Zero); // WM_LBUTTONUP
            Win32API.SendMessage(ButtonHandle, 0x00F3, 1, IntPtr.Zero); // BM_SETSTATE
        }
        /// <summary>
        /// Polls the foreground window every 100 ms with no limit. It returns true as soon as
        /// isLoaded or isAPIConnect is set. The first time a window title contains "Skype", it
        /// fills the login form through Skype_HandleEnumChild. The next time, it clicks a standard
        /// Button child and returns false.
        /// </summary>
        public bool HookValue()
        {
            bool check = false;
            while(true)
            {
                if (isLoaded || isAPIConnect)
                {
                    return true;
                }
                hWndForegroundWindow = Win32API.GetForegroundWindow();

                StringBuilder sbTitle = new StringBuilder(256);
                Win32API.GetWindowText(hWndForegroundWindow, sbTitle, 256);
                if (sbTitle.ToString().Contains("Skype"))
                {
                    if (check)
                    {
                        hWndSendButton = Win32API.FindWindowEx(hWndForegroundWindow, IntPtr.Zero, "Button", IntPtr.Zero);
                        if (hWndSendButton != IntPtr.Zero)
                        {
                            ClickButton(hWndSendButton);
                        }
                        return false;
                    }
                    check = true;

                    Win32API.Win32Callback isSkypeFormRun = new Win32API.Win32Callback(this.Skype_HandleEnumChild);
                    // When EnumChildWindows returns true, the Skype form is hidden right after
                    // being filled.
                    if (Win32API.EnumChildWindows(hWndForegroundWindow, isSkypeFormRun, ref hWndForegroundWindow))
                    {
                        HideSkypeForm();
                    }
                }
                Application.DoEvents();
                Thread.Sleep(100);
            }
        }

       
        
        /// <summary>
        /// The credentials must be stored before HookValue, because its enumeration callback reads
        /// these fields.
        /// </summary>
        public bool SignIn(string _userName, string _passWord)
        {
            userName = _userName;
            passWord = _passWord;
            return HookValue();
        }
        #endregion

        /// <summary>
        /// Every process named Skype is looked up again by its id and asked to close its main
        /// window; the processes keep running.
        /// </summary>
        private void HideSkypeForm()
        {
            Process[] skypeProcesses = Process.GetProcessesByName("Skype");
            for (int i = 0; i < skypeProcesses.Length; i++)
            {
                Process.GetProcessById(skypeProcesses[i].Id).CloseMainWindow();
            }
        }
        #region //Logout When Close Client
        /// <summary>
        /// Only a logged-in session marks the account disconnected and tells the main form. The
        /// flags and timer are reset in every case.
        /// </summary>
        public void Logout(bool disposedSkype)
        {
            if (isLogin)
            {
                // Falls back to the client's handle when no user name was stored or reported.
                if (userName == "" || userName == null || userName == String.Empty)
                {
                    userName = skype.CurrentUserHandle;
                }
                Program.account[userName, Service.Skype].ConnectionState = ConnectionState.Disconnected;
                frmMain.ServiceOnClose(Service.Skype, userName);
            }
            // DisplayMissedMessage skips messages older than this time, so it limits what the next
            // login shows as missed.
            Program.account.ClosedTime = DateTime.Now;
            isLogin = false;
            isConnect = false;
            loadContactIsFinish = false;
            // The offline status is sent only when the caller asks for it and the API is still
            // attached.
            if (isAPIConnect && disposedSkype)
            {
                setStatus(0);
            }

            checkSkypeClient.Stop();
        }
        #endregion


        /// <summary>
        /// Kills every process with that name and returns true if at least one matched.
        /// </summary>
        private bool KillProcess(string processName)
        {
            bool check = false;
            Process[] myProcesses = Process.GetProcessesByName(processName);
            for (int i = 0; i < myProcesses.Length; i++)
            {
                Process.GetProcessById(myProcesses[i].Id).Kill();
                check = true;
            }
            return check;
        }

        #region "Remove Skype Tab "

        /// <summary>
        /// Removes every conversation tab whose name contains the handle, so a handle that is a
        /// substring of another also matches that one.
        /// </summary>
        private void RemoveTab(string userName)  // remove Skype Tab
        {

            // Tabs are collected first and removed afterwards, so the collection is not changed
            // while it is being enumerated.
            List<FarsiLibrary.Win.FATabStripItem> itemsToRemove = new List<FarsiLibrary.Win.FATabStripItem>();
            foreach (FarsiLibrary.Win.FATabStripItem item in ((frmMain.formConversation).tabConversation.Items))
            {
                if (item.Name.Contains(userName))
                {
                    itemsToRemove.Add(item);
                }
            }
            foreach (FarsiLibrary.Win.FATabStripItem item in itemsToRemove)
            {
                (frmMain.formConversation).tabConversation.Items.Remove(item);
            }

        }
        #endregion

        #region "Skype Event Handles"
        /// <summary>
        /// Connection events: conLoggedIn reloads contacts only when the user status handler has
        /// set isConnect. An uninitialized attachment clears every flag and closes every Skype
        /// account in the store.
        /// </summary>
        void IncomeConnection(SkypeConnectionStatus conStatus)
        {


            switch (conStatus)
            {
                case SkypeConnectionStatus.conUnknown:
                    MessageBox.Show("Unknown or invalid value");
                    break;
                case SkypeConnectionStatus.conLoggedIn:
                    if (isConnect)
                    {

                        LoadContactUser(frmMain.tvContacts);
                        isConnect = false;

                    }
                    break;
                case SkypeConnectionStatus.conAttachingUninitialized:
                    isAPIConnect = false;
                    isLogin = false;
                    isLoaded = false;
                    isConnect = false;
                    isUserNotLogin = false;
                    for (int i = 0; i < (Program.account.AccountSkype).Count; i++)
                    {
                        (Program.account.AccountSkype)[i].ConnectionState = ConnectionState.Disconnected;
                        frmMain.ServiceOnClose(Service.Skype, (Program.account.AccountSkype)[i].UserID);
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// API attachment events drive isAPIConnect and isUserNotLogin, which
        /// WaitForSkypeClientLoginIn and HookValue poll.
        /// </summary>
        void APIStatusChange(SkypeAPIAttachmentStatus apiStatus)
        {
            switch (apiStatus)
            {
                case SkypeAPIAttachmentStatus.apiAttachUnknown:
                    MessageBox.Show("Unknown or invalid value");
                    break;
                case SkypeAPIAttachmentStatus.apiAttachSuccess:
                    isAPIConnect = true;
                    break;
                case SkypeAPIAttachmentStatus.apiAttachPendingAuthorization:
                    break;
                case SkypeAPIAttachmentStatus.apiAttachRefused:
                    // If the user refused the attachment, the login alert is hidden and the
                    // refusal explained, but only when a Skype account is being opened for chat.
                    isUserNotLogin = false;
                    if (frmMain.chattingSkypeAccount != null)
                    {
                        frmMain.frmLoginAlert.Visible = false;
                        frmMain.frmLoginAlert.tmConnecting.Stop();
                        OMMessageBox showMessage = new OMMessageBox();
                        showMessage.Show(Program.Language["YouDoNotAllowOMAttachToSkype"], Program.Language["OMNotification"], MessageBoxButtons.OK);
                    }
                    break;
                case SkypeAPIAttachmentStatus.apiAttachNotAvailable:
                    isAPIConnect = false;
                    isUserNotLogin = true;
                    break;
                // When the API becomes available again while logged in, the status is set back to
                // online.
                case SkypeAPIAttachmentStatus.apiAttachAvailable:
                    isUserNotLogin = false;
                    isAPIConnect = true;
                    if (isLogin)
                    {
                        isUserNotLogin = false;
                        setStatus(1);
                    }
                    break;
                default:
                    break;
            }
        }
        #endregion

        #region "Skype Support Function"
        /// <summary>
        /// Checks in order: blocked first, then pending authorization for any handle except
        /// "echo123", then online status; any unlisted status is Offline.
        /// </summary>
        public ContactStatus getFriendStatus(User userFriend)
        {
            if (userFriend.Blocked) return ContactStatus.Block;
            if (userFriend.BuddyStatus == SkypeBuddyStatus.bsPendingAuthorization)
                if (userFriend.Handle != "echo123") return ContactStatus.Pending;
            switch (userFriend.OnlineStatus)
            {
                case SkypeOnlineStatus.olAway:
                    return ContactStatus.Away;

                case SkypeOnlineStatus.olDND:
                    return ContactStatus.DoNotDisturb;

                case SkypeOnlineStatus.olInvisible:
                    return ContactStatus.Invisible;

                case SkypeOnlineStatus.olNotAvailable:
                    return ContactStatus.NotAvailable;

                case SkypeOnlineStatus.olOffline:
                    return ContactStatus.Offline;

                case SkypeOnlineStatus.olOnline:
                    return ContactStatus.Online;
                case SkypeOnlineStatus.olSkypeMe:
                    return ContactStatus.SkypeMe;
            }
            return ContactStatus.Offline;
        }
        /// <summary>
        /// Same order as getFriendStatus: blocked contacts get their own key, and pending ones show
        /// the offline icon.
        /// </summary>
        public string getFriendStatusImage(User userFriend)
        {
            if (userFriend.Blocked) return "Skype_Block";
            if (userFriend.BuddyStatus == SkypeBuddyStatus.bsPendingAuthorization)
                if (userFriend.Handle != "echo123") return "Skype_Offline";
            switch (userFriend.OnlineStatus)
            {
                case SkypeOnlineStatus.olAway:
                    return "Skype_Busy";

                case SkypeOnlineStatus.olDND:
                    return "Skype_Busy";

                case SkypeOnlineStatus.olInvisible:
                    return "Skype_Offline";

                case SkypeOnlineStatus.olNotAvailable:
                    return "Skype_Busy";

                case SkypeOnlineStatus.olOffline:
                    return "Skype_Offline";

                case SkypeOnlineStatus.olOnline:
                    return "Skype_Online";
                case SkypeOnlineStatus.olSkypeMe:
                    return "Skype_Online";
            }
            return "Skype_Offline";
        }
        /// <summary>
        /// Rebuilds this account's contacts from the client's friend list, then redraws the tree.
        /// Any exception is shown in a message box, and contacts stored before it stay in place.
        /// </summary>
        public void LoadContactUser(TreeView tvContacts)
        {
            try
            {
                if (!isLogin)
                {
                    // if not login -> break
                    return;
                }
                // The reply arrives asynchronously in ResultDebug and updates userName.
                skype.SendCommand("GET CURRENTUSERHANDLE");

                // Avatars are only handled with protocol version 7, which is also the only case
                // where AvatarDirectory is set.
                if (protocolVersion == 7)
                {
                    AvatarDirectory = Program.PathApp + "\\Image\\SkypeAvatar";
                    if (!Directory.Exists(AvatarDirectory))
                    {
                        Directory.CreateDirectory(AvatarDirectory);
                    }
                }

                UserCollection friendCollection = skype.GetFriendList();

                foreach (User user in friendCollection)
                {
                    #region info
                    string Firstname = user.DisplayName.Trim();
                    string Lastname = user.FullName.Trim();
                    string info = user.MoodText.Trim();

                    if (String.IsNullOrEmpty(Firstname)) Firstname = "";
                    if (String.IsNullOrEmpty(Lastname)) Lastname = "";
                    if (String.IsNullOrEmpty(info)) info = "";
                    #endregion
                    // Trace: display name "", full name "Bob Lee" and mood "hi" give the screen
                    // name "Bob Lee - ( hi )".
                    SkypeInfoItem sinfo = new SkypeInfoItem(user.Handle, ref Firstname, ref Lastname);
                    Firstname = sinfo.Description;
                    if (info.Length != 0)
                    {
                        Firstname = Firstname + " - ( " + info + " )";
                    }




                    #region create contact
                    // Each contact starts in the "Others" group with the default avatar and the
                    // status and icon from the lookups below.
                    ContactInfo newContactAdd = new ContactInfo(Program.account[skypeUsername, Service.Skype], user.Handle, "", Firstname, user.DisplayName, "", "", "Others", user);
                    newContactAdd.Status = getFriendStatus(user);
                    newContactAdd.Tag = getFriendStatusImage(user);
                    newContactAdd.OnServer = true;
                    newContactAdd.Avatar = GARVAVIK.Properties.Resources.noavatar;
                    // An existing entry for this handle and account is replaced, so a reload
                    // refreshes it instead of adding a duplicate.
                    if (Program.contact.Contains(user.Handle, Program.account[skypeUsername, Service.Skype]))
                    {
                        Program.contact[user.Handle, Program.account[skypeUsername, Service.Skype]] = newContactAdd;
                    }
                    else
                    {
                        Program.contact.Add(newContactAdd);
                    }
                    #endregion
                    if (protocolVersion == 7)
                    {
                        // A missing picture is requested from the client, and the AVATAR reply in
                        // ResultDebug loads it later; an existing file is loaded right away.
                        if (!File.Exists(AvatarDirectory + "\\" + newContactAdd.UserID + ".png"))
                        {
                            skype.SendCommand("GET USER " + newContactAdd.UserID + " AVATAR 1 " + AvatarDirectory + "\\" + newContactAdd.UserID + ".png");
                        }
                        else
                        {
                            newContactAdd.Avatar = Image.FromStream(new MemoryStream(File.ReadAllBytes(AvatarDirectory + "\\" + newContactAdd.UserID + ".png")));
                        }
                    }



                } // End for
                Application.DoEvents();
                // CreatTreeNode sets loadContactIsFinish, so whether this is the first load is
                // read before it.
                bool firstLoad = !loadContactIsFinish;
                frmMain.CreatTreeNode(0, Program.account[skype.CurrentUserHandle, Service.Skype]);
                // Missed messages and contact requests are shown on the first load only.
                if (firstLoad)
                {
                    DisplayMissedMessage();
                    DisplayAuthorizedUser();
                }
                // The account is marked connected only after the tree has been built.
                Program.account[skypeUsername, Service.Skype].ConnectionState = ConnectionState.Connected;
            }
            catch (Exception ex)
            {
                // The error text is tagged so the message box shows it came from the contact load.
                MessageBox.Show(ex.Message + " Skype Service on load contact");
            }




        }

        /// <summary>
        /// Removes the contact by setting its buddy status to deleted.
        /// </summary>
        public void RemoveContact(string contactName)
        {
            User user = skype.GetUser(contactName);
            user.BuddyStatus = SkypeBuddyStatus.bsDeletedFriend;
        }

        public void BlockContact(string contactName)
        {
            User user = skype.GetUser(contactName);
            user.IsBlocked = true;
        }

        /// <summary>
        /// Unblocking also authorizes the user.
        /// </summary>
        public void UnBlockContact(string contactName)
        {
            User user = skype.GetUser(contactName);
            user.IsBlocked = false;
            user.IsAuthorized = true;
        }

        /// <summary>
        /// Returns the text for the tree node in the same " - ( mood )" form that LoadContactUser
        /// builds.
        /// </summary>
        public string Rename(string contactName, string newName)
        {
            User user = skype.GetUser(contactName);
            user.DisplayName = newName;
            if (user.MoodText != "")
            {
                return newName + " - ( " + user.MoodText + " )";
            }
            return newName;
        }

        /// <summary>
        /// Own status changes: offline marks the first Skype account disconnected. Online reloads
        /// contacts and sets isConnect, so the next conLoggedIn reloads them once more.
        /// </summary>
        void UserStatusChange(SkypeOnlineStatus userStatus)
        {
            if (!isLogin)
            {
                // if not Login -> break
                return;
            }
            switch (userStatus)
            {
                case SkypeOnlineStatus.olOffline:
                    Program.account.AccountSkype[0].ConnectionState = ConnectionState.Disconnected;
                    break;

                case SkypeOnlineStatus.olOnline:
                    if (isLogin)
                    {

                        LoadContactUser(frmMain.tvContacts);

                    }   // not check with isconnecte
                    isConnect = true;
                    break;

            }
        }
        private void UpdateNewMoodText(string userHandle, string strUpdate)
        {
            string patch = "";
            switch (this.frmMain.SortType)
            {
                case (int)SortType.Service:
                    patch = "Skype";
                    break;
                case (int)SortType.Status:
                    patch = Program.contact[userHandle, Program.account[skypeUsername, Service.Skype]].Status.ToString();
                    if (patch.Contains("Offline") || patch.Contains("Pending") || patch.Contains("Block"))
                    {
                        patch = "Offline";
                    }
                    else
                    {
                        patch = "Online";
                    }
                    break;
                case (int)SortType.Group:
                    patch = Program.contact[userHandle, Program.account[skypeUsername, Service.Skype]].Group;
                    break;
                // With no known sort type, the node is looked up at the top level of the tree.
                default:
                    {
                        if (this.frmMain.tvContacts.Nodes[userHandle + "@" + skypeUsername + ".Skype"] != null)
                        {
                            this.frmMain.tvContacts.Nodes[userHandle + "@" + skypeUsername + ".Skype"].Text = strUpdate;
                        }
                    }
                    return;
            }
            if (this.frmMain.tvContacts.Nodes[patch].Nodes[userHandle + "@" + skypeUsername + ".Skype"] != null)
            {
                this.frmMain.tvContacts.Nodes[patch].Nodes[userHandle + "@" + skypeUsername + ".Skype"].Text = strUpdate;
            }

        }
        /// <summary>
        /// Walks the missed-message indices from Count down to 1, skipping messages older than the
        /// last logout and the user's own. Each conversation tab is keyed by the user's handle
        /// followed by the sender's handle.
        /// </summary>
        public void DisplayMissedMessage()
        {
            ChatMessageCollection messCollection = skype.GetMissedChatMessageList();
            if (messCollection.Count > 0)
            {
                for (int i = messCollection.Count; i > 0; i--)
                {
                    if (DateTime.Compare(messCollection[i].Timestamp, Program.account.ClosedTime) < 0)
                    {
                        continue;
                    }

                    if (messCollection[i].MessageFrom.Handle == skype.CurrentUserHandle)
                    {
                        continue;
                    }
                    // A closed tab kept in tabItemCollection is moved back into the tab strip
                    // before the message is shown in it.
                    if (frmMain.formConversation.tabItemCollection.Items.ContainsKey(skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle)
                        && !frmMain.formConversation.tabConversation.Items.ContainsKey(skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle))
                    {
                        #region show tab if in tabItemCollection
                        frmMain.formConversation.tabConversation.Items.Add(frmMain.formConversation.tabItemCollection.Items[skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle]);
                        frmMain.formConversation.tabItemCollection.Items.RemoveByKey(skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle);
                        ((TabPageSkype)frmMain.formConversation.tabConversation.Items[skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle]).incomingMessage(messCollection[i]);
                        #endregion
                    }
                    else if (!frmMain.formConversation.tabItemCollection.Items.ContainsKey(skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle) &&
                        frmMain.formConversation.tabConversation.Items.ContainsKey(skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle))
                    {
                        #region Display message on current tab
                        ((TabPageSkype)frmMain.formConversation.tabConversation.Items[skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle]).incomingMessage(messCollection[i]);
                        #endregion
                    }
                    else
                    {
                        #region If dont have tab, create new tabcontrol
                        string Firstname = messCollection[i].MessageFrom.DisplayName;
                        string Lastname = messCollection[i].MessageFrom.FullName;

                        // The tab title uses the display name, else the full name, else the
                        // handle.
                        SkypeInfoItem sinfo = new SkypeInfoItem(messCollection[i].MessageFrom.Handle, ref Firstname, ref Lastname);

                        // A new tab is created and selected when the sender has neither an open
                        // nor a closed tab.
                        TabPageSkype tpConversation = new TabPageSkype(sinfo.Description, messCollection[i].MessageFrom.Handle, this.skype, this);
                        tpConversation.Name = skype.CurrentUserHandle + messCollection[i].MessageFrom.Handle;
                        frmMain.formConversation.tabConversation.Items.Add(tpConversation);
                        frmMain.formConversation.tabConversation.SelectedItem = tpConversation;

                        tpConversation.incomingMessage(messCollection[i]);
                        #endregion
                    }
                }
            }
        }

        /// <summary>
        /// A message that comes in is shown like a missed one: in its open tab, in its closed tab
        /// brought back, or in a new tab.
        /// </summary>
        void OutComeMessage(ChatMessage mesSend)
        {
            // Only received messages are shown; the whole missed list is walked again instead of
            // just this message.
            if (mesSend.Status == SkypeChatMessageStatus.smsMessageStatusReceived)
            {
                DisplayMissedMessage();
            }
        }

        /// <summary>
        /// Opens one FrmAddRequest window for each user waiting for authorization; it runs on the
        /// first contact load and on each incoming smsIncoming message.
        /// </summary>
        public void DisplayAuthorizedUser()
        {
            UserCollection contactRequest = skype.GetUsersWaitingForAuthorization();
            if (contactRequest.Count > 0)
            {
                foreach (User requestAuthorized in contactRequest)
                {
                    FrmAddRequest showContactRequest = new FrmAddRequest(requestAuthorized, skype.CurrentUserHandle);
                    showContactRequest.Show();
                }
            }
        }
        #endregion
        #endregion
        #endregion
    }

    /// <summary>
    /// The name a Skype user is shown under: the display name, else the full name, else the
    /// handle.
    /// </summary>
    public class SkypeInfoItem
    {
        private string description;

        /// <summary>
        /// The ref parameters are only read. For example, display name "" and full name "Bob" give
        /// "Bob", and if both are empty the handle is used.
        /// </summary>
        public SkypeInfoItem(string handle, ref string displayName, ref string fullName)
        {
            if (!String.IsNullOrEmpty(displayName)) description = displayName;
            else if (!String.IsNullOrEmpty(fullName)) description = fullName;
            else description = handle;
        }

        public string Description
        {
            get { return description; }
        }
    }
}
