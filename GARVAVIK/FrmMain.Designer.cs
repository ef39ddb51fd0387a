namespace GARVAVIK
{
    partial class FrmMain
    {
        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmMain));
            this.msMain = new System.Windows.Forms.MenuStrip();
            this.miFile = new System.Windows.Forms.ToolStripMenuItem();
            this.miAccountManager = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.miAllSignIn = new System.Windows.Forms.ToolStripMenuItem();
            this.miAllSignOff = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.miStatus = new System.Windows.Forms.ToolStripMenuItem();
            this.miAvailable = new System.Windows.Forms.ToolStripMenuItem();
            this.miAvailableWithMessage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.miAway = new System.Windows.Forms.ToolStripMenuItem();
            this.miAwayWithMessage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            this.miInvisible = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
            this.miViewLog = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.miMyProfile = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.miPreference = new System.Windows.Forms.ToolStripMenuItem();
            this.miLanguage = new System.Windows.Forms.ToolStripMenuItem();
            this.miDefaultLanguage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.miExit = new System.Windows.Forms.ToolStripMenuItem();
            this.miView = new System.Windows.Forms.ToolStripMenuItem();
            this.miAddGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.miAddContact = new System.Windows.Forms.ToolStripMenuItem();
            this.sepView1 = new System.Windows.Forms.ToolStripSeparator();
            this.miShowOfflineContacts = new System.Windows.Forms.ToolStripMenuItem();
            this.sepView3 = new System.Windows.Forms.ToolStripSeparator();
            this.miSort = new System.Windows.Forms.ToolStripMenuItem();
            this.miByService = new System.Windows.Forms.ToolStripMenuItem();
            this.miByStatus = new System.Windows.Forms.ToolStripMenuItem();
            this.miByGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.miByName = new System.Windows.Forms.ToolStripMenuItem();
            this.miHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.miHelpInfo = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.miAboutUs = new System.Windows.Forms.ToolStripMenuItem();
            this.testToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miYahoo = new System.Windows.Forms.ToolStripMenuItem();
            this.mniBusy = new System.Windows.Forms.ToolStripMenuItem();
            this.mniBRB = new System.Windows.Forms.ToolStripMenuItem();
            this.mniNAH = new System.Windows.Forms.ToolStripMenuItem();
            this.mniSteppedOut = new System.Windows.Forms.ToolStripMenuItem();
            this.mniOTL = new System.Windows.Forms.ToolStripMenuItem();
            this.mniCustom = new System.Windows.Forms.ToolStripMenuItem();
            this.miMSN = new System.Windows.Forms.ToolStripMenuItem();
            this.miGTalk = new System.Windows.Forms.ToolStripMenuItem();
            this.miICQ = new System.Windows.Forms.ToolStripMenuItem();
            this.miAIM = new System.Windows.Forms.ToolStripMenuItem();
            this.miSkype = new System.Windows.Forms.ToolStripMenuItem();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.pbAvatar = new System.Windows.Forms.PictureBox();
            this.btUser = new System.Windows.Forms.Button();
            this.lbUser = new System.Windows.Forms.Label();
            this.pbUserStatus = new System.Windows.Forms.PictureBox();
            this.btStatus = new System.Windows.Forms.Button();
            this.lbStatus = new System.Windows.Forms.Label();
            this.pbYahoo = new System.Windows.Forms.PictureBox();
            this.pbMSN = new System.Windows.Forms.PictureBox();
            this.pbSkype = new System.Windows.Forms.PictureBox();
            this.pbICQ = new System.Windows.Forms.PictureBox();
            this.pbAIM = new System.Windows.Forms.PictureBox();
            this.pbGTalk = new System.Windows.Forms.PictureBox();
            this.btHori = new System.Windows.Forms.Button();
            this.tvContacts = new System.Windows.Forms.TreeView();
            this.ilContact = new System.Windows.Forms.ImageList(this.components);
            this.gbContact = new System.Windows.Forms.GroupBox();
            this.btAddAContact = new System.Windows.Forms.Button();
            this.btMail = new System.Windows.Forms.Button();
            this.cmStatus = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.miStatusAvailable = new System.Windows.Forms.ToolStripMenuItem();
            this.miStatusAvailableWithMessage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
            this.miStatusAway = new System.Windows.Forms.ToolStripMenuItem();
            this.miStatusAwayWithMessage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator14 = new System.Windows.Forms.ToolStripSeparator();
            this.miStatusInvisible = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator15 = new System.Windows.Forms.ToolStripSeparator();
            this.miStatusYahoo = new System.Windows.Forms.ToolStripMenuItem();
            this.miStatusMSN = new System.Windows.Forms.ToolStripMenuItem();
            this.miStatusGTalk = new System.Windows.Forms.ToolStripMenuItem();
            this.miStatusICQ = new System.Windows.Forms.ToolStripMenuItem();
            this.miStatusAIM = new System.Windows.Forms.ToolStripMenuItem();
            this.miStatusSkype = new System.Windows.Forms.ToolStripMenuItem();
            this.cmContact = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.miSendMessage = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator19 = new System.Windows.Forms.ToolStripSeparator();
            this.miViewProfile = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator18 = new System.Windows.Forms.ToolStripSeparator();
            this.miRename = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator17 = new System.Windows.Forms.ToolStripSeparator();
            this.miBock = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator16 = new System.Windows.Forms.ToolStripSeparator();
            this.miRemove = new System.Windows.Forms.ToolStripMenuItem();
            this.miRequestICQ = new System.Windows.Forms.ToolStripMenuItem();
            this.ttStatus = new System.Windows.Forms.ToolTip(this.components);
            this.OMSystemTray = new System.Windows.Forms.NotifyIcon(this.components);
            this.msMain.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbAvatar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbUserStatus)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbYahoo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbMSN)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbSkype)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbICQ)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbAIM)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbGTalk)).BeginInit();
            this.cmStatus.SuspendLayout();
            this.cmContact.SuspendLayout();
            this.SuspendLayout();
            // 
            // msMain
            // 
            this.msMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miFile,
            this.miView,
            this.miHelp});
            this.msMain.Location = new System.Drawing.Point(0, 0);
            this.msMain.Name = "msMain";
            this.msMain.Size = new System.Drawing.Size(240, 24);
            this.msMain.TabIndex = 0;
            this.msMain.Text = "msMain";
            // 
            // miFile
            // 
            this.miFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miAccountManager,
            this.toolStripSeparator1,
            this.miAllSignIn,
            this.miAllSignOff,
            this.toolStripSeparator2,
            this.miStatus,
            this.miViewLog,
            this.toolStripSeparator3,
            this.miMyProfile,
            this.toolStripSeparator4,
            this.miPreference,
            this.miLanguage,
            this.toolStripSeparator5,
            this.miExit});
            this.miFile.Name = "miFile";
            this.miFile.Size = new System.Drawing.Size(37, 20);
            this.miFile.Text = "File";
            this.miFile.DropDownOpening += new System.EventHandler(this.miFile_DropDownOpening);
            // 
            // miAccountManager
            // 
            this.miAccountManager.Name = "miAccountManager";
            this.miAccountManager.Size = new System.Drawing.Size(180, 22);
            this.miAccountManager.Text = "Account manager";
            this.miAccountManager.Click += new System.EventHandler(this.miAccountManager_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(177, 6);
            // 
            // miAllSignIn
            // 
            this.miAllSignIn.Name = "miAllSignIn";
            this.miAllSignIn.Size = new System.Drawing.Size(180, 22);
            this.miAllSignIn.Text = "Sign in all";
            this.miAllSignIn.Click += new System.EventHandler(this.miAllSignIn_Click);
            // 
            // miAllSignOff
            // 
            this.miAllSignOff.Name = "miAllSignOff";
            this.miAllSignOff.Size = new System.Drawing.Size(180, 22);
            this.miAllSignOff.Text = "Sign out all";
            this.miAllSignOff.Click += new System.EventHandler(this.miAllSignOff_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(177, 6);
            // 
            // miStatus
            // 
            this.miStatus.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miAvailable,
            this.miAvailableWithMessage,
            this.toolStripSeparator10,
            this.miAway,
            this.miAwayWithMessage,
            this.toolStripSeparator11,
            this.miInvisible,
            this.toolStripSeparator12});
            this.miStatus.Name = "miStatus";
            this.miStatus.Size = new System.Drawing.Size(180, 22);
            this.miStatus.Text = "Status";
            // 
            // miAvailable
            // 
            this.miAvailable.Name = "miAvailable";
            this.miAvailable.Size = new System.Drawing.Size(200, 22);
            this.miAvailable.Text = "Available";
            this.miAvailable.Click += new System.EventHandler(this.miAvailable_Click);
            // 
            // miAvailableWithMessage
            // 
            this.miAvailableWithMessage.Name = "miAvailableWithMessage";
            this.miAvailableWithMessage.Size = new System.Drawing.Size(200, 22);
            this.miAvailableWithMessage.Text = "Available with message";
            this.miAvailableWithMessage.Click += new System.EventHandler(this.miAvailableWithMessange_Click);
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            this.toolStripSeparator10.Size = new System.Drawing.Size(197, 6);
            // 
            // miAway
            // 
            this.miAway.Name = "miAway";
            this.miAway.Size = new System.Drawing.Size(200, 22);
            this.miAway.Text = "Away";
            this.miAway.Click += new System.EventHandler(this.miAway_Click);
            // 
            // miAwayWithMessage
            // 
            this.miAwayWithMessage.Name = "miAwayWithMessage";
            this.miAwayWithMessage.Size = new System.Drawing.Size(200, 22);
            this.miAwayWithMessage.Text = "Away with message";
            this.miAwayWithMessage.Click += new System.EventHandler(this.miAwayWithMessage_Click);
            // 
            // toolStripSeparator11
            // 
            this.toolStripSeparator11.Name = "toolStripSeparator11";
            this.toolStripSeparator11.Size = new System.Drawing.Size(197, 6);
            // 
            // miInvisible
            // 
            this.miInvisible.Name = "miInvisible";
            this.miInvisible.Size = new System.Drawing.Size(200, 22);
            this.miInvisible.Text = "Invisible";
            this.miInvisible.Click += new System.EventHandler(this.miInvisible_Click);
            // 
            // toolStripSeparator12
            // 
            this.toolStripSeparator12.Name = "toolStripSeparator12";
            this.toolStripSeparator12.Size = new System.Drawing.Size(197, 6);
            // 
            // miViewLog
            // 
            this.miViewLog.Name = "miViewLog";
            this.miViewLog.Size = new System.Drawing.Size(180, 22);
            this.miViewLog.Text = "View log";
            this.miViewLog.Click += new System.EventHandler(this.miViewLog_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(177, 6);
            // 
            // miMyProfile
            // 
            this.miMyProfile.Name = "miMyProfile";
            this.miMyProfile.Size = new System.Drawing.Size(180, 22);
            this.miMyProfile.Text = "My profile";
            this.miMyProfile.Click += new System.EventHandler(this.miMyProfile_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(177, 6);
            // 
            // miPreference
            // 
            this.miPreference.Name = "miPreference";
            this.miPreference.Size = new System.Drawing.Size(180, 22);
            this.miPreference.Text = "Preferences";
            this.miPreference.Click += new System.EventHandler(this.miPreference_Click);
            // 
            // miLanguage
            // 
            this.miLanguage.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miDefaultLanguage});
            this.miLanguage.Name = "miLanguage";
            this.miLanguage.Size = new System.Drawing.Size(180, 22);
            this.miLanguage.Text = "Language";
            // 
            // miDefaultLanguage
            // 
            this.miDefaultLanguage.Name = "miDefaultLanguage";
            this.miDefaultLanguage.Size = new System.Drawing.Size(152, 22);
            this.miDefaultLanguage.Text = "Default";
            this.miDefaultLanguage.Click += new System.EventHandler(this.miDefaultLanguage_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(177, 6);
            // 
            // miExit
            // 
            this.miExit.Name = "miExit";
            this.miExit.Size = new System.Drawing.Size(180, 22);
            this.miExit.Text = "Exit";
            this.miExit.Click += new System.EventHandler(this.miExit_Click);
            // 
            // miView
            // 
            this.miView.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miAddGroup,
            this.miAddContact,
            this.sepView1,
            this.miShowOfflineContacts,
            this.sepView3,
            this.miSort});
            this.miView.Name = "miView";
            this.miView.Size = new System.Drawing.Size(44, 20);
            this.miView.Text = "View";
            this.miView.DropDownOpening += new System.EventHandler(this.miView_DropDownOpening);
            // 
            // miAddGroup
            // 
            this.miAddGroup.Name = "miAddGroup";
            this.miAddGroup.Size = new System.Drawing.Size(200, 22);
            this.miAddGroup.Text = "Add a group";
            this.miAddGroup.Click += new System.EventHandler(this.miAddGroup_Click);
            // 
            // miAddContact
            // 
            this.miAddContact.Name = "miAddContact";
            this.miAddContact.Size = new System.Drawing.Size(200, 22);
            this.miAddContact.Text = "Add a contact";
            this.miAddContact.Click += new System.EventHandler(this.miAddContact_Click);
            // 
            // sepView1
            // 
            this.sepView1.Name = "sepView1";
            this.sepView1.Size = new System.Drawing.Size(197, 6);
            // 
            // miShowOfflineContacts
            // 
            this.miShowOfflineContacts.CheckOnClick = true;
            this.miShowOfflineContacts.Name = "miShowOfflineContacts";
            this.miShowOfflineContacts.Size = new System.Drawing.Size(200, 22);
            this.miShowOfflineContacts.Text = "Show offline contacts";
            this.miShowOfflineContacts.CheckedChanged += new System.EventHandler(this.miShowOfflineContacts_CheckedChanged);
            // 
            // sepView3
            // 
            this.sepView3.Name = "sepView3";
            this.sepView3.Size = new System.Drawing.Size(197, 6);
            // 
            // miSort
            // 
            this.miSort.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miByService,
            this.miByStatus,
            this.miByGroup,
            this.miByName});
            this.miSort.Name = "miSort";
            this.miSort.Size = new System.Drawing.Size(200, 22);
            this.miSort.Text = "Sort";
            // 
            // miByService
            // 
            this.miByService.CheckOnClick = true;
            this.miByService.Name = "miByService";
            this.miByService.Size = new System.Drawing.Size(130, 22);
            this.miByService.Text = "By service";
            this.miByService.CheckedChanged += new System.EventHandler(this.miByService_CheckedChanged);
            this.miByService.Click += new System.EventHandler(this.miByService_Click);
            // 
            // miByStatus
            // 
            this.miByStatus.CheckOnClick = true;
            this.miByStatus.Name = "miByStatus";
            this.miByStatus.Size = new System.Drawing.Size(130, 22);
            this.miByStatus.Text = "By status";
            this.miByStatus.CheckedChanged += new System.EventHandler(this.miByStatus_CheckedChanged);
            this.miByStatus.Click += new System.EventHandler(this.miByStatus_Click);
            // 
            // miByGroup
            // 
            this.miByGroup.CheckOnClick = true;
            this.miByGroup.Name = "miByGroup";
            this.miByGroup.Size = new System.Drawing.Size(130, 22);
            this.miByGroup.Text = "By group";
            this.miByGroup.CheckedChanged += new System.EventHandler(this.miByGroup_CheckedChanged);
            this.miByGroup.Click += new System.EventHandler(this.miByGroup_Click);
            // 
            // miByName
            // 
            this.miByName.CheckOnClick = true;
            this.miByName.Name = "miByName";
            this.miByName.Size = new System.Drawing.Size(130, 22);
            this.miByName.Text = "By name";
            this.miByName.CheckedChanged += new System.EventHandler(this.miByName_CheckedChanged);
            this.miByName.Click += new System.EventHandler(this.miByName_Click);
            // 
            // miHelp
            // 
            this.miHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miHelpInfo,
            this.toolStripSeparator9,
            this.miAboutUs});
            this.miHelp.Name = "miHelp";
            this.miHelp.Size = new System.Drawing.Size(44, 20);
            this.miHelp.Text = "Help";
            // 
            // miHelpInfo
            // 
            this.miHelpInfo.Name = "miHelpInfo";
            this.miHelpInfo.Size = new System.Drawing.Size(152, 22);
            this.miHelpInfo.Text = "Help";
            this.miHelpInfo.Click += new System.EventHandler(this.miHelpInfo_Click);
            // 
            // toolStripSeparator9
            // 
            this.toolStripSeparator9.Name = "toolStripSeparator9";
            this.toolStripSeparator9.Size = new System.Drawing.Size(149, 6);
            // 
            // miAboutUs
            // 
            this.miAboutUs.Name = "miAboutUs";
            this.miAboutUs.Size = new System.Drawing.Size(152, 22);
            this.miAboutUs.Text = "About";
            this.miAboutUs.Click += new System.EventHandler(this.miAboutUs_Click);
            // 
            // testToolStripMenuItem
            // 
            this.testToolStripMenuItem.Name = "testToolStripMenuItem";
            this.testToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.testToolStripMenuItem.Text = "test";
            // 
            // miYahoo
            // 
            this.miYahoo.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mniBusy,
            this.mniBRB,
            this.mniNAH,
            this.mniSteppedOut,
            this.mniOTL,
            this.mniCustom});
            this.miYahoo.Image = global::GARVAVIK.Properties.Resources.Yahoo_offline;
            this.miYahoo.Name = "miYahoo";
            this.miYahoo.Size = new System.Drawing.Size(200, 22);
            this.miYahoo.Text = "Yahoo";
            // 
            // mniBusy
            // 
            this.mniBusy.Name = "mniBusy";
            this.mniBusy.Size = new System.Drawing.Size(180, 22);
            this.mniBusy.Text = "Busy";
            // 
            // mniBRB
            // 
            this.mniBRB.Name = "mniBRB";
            this.mniBRB.Size = new System.Drawing.Size(180, 22);
            this.mniBRB.Text = "Be right back";
            // 
            // mniNAH
            // 
            this.mniNAH.Name = "mniNAH";
            this.mniNAH.Size = new System.Drawing.Size(180, 22);
            this.mniNAH.Text = "Not at home";
            // 
            // mniSteppedOut
            // 
            this.mniSteppedOut.Name = "mniSteppedOut";
            this.mniSteppedOut.Size = new System.Drawing.Size(180, 22);
            this.mniSteppedOut.Text = "Stepped out";
            // 
            // mniOTL
            // 
            this.mniOTL.Name = "mniOTL";
            this.mniOTL.Size = new System.Drawing.Size(180, 22);
            this.mniOTL.Text = "On the phone";
            // 
            // mniCustom
            // 
            this.mniCustom.Name = "mniCustom";
            this.mniCustom.Size = new System.Drawing.Size(180, 22);
            this.mniCustom.Text = "Custom";
            // 
            // miMSN
            // 
            this.miMSN.Image = global::GARVAVIK.Properties.Resources.MSN_offline;
            this.miMSN.Name = "miMSN";
            this.miMSN.Size = new System.Drawing.Size(200, 22);
            this.miMSN.Text = "MSN";
            // 
            // miGTalk
            // 
            this.miGTalk.Image = global::GARVAVIK.Properties.Resources.Gtalk_offline;
            this.miGTalk.Name = "miGTalk";
            this.miGTalk.Size = new System.Drawing.Size(200, 22);
            this.miGTalk.Text = "GTalk";
            // 
            // miICQ
            // 
            this.miICQ.Image = global::GARVAVIK.Properties.Resources.ICQ_offline;
            this.miICQ.Name = "miICQ";
            this.miICQ.Size = new System.Drawing.Size(200, 22);
            this.miICQ.Text = "ICQ";
            // 
            // miAIM
            // 
            this.miAIM.Image = global::GARVAVIK.Properties.Resources.AIM_offline;
            this.miAIM.Name = "miAIM";
            this.miAIM.Size = new System.Drawing.Size(200, 22);
            this.miAIM.Text = "AIM";
            // 
            // miSkype
            // 
            this.miSkype.Image = global::GARVAVIK.Properties.Resources.Skype_Offline;
            this.miSkype.Name = "miSkype";
            this.miSkype.Size = new System.Drawing.Size(200, 22);
            this.miSkype.Text = "Skype";
            this.miSkype.MouseHover += new System.EventHandler(this.miSkype_MouseHover);
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.pbAvatar);
            this.groupBox1.Controls.Add(this.btUser);
            this.groupBox1.Controls.Add(this.lbUser);
            this.groupBox1.Controls.Add(this.pbUserStatus);
            this.groupBox1.Controls.Add(this.btStatus);
            this.groupBox1.Controls.Add(this.lbStatus);
            this.groupBox1.Location = new System.Drawing.Point(3, 24);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(234, 70);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            // 
            // pbAvatar
            // 
            this.pbAvatar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbAvatar.Image = ((System.Drawing.Image)(resources.GetObject("pbAvatar.Image")));
            this.pbAvatar.Location = new System.Drawing.Point(6, 10);
            this.pbAvatar.Name = "pbAvatar";
            this.pbAvatar.Size = new System.Drawing.Size(54, 54);
            this.pbAvatar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbAvatar.TabIndex = 0;
            this.pbAvatar.TabStop = false;
            // 
            // btUser
            // 
            this.btUser.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btUser.Location = new System.Drawing.Point(66, 10);
            this.btUser.Name = "btUser";
            this.btUser.Size = new System.Drawing.Size(100, 23);
            this.btUser.TabIndex = 1;
            this.btUser.Text = "User";
            this.btUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btUser.UseVisualStyleBackColor = true;
            this.btUser.Click += new System.EventHandler(this.btUser_Click);
            // 
            // lbUser
            // 
            this.lbUser.AutoSize = true;
            this.lbUser.Location = new System.Drawing.Point(68, 15);
            this.lbUser.Name = "lbUser";
            this.lbUser.Padding = new System.Windows.Forms.Padding(8, 0, 8, 0);
            this.lbUser.Size = new System.Drawing.Size(29, 13);
            this.lbUser.TabIndex = 2;
            this.lbUser.Text = "User";
            // 
            // pbUserStatus
            // 
            this.pbUserStatus.Location = new System.Drawing.Point(68, 43);
            this.pbUserStatus.Name = "pbUserStatus";
            this.pbUserStatus.Size = new System.Drawing.Size(16, 16);
            this.pbUserStatus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbUserStatus.TabIndex = 3;
            this.pbUserStatus.TabStop = false;
            // 
            // btStatus
            // 
            this.btStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btStatus.Location = new System.Drawing.Point(86, 39);
            this.btStatus.Name = "btStatus";
            this.btStatus.Size = new System.Drawing.Size(80, 23);
            this.btStatus.TabIndex = 4;
            this.btStatus.Tag = "Available";
            this.btStatus.Text = "Available";
            this.btStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btStatus.UseVisualStyleBackColor = true;
            this.btStatus.Click += new System.EventHandler(this.btStatus_Click);
            // 
            // lbStatus
            // 
            this.lbStatus.AutoSize = true;
            this.lbStatus.Location = new System.Drawing.Point(88, 44);
            this.lbStatus.Name = "lbStatus";
            this.lbStatus.Size = new System.Drawing.Size(50, 13);
            this.lbStatus.TabIndex = 5;
            this.lbStatus.Text = "Available";
            // 
            // pbYahoo
            // 
            this.pbYahoo.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pbYahoo.Image = global::GARVAVIK.Properties.Resources.Yahoo_offline;
            this.pbYahoo.Location = new System.Drawing.Point(9, 100);
            this.pbYahoo.Name = "pbYahoo";
            this.pbYahoo.Size = new System.Drawing.Size(16, 16);
            this.pbYahoo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbYahoo.TabIndex = 2;
            this.pbYahoo.TabStop = false;
            this.pbYahoo.Click += new System.EventHandler(this.pbYahoo_Click);
            // 
            // pbMSN
            // 
            this.pbMSN.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pbMSN.Image = global::GARVAVIK.Properties.Resources.MSN_offline;
            this.pbMSN.Location = new System.Drawing.Point(31, 100);
            this.pbMSN.Name = "pbMSN";
            this.pbMSN.Size = new System.Drawing.Size(16, 16);
            this.pbMSN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbMSN.TabIndex = 3;
            this.pbMSN.TabStop = false;
            this.pbMSN.Click += new System.EventHandler(this.pbMSN_Click);
            // 
            // pbSkype
            // 
            this.pbSkype.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pbSkype.Image = global::GARVAVIK.Properties.Resources.Skype_Offline;
            this.pbSkype.Location = new System.Drawing.Point(53, 100);
            this.pbSkype.Name = "pbSkype";
            this.pbSkype.Size = new System.Drawing.Size(16, 16);
            this.pbSkype.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbSkype.TabIndex = 4;
            this.pbSkype.TabStop = false;
            this.pbSkype.Click += new System.EventHandler(this.pbSkype_Click);
            // 
            // pbICQ
            // 
            this.pbICQ.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pbICQ.Image = global::GARVAVIK.Properties.Resources.ICQ_offline;
            this.pbICQ.Location = new System.Drawing.Point(75, 100);
            this.pbICQ.Name = "pbICQ";
            this.pbICQ.Size = new System.Drawing.Size(16, 16);
            this.pbICQ.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbICQ.TabIndex = 5;
            this.pbICQ.TabStop = false;
            this.pbICQ.Click += new System.EventHandler(this.pbICQ_Click);
            // 
            // pbAIM
            // 
            this.pbAIM.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pbAIM.Image = global::GARVAVIK.Properties.Resources.AIM_offline;
            this.pbAIM.Location = new System.Drawing.Point(97, 100);
            this.pbAIM.Name = "pbAIM";
            this.pbAIM.Size = new System.Drawing.Size(16, 16);
            this.pbAIM.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbAIM.TabIndex = 6;
            this.pbAIM.TabStop = false;
            this.pbAIM.Click += new System.EventHandler(this.pbAIM_Click);
            // 
            // pbGTalk
            // 
            this.pbGTalk.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pbGTalk.Image = global::GARVAVIK.Properties.Resources.Gtalk_offline;
            this.pbGTalk.Location = new System.Drawing.Point(119, 100);
            this.pbGTalk.Name = "pbGTalk";
            this.pbGTalk.Size = new System.Drawing.Size(16, 16);
            this.pbGTalk.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbGTalk.TabIndex = 7;
            this.pbGTalk.TabStop = false;
            this.pbGTalk.Click += new System.EventHandler(this.pbGTalk_Click);
            // 
            // btHori
            // 
            this.btHori.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btHori.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btHori.Location = new System.Drawing.Point(0, 122);
            this.btHori.Name = "btHori";
            this.btHori.Size = new System.Drawing.Size(240, 6);
            this.btHori.TabIndex = 8;
            this.btHori.TabStop = false;
            this.btHori.UseVisualStyleBackColor = true;
            // 
            // tvContacts
            // 
            this.tvContacts.AllowDrop = true;
            this.tvContacts.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tvContacts.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.tvContacts.HideSelection = false;
            this.tvContacts.ImageIndex = 0;
            this.tvContacts.ImageList = this.ilContact;
            this.tvContacts.Location = new System.Drawing.Point(6, 140);
            this.tvContacts.Name = "tvContacts";
            this.tvContacts.SelectedImageIndex = 0;
            this.tvContacts.Size = new System.Drawing.Size(228, 318);
            this.tvContacts.TabIndex = 9;
            this.tvContacts.AfterCollapse += new System.Windows.Forms.TreeViewEventHandler(this.tvContacts_AfterCollapse);
            this.tvContacts.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.tvContacts_AfterExpand);
            this.tvContacts.DragDrop += new System.Windows.Forms.DragEventHandler(this.tvContacts_DragDrop);
            this.tvContacts.DragEnter += new System.Windows.Forms.DragEventHandler(this.tvContacts_DragEnter);
            this.tvContacts.DragOver += new System.Windows.Forms.DragEventHandler(this.tvContacts_DragOver);
            this.tvContacts.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.tvContacts_ItemDrag);
            this.tvContacts.KeyUp += new System.Windows.Forms.KeyEventHandler(this.tvContacts_KeyUp);
            this.tvContacts.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.tvContacts_MouseDoubleClick);
            this.tvContacts.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tvContacts_MouseDown);
            this.tvContacts.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tvContacts_MouseUp);
            this.tvContacts.NodeMouseHover += new System.Windows.Forms.TreeNodeMouseHoverEventHandler(this.tvContacts_NodeMouseHover);
            // 
            // ilContact
            // 
            this.ilContact.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.ilContact.ImageSize = new System.Drawing.Size(16, 16);
            this.ilContact.TransparentColor = System.Drawing.Color.Transparent;
            this.ilContact.Images.Add("Collapse", ((System.Drawing.Image)(resources.GetObject("ilContact.Collapse"))));
            this.ilContact.Images.Add("Expand", ((System.Drawing.Image)(resources.GetObject("ilContact.Expand"))));
            this.ilContact.Images.Add("Yahoo_offline", global::GARVAVIK.Properties.Resources.Yahoo_offline);
            this.ilContact.Images.Add("Yahoo_online", global::GARVAVIK.Properties.Resources.Yahoo_online);
            this.ilContact.Images.Add("MSN_offline", global::GARVAVIK.Properties.Resources.MSN_offline);
            this.ilContact.Images.Add("MSN_online", global::GARVAVIK.Properties.Resources.MSN_online);
            this.ilContact.Images.Add("Skype_Offline", global::GARVAVIK.Properties.Resources.Skype_Offline);
            this.ilContact.Images.Add("Skype_Online", global::GARVAVIK.Properties.Resources.Skype_Online);
            this.ilContact.Images.Add("ICQ_offline", global::GARVAVIK.Properties.Resources.ICQ_offline);
            this.ilContact.Images.Add("ICQ_online", global::GARVAVIK.Properties.Resources.ICQ_online);
            this.ilContact.Images.Add("AIM_offline", global::GARVAVIK.Properties.Resources.AIM_offline);
            this.ilContact.Images.Add("AIM_online", global::GARVAVIK.Properties.Resources.AIM_online);
            this.ilContact.Images.Add("GTalk_offline", global::GARVAVIK.Properties.Resources.Gtalk_offline);
            this.ilContact.Images.Add("GTalk_online", global::GARVAVIK.Properties.Resources.Gtalk_online);
            // 
            // gbContact
            // 
            this.gbContact.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbContact.Location = new System.Drawing.Point(3, 130);
            this.gbContact.Name = "gbContact";
            this.gbContact.Size = new System.Drawing.Size(234, 332);
            this.gbContact.TabIndex = 10;
            this.gbContact.TabStop = false;
            // 
            // btAddAContact
            // 
            this.btAddAContact.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btAddAContact.Location = new System.Drawing.Point(3, 468);
            this.btAddAContact.Name = "btAddAContact";
            this.btAddAContact.Size = new System.Drawing.Size(115, 26);
            this.btAddAContact.TabIndex = 11;
            this.btAddAContact.Text = "Add a contact";
            this.btAddAContact.UseVisualStyleBackColor = true;
            this.btAddAContact.Click += new System.EventHandler(this.btAddAContact_Click);
            // 
            // btMail
            // 
            this.btMail.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btMail.Location = new System.Drawing.Point(122, 468);
            this.btMail.Name = "btMail";
            this.btMail.Size = new System.Drawing.Size(115, 26);
            this.btMail.TabIndex = 12;
            this.btMail.Text = "Mail";
            this.btMail.UseVisualStyleBackColor = true;
            this.btMail.Click += new System.EventHandler(this.btMail_Click);
            // 
            // cmStatus
            // 
            this.cmStatus.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miStatusAvailable,
            this.miStatusAvailableWithMessage,
            this.toolStripSeparator13,
            this.miStatusAway,
            this.miStatusAwayWithMessage,
            this.toolStripSeparator14,
            this.miStatusInvisible,
            this.toolStripSeparator15});
            this.cmStatus.Name = "cmStatus";
            this.cmStatus.Size = new System.Drawing.Size(201, 132);
            this.cmStatus.VisibleChanged += new System.EventHandler(this.cmStatus_VisibleChanged);
            // 
            // miStatusAvailable
            // 
            this.miStatusAvailable.Name = "miStatusAvailable";
            this.miStatusAvailable.Size = new System.Drawing.Size(200, 22);
            this.miStatusAvailable.Text = "Available";
            this.miStatusAvailable.Click += new System.EventHandler(this.miStatusAvailable_Click);
            // 
            // miStatusAvailableWithMessage
            // 
            this.miStatusAvailableWithMessage.Name = "miStatusAvailableWithMessage";
            this.miStatusAvailableWithMessage.Size = new System.Drawing.Size(200, 22);
            this.miStatusAvailableWithMessage.Text = "Available with message";
            this.miStatusAvailableWithMessage.Click += new System.EventHandler(this.miStatusAvailableWithMessenge_Click);
            // 
            // toolStripSeparator13
            // 
            this.toolStripSeparator13.Name = "toolStripSeparator13";
            this.toolStripSeparator13.Size = new System.Drawing.Size(197, 6);
            // 
            // miStatusAway
            // 
            this.miStatusAway.Name = "miStatusAway";
            this.miStatusAway.Size = new System.Drawing.Size(200, 22);
            this.miStatusAway.Text = "Away";
            this.miStatusAway.Click += new System.EventHandler(this.miStatusAway_Click);
            // 
            // miStatusAwayWithMessage
            // 
            this.miStatusAwayWithMessage.Name = "miStatusAwayWithMessage";
            this.miStatusAwayWithMessage.Size = new System.Drawing.Size(200, 22);
            this.miStatusAwayWithMessage.Text = "Away with message";
            this.miStatusAwayWithMessage.Click += new System.EventHandler(this.miStatusAwayWithMessage_Click);
            // 
            // toolStripSeparator14
            // 
            this.toolStripSeparator14.Name = "toolStripSeparator14";
            this.toolStripSeparator14.Size = new System.Drawing.Size(197, 6);
            // 
            // miStatusInvisible
            // 
            this.miStatusInvisible.Name = "miStatusInvisible";
            this.miStatusInvisible.Size = new System.Drawing.Size(200, 22);
            this.miStatusInvisible.Text = "Invisible";
            this.miStatusInvisible.Click += new System.EventHandler(this.miStatusInvisible_Click);
            // 
            // toolStripSeparator15
            // 
            this.toolStripSeparator15.Name = "toolStripSeparator15";
            this.toolStripSeparator15.Size = new System.Drawing.Size(197, 6);
            this.toolStripSeparator15.Visible = false;
            // 
            // miStatusYahoo
            // 
            this.miStatusYahoo.Image = global::GARVAVIK.Properties.Resources.Yahoo_offline;
            this.miStatusYahoo.Name = "miStatusYahoo";
            this.miStatusYahoo.Size = new System.Drawing.Size(200, 22);
            this.miStatusYahoo.Text = "Yahoo";
            // 
            // miStatusMSN
            // 
            this.miStatusMSN.Image = global::GARVAVIK.Properties.Resources.MSN_offline;
            this.miStatusMSN.Name = "miStatusMSN";
            this.miStatusMSN.Size = new System.Drawing.Size(200, 22);
            this.miStatusMSN.Text = "MSN";
            // 
            // miStatusGTalk
            // 
            this.miStatusGTalk.Image = global::GARVAVIK.Properties.Resources.Gtalk_offline;
            this.miStatusGTalk.Name = "miStatusGTalk";
            this.miStatusGTalk.Size = new System.Drawing.Size(200, 22);
            this.miStatusGTalk.Text = "GTalk";
            // 
            // miStatusICQ
            // 
            this.miStatusICQ.Image = global::GARVAVIK.Properties.Resources.ICQ_offline;
            this.miStatusICQ.Name = "miStatusICQ";
            this.miStatusICQ.Size = new System.Drawing.Size(200, 22);
            this.miStatusICQ.Text = "ICQ";
            // 
            // miStatusAIM
            // 
            this.miStatusAIM.Image = global::GARVAVIK.Properties.Resources.AIM_offline;
            this.miStatusAIM.Name = "miStatusAIM";
            this.miStatusAIM.Size = new System.Drawing.Size(200, 22);
            this.miStatusAIM.Text = "AIM";
            // 
            // miStatusSkype
            // 
            this.miStatusSkype.Image = global::GARVAVIK.Properties.Resources.Skype_Offline;
            this.miStatusSkype.Name = "miStatusSkype";
            this.miStatusSkype.Size = new System.Drawing.Size(200, 22);
            this.miStatusSkype.Text = "Skype";
            // 
            // cmContact
            // 
            this.cmContact.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miSendMessage,
            this.toolStripSeparator19,
            this.miViewProfile,
            this.toolStripSeparator18,
            this.miRename,
            this.toolStripSeparator17,
            this.miBock,
            this.toolStripSeparator16,
            this.miRemove});
            this.cmContact.Name = "cmContact";
            this.cmContact.Size = new System.Drawing.Size(181, 160);
            // 
            // miSendMessage
            // 
            this.miSendMessage.Name = "miSendMessage";
            this.miSendMessage.Size = new System.Drawing.Size(180, 22);
            this.miSendMessage.Text = "Send message";
            this.miSendMessage.Click += new System.EventHandler(this.miSendMessage_Click);
            // 
            // toolStripSeparator19
            // 
            this.toolStripSeparator19.Name = "toolStripSeparator19";
            this.toolStripSeparator19.Size = new System.Drawing.Size(177, 6);
            // 
            // miViewProfile
            // 
            this.miViewProfile.Name = "miViewProfile";
            this.miViewProfile.Size = new System.Drawing.Size(180, 22);
            this.miViewProfile.Text = "View profile";
            this.miViewProfile.Click += new System.EventHandler(this.miViewProfile_Click);
            // 
            // toolStripSeparator18
            // 
            this.toolStripSeparator18.Name = "toolStripSeparator18";
            this.toolStripSeparator18.Size = new System.Drawing.Size(177, 6);
            // 
            // miRename
            // 
            this.miRename.Name = "miRename";
            this.miRename.Size = new System.Drawing.Size(180, 22);
            this.miRename.Text = "Rename";
            this.miRename.Click += new System.EventHandler(this.miRename_Click);
            // 
            // toolStripSeparator17
            // 
            this.toolStripSeparator17.Name = "toolStripSeparator17";
            this.toolStripSeparator17.Size = new System.Drawing.Size(177, 6);
            // 
            // miBock
            // 
            this.miBock.Name = "miBock";
            this.miBock.Size = new System.Drawing.Size(180, 22);
            this.miBock.Text = "Block";
            this.miBock.Click += new System.EventHandler(this.miBock_Click);
            // 
            // toolStripSeparator16
            // 
            this.toolStripSeparator16.Name = "toolStripSeparator16";
            this.toolStripSeparator16.Size = new System.Drawing.Size(177, 6);
            // 
            // miRemove
            // 
            this.miRemove.Name = "miRemove";
            this.miRemove.Size = new System.Drawing.Size(180, 22);
            this.miRemove.Text = "Remove";
            this.miRemove.Click += new System.EventHandler(this.miRemove_Click);
            // 
            // miRequestICQ
            // 
            this.miRequestICQ.Name = "miRequestICQ";
            this.miRequestICQ.Size = new System.Drawing.Size(180, 22);
            this.miRequestICQ.Text = "Re-request authorization";
            this.miRequestICQ.Click += new System.EventHandler(this.miRequestICQ_Click);
            // 
            // OMSystemTray
            // 
            this.OMSystemTray.Icon = ((System.Drawing.Icon)(resources.GetObject("OMSystemTray.Icon")));
            this.OMSystemTray.Text = "GARVAVIK";
            this.OMSystemTray.Visible = true;
            this.OMSystemTray.DoubleClick += new System.EventHandler(this.OMSystemTray_DoubleClick);
            this.OMSystemTray.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OMSystemTray_MouseDown);
            // 
            // FrmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(240, 500);
            this.Controls.Add(this.tvContacts);
            this.Controls.Add(this.gbContact);
            this.Controls.Add(this.btHori);
            this.Controls.Add(this.pbYahoo);
            this.Controls.Add(this.pbMSN);
            this.Controls.Add(this.pbSkype);
            this.Controls.Add(this.pbICQ);
            this.Controls.Add(this.pbAIM);
            this.Controls.Add(this.pbGTalk);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btAddAContact);
            this.Controls.Add(this.btMail);
            this.Controls.Add(this.msMain);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.msMain;
            this.MinimumSize = new System.Drawing.Size(200, 300);
            this.Name = "FrmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "GARVAVIK";
            this.Activated += new System.EventHandler(this.FrmMain_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmMain_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FrmMain_FormClosed);
            this.Load += new System.EventHandler(this.FrmMain_Load);
            this.Move += new System.EventHandler(this.FrmMain_Move);
            this.msMain.ResumeLayout(false);
            this.msMain.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbAvatar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbUserStatus)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbYahoo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbMSN)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbSkype)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbICQ)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbAIM)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbGTalk)).EndInit();
            this.cmStatus.ResumeLayout(false);
            this.cmContact.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
