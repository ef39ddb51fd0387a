/*
 * Declares part of the main window class: the menu, status and contact-list controls, references
 * to secondary forms, per-service tables, and Win32 imports for reading and changing window styles
 * and showing or hiding scroll bars. Most control fields are private, while the contact tree,
 * avatar, user label, status menu and several service menu items are public so code outside the
 * form can reach them. Shared state sits in public fields: five Hashtables, a single ServiceSkype
 * object and a POP3EMail table. Dispose releases the form's component container before the base
 * form cleans up.
 */
using System;
using System.Collections;
using System.Resources;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Formatters.Soap;
using System.Windows.Forms;
using System.Xml.Serialization;
namespace GARVAVIK
{
    public partial class FrmMain : Form
    {
        /// <summary>
        /// Returns the 32-bit value stored at Index for the window; with GWL_STYLE it yields the
        /// current style bits, which a caller can change and write back with SetWindowLong.
        /// </summary>
        [DllImport("User32", CharSet=CharSet.Auto)]
        private static extern int GetWindowLong(IntPtr hWnd, int Index);
        /// <summary>
        /// Writes Value at Index and returns the previous value, so a read-modify-write changes one
        /// bit and keeps the rest: a style of 0x0037 ORed with TVS_NOTOOLTIPS (128) becomes 0x00B7.
        /// </summary>
        [DllImport("User32", CharSet=CharSet.Auto)]
        private static extern int SetWindowLong(IntPtr hWnd, int Index, int Value);
        /// <summary>
        /// Shows or hides the scroll bar chosen by wBar on the given window; returns false if the
        /// call fails.
        /// </summary>
        [DllImport("User32.dll")]
        private static extern bool ShowScrollBar(IntPtr hWnd, int wBar, bool bShow);
        /// <summary>
        /// Index that makes GetWindowLong and SetWindowLong address the window style rather than
        /// other window data.
        /// </summary>
        private const int GWL_STYLE = -16;
        private const int TV_FIRST = 0x1100;
        /// <summary>
        /// Tree-view message equal to TV_FIRST + 25; sent to a tree view, it returns the handle of
        /// that tree view's tooltip control.
        /// </summary>
        private const int TVM_GETTOOLTIPS = 0x1119;
        /// <summary>
        /// Tree-view style bit 0x80; while it is set, the tree view shows no tooltips for node
        /// labels that are cut off.
        /// </summary>
        private const int TVS_NOTOOLTIPS = 128;
        private MenuStrip msMain;
        private ToolStripMenuItem miFile;
        private ToolStripMenuItem miAccountManager;
        private ToolStripMenuItem miAllSignIn;
        private ToolStripMenuItem miAllSignOff;
        public ToolStripMenuItem miMyProfile;
        private ToolStripMenuItem miStatus;
        private ToolStripMenuItem miPreference;
        private ToolStripMenuItem miLanguage;
        private ToolStripMenuItem miExit;
        private ToolStripMenuItem miView;
        private ToolStripMenuItem miAddGroup;
        private ToolStripMenuItem miAddContact;
        private ToolStripSeparator sepView1;
        private ToolStripSeparator sepView3;
        private ToolStripMenuItem miSort;
        private ToolStripMenuItem miByService;
        private ToolStripMenuItem miByStatus;
        private ToolStripMenuItem miByGroup;
        private ToolStripMenuItem miByName;
        private ToolStripMenuItem miAvailable;
        private ToolStripMenuItem miAvailableWithMessage;
        private ToolStripSeparator toolStripSeparator10;
        private ToolStripMenuItem miAwayWithMessage;
        private ToolStripSeparator toolStripSeparator11;
        private ToolStripMenuItem miInvisible;
        private ToolStripSeparator toolStripSeparator12;
        private ToolStripMenuItem miHelp;
        private ToolStripMenuItem miHelpInfo;
        private ToolStripSeparator toolStripSeparator9;
        private ToolStripMenuItem miAboutUs;
        public PictureBox pbAvatar;
        public Label lbUser;
        private PictureBox pbYahoo;
        private PictureBox pbSkype;
        private PictureBox pbICQ;
        private PictureBox pbGTalk;
        private PictureBox pbAIM;
        private Button btStatus;
        private Button btAddAContact;
        private Button btMail;
        public ContextMenuStrip cmStatus;
        private ToolStripMenuItem miStatusAvailable;
        private ToolStripMenuItem miStatusAvailableWithMessage;
        private ToolStripSeparator toolStripSeparator13;
        private ToolStripMenuItem miStatusAway;
        private ToolStripMenuItem miStatusAwayWithMessage;
        private ToolStripSeparator toolStripSeparator14;
        private ToolStripMenuItem miStatusInvisible;
        private ToolStripSeparator toolStripSeparator15;
        public ToolStripMenuItem miStatusYahoo;
        private ToolStripMenuItem miStatusMSN;
        private ToolStripMenuItem miStatusGTalk;
        private ToolStripMenuItem miStatusICQ;
        private ToolStripMenuItem miStatusAIM;
        private ToolStripMenuItem miStatusSkype;
        public ImageList ilContact;
        private PictureBox pbMSN;
        public TreeView tvContacts;
        private ToolStripMenuItem testToolStripMenuItem;
        public ContextMenuStrip cmContact;
        private ToolStripMenuItem miSendMessage;
        private ToolStripSeparator toolStripSeparator19;
        private ToolStripMenuItem miViewProfile;
        private ToolStripSeparator toolStripSeparator18;
        private ToolStripMenuItem miRename;
        private ToolStripSeparator toolStripSeparator17;
        private ToolStripMenuItem miBock;
        private ToolStripSeparator toolStripSeparator16;
        private ToolStripMenuItem miRemove;
        private ToolStripMenuItem mniBusy;
        private ToolStripMenuItem mniBRB;
        private ToolStripMenuItem mniNAH;
        private ToolStripMenuItem mniSteppedOut;
        private ToolStripMenuItem mniOTL;
        private ToolStripMenuItem mniCustom;
        public ToolStripMenuItem miYahoo;
        public ToolStripMenuItem miMSN;
        public ToolStripMenuItem miGTalk;
        public ToolStripMenuItem miICQ;
        public ToolStripMenuItem miAIM;
        public ToolStripMenuItem miSkype;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem miAway;
        private ToolStripMenuItem miDefaultLanguage;
        private Label lbStatus;
        private Button btHori;
        private GroupBox gbContact;
        private ToolStripMenuItem miViewLog;
        private ToolStripMenuItem miRequestICQ;
        private GroupBox groupBox1;
        public Button btUser;
        private ToolTip ttStatus;
        private NotifyIcon OMSystemTray;
        private PictureBox pbUserStatus;
        public FrmAccountManager formAccountManager;
        public FrmConversation formConversation;
        public ToolStripMenuItem miShowOfflineContacts;
        public FrmSettingPreference formSettingPreference;
        public FrmLoginAlert frmLoginAlert;
        private FrmProfile formProfile;
        /// <summary>
        /// Public tables, one per service by name; a Hashtable accepts any key and value type, so
        /// code reading entries must cast them.
        /// </summary>
        public Hashtable chattingGTalkAccount;
        public Hashtable chattingYahooAccount;
        public Hashtable chattingMSNAccount;
        public Hashtable chattingAIMAccount;
        public Hashtable chattingICQAccount;
        /// <summary>
        /// Unlike the other services this is one object rather than a table, so only one such
        /// account can be held at a time.
        /// </summary>
        public ServiceSkype chattingSkypeAccount;
        public Hashtable POP3EMail;
        public TreeView tvTempContact;
        /// <summary>
        /// Standard dispose pattern: managed components are released only when disposing is true,
        /// because during finalization they may already have been collected.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The null check avoids calling Dispose on a container that was never created.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Runs in every case so the base Form still releases its window handle and child
            // controls.
            base.Dispose(disposing);
        }
    }
}
