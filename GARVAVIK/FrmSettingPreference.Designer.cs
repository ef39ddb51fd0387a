namespace GARVAVIK
{
    partial class FrmSettingPreference
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.TreeNode treeNode1 = new System.Windows.Forms.TreeNode("Yahoo");
            System.Windows.Forms.TreeNode treeNode2 = new System.Windows.Forms.TreeNode("Yahoo Japan");
            System.Windows.Forms.TreeNode treeNode3 = new System.Windows.Forms.TreeNode("Yahoo", new System.Windows.Forms.TreeNode[] {
            treeNode1,
            treeNode2});
            System.Windows.Forms.TreeNode treeNode4 = new System.Windows.Forms.TreeNode("MSN");
            System.Windows.Forms.TreeNode treeNode5 = new System.Windows.Forms.TreeNode("Google");
            System.Windows.Forms.TreeNode treeNode6 = new System.Windows.Forms.TreeNode("ICQ");
            System.Windows.Forms.TreeNode treeNode7 = new System.Windows.Forms.TreeNode("AIM");
            System.Windows.Forms.TreeNode treeNode8 = new System.Windows.Forms.TreeNode("Skype");
            System.Windows.Forms.TreeNode treeNode9 = new System.Windows.Forms.TreeNode("Network Connection", new System.Windows.Forms.TreeNode[] {
            treeNode3,
            treeNode4,
            treeNode5,
            treeNode6,
            treeNode7,
            treeNode8});
            System.Windows.Forms.TreeNode treeNode10 = new System.Windows.Forms.TreeNode("Archive");
            System.Windows.Forms.TreeNode treeNode11 = new System.Windows.Forms.TreeNode("Plugins");
            System.Windows.Forms.TreeNode treeNode12 = new System.Windows.Forms.TreeNode("POP3 Mail");
            System.Windows.Forms.TreeNode treeNode13 = new System.Windows.Forms.TreeNode("Typing Notification");
            System.Windows.Forms.TreeNode treeNode14 = new System.Windows.Forms.TreeNode("Alert & Sounds");
            System.Windows.Forms.TreeNode treeNode15 = new System.Windows.Forms.TreeNode("Audio");
            System.Windows.Forms.TreeNode treeNode16 = new System.Windows.Forms.TreeNode("Video");
            System.Windows.Forms.TreeNode treeNode17 = new System.Windows.Forms.TreeNode("File Transfer");
            System.Windows.Forms.TreeNode treeNode18 = new System.Windows.Forms.TreeNode("Account Icons");
            System.Windows.Forms.TreeNode treeNode19 = new System.Windows.Forms.TreeNode("Preference", new System.Windows.Forms.TreeNode[] {
            treeNode9,
            treeNode10,
            treeNode11,
            treeNode12,
            treeNode13,
            treeNode14,
            treeNode15,
            treeNode16,
            treeNode17,
            treeNode18});
            System.Windows.Forms.TreeNode treeNode20 = new System.Windows.Forms.TreeNode("New contacts");
            this.tvSettings = new System.Windows.Forms.TreeView();
            this.tabControlSettings = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.tabPage5 = new System.Windows.Forms.TabPage();
            this.tabPage6 = new System.Windows.Forms.TabPage();
            this.tabPage7 = new System.Windows.Forms.TabPage();
            this.tabPage8 = new System.Windows.Forms.TabPage();
            this.tabPage9 = new System.Windows.Forms.TabPage();
            this.tabPage10 = new System.Windows.Forms.TabPage();
            this.tabPage11 = new System.Windows.Forms.TabPage();
            this.tabPage12 = new System.Windows.Forms.TabPage();
            this.tabPage13 = new System.Windows.Forms.TabPage();
            this.tabPage14 = new System.Windows.Forms.TabPage();
            this.tabPage15 = new System.Windows.Forms.TabPage();
            this.tabPage16 = new System.Windows.Forms.TabPage();
            this.tabPage17 = new System.Windows.Forms.TabPage();
            this.tabPage18 = new System.Windows.Forms.TabPage();
            this.btNetSave = new System.Windows.Forms.Button();
            this.btNetCancel = new System.Windows.Forms.Button();
            this.btNetClose = new System.Windows.Forms.Button();
            this.btBackFirstTime = new System.Windows.Forms.Button();
            this.btNextFirstTime = new System.Windows.Forms.Button();
            this.btCancelFirstTime = new System.Windows.Forms.Button();
            this.grConnection = new System.Windows.Forms.GroupBox();
            this.lbIPAddress = new System.Windows.Forms.Label();
            this.chkAutodetect = new System.Windows.Forms.CheckBox();
            this.lbPublicIP = new System.Windows.Forms.Label();
            this.txtPublicIP = new System.Windows.Forms.TextBox();
            this.lbPortNetwork = new System.Windows.Forms.Label();
            this.chkManual = new System.Windows.Forms.CheckBox();
            this.lbStartPort = new System.Windows.Forms.Label();
            this.domStartPort = new System.Windows.Forms.NumericUpDown();
            this.lbEndPort = new System.Windows.Forms.Label();
            this.domEndPort = new System.Windows.Forms.NumericUpDown();
            this.lbProxyNetwork = new System.Windows.Forms.Label();
            this.lbProxyTypeNetwork = new System.Windows.Forms.Label();
            this.cbNetProxyTpe = new System.Windows.Forms.ComboBox();
            this.lbHostProxyNetwork = new System.Windows.Forms.Label();
            this.txtNetHost = new System.Windows.Forms.TextBox();
            this.lbPortProxyNetwork = new System.Windows.Forms.Label();
            this.maskNetPort = new System.Windows.Forms.MaskedTextBox();
            this.cbNetworkAuthen = new System.Windows.Forms.CheckBox();
            this.lbUserProxyNetwork = new System.Windows.Forms.Label();
            this.txtNetUser = new System.Windows.Forms.TextBox();
            this.lbPassProxyNetwork = new System.Windows.Forms.Label();
            this.txtNetPass = new System.Windows.Forms.TextBox();
            this.grYahoo = new System.Windows.Forms.GroupBox();
            this.lbYahooOptions = new System.Windows.Forms.Label();
            this.lbPagerHostYahoo = new System.Windows.Forms.Label();
            this.txtPagerHost = new System.Windows.Forms.TextBox();
            this.lbPagerPortYahoo = new System.Windows.Forms.Label();
            this.maskPagerPort = new System.Windows.Forms.MaskedTextBox();
            this.lbFileHostYahoo = new System.Windows.Forms.Label();
            this.txtFileHost = new System.Windows.Forms.TextBox();
            this.lbFilePortYahoo = new System.Windows.Forms.Label();
            this.maskFilePort = new System.Windows.Forms.MaskedTextBox();
            this.lbChatRoomYahoo = new System.Windows.Forms.Label();
            this.txtChatRoom = new System.Windows.Forms.TextBox();
            this.lbProxyOptions = new System.Windows.Forms.Label();
            this.lbProxyTypeYahoo = new System.Windows.Forms.Label();
            this.cbYahooProxy = new System.Windows.Forms.ComboBox();
            this.lbHostProxyYahoo = new System.Windows.Forms.Label();
            this.txtHostProxyYahoo = new System.Windows.Forms.TextBox();
            this.lbPortProxyYahoo = new System.Windows.Forms.Label();
            this.maskPortProxyYahoo = new System.Windows.Forms.MaskedTextBox();
            this.grProxyOptionsYahoo = new System.Windows.Forms.GroupBox();
            this.cbYahooAuthentication = new System.Windows.Forms.CheckBox();
            this.lbUserProxyYahoo = new System.Windows.Forms.Label();
            this.txtUserProxyYahoo = new System.Windows.Forms.TextBox();
            this.lbPasswordProxyYahoo = new System.Windows.Forms.Label();
            this.txtPasswordProxyYahoo = new System.Windows.Forms.TextBox();
            this.lbAvailablityOption = new System.Windows.Forms.Label();
            this.chkVoidChat = new System.Windows.Forms.CheckBox();
            this.chkVideoChat = new System.Windows.Forms.CheckBox();
            this.chkFileTransfer = new System.Windows.Forms.CheckBox();
            this.grYahooJapan = new System.Windows.Forms.GroupBox();
            this.lbYahooJapanOptions = new System.Windows.Forms.Label();
            this.lbPageHostYahooJapan = new System.Windows.Forms.Label();
            this.txtPagerHostJapan = new System.Windows.Forms.TextBox();
            this.lbPagePortYahooJapan = new System.Windows.Forms.Label();
            this.maskPagerPortJapan = new System.Windows.Forms.MaskedTextBox();
            this.lbFileHostYahooJapan = new System.Windows.Forms.Label();
            this.txtFileHostJapan = new System.Windows.Forms.TextBox();
            this.lbFilePortYahooJapan = new System.Windows.Forms.Label();
            this.maskFilePortJapan = new System.Windows.Forms.MaskedTextBox();
            this.lbChatRoomYahooJapan = new System.Windows.Forms.Label();
            this.txtChatRoomJapan = new System.Windows.Forms.TextBox();
            this.lbProxyOptionsYahooJapan = new System.Windows.Forms.Label();
            this.lbProxyTypeYahooJapan = new System.Windows.Forms.Label();
            this.cbYahooProxyJapan = new System.Windows.Forms.ComboBox();
            this.lbHostProxyYahooJapan = new System.Windows.Forms.Label();
            this.txtHostProxyYahooJapan = new System.Windows.Forms.TextBox();
            this.lbPortProxyYahooJapan = new System.Windows.Forms.Label();
            this.maskPortProxyYahooJapan = new System.Windows.Forms.MaskedTextBox();
            this.grProxyOptionsYahooJapan = new System.Windows.Forms.GroupBox();
            this.cbYahooJapanAuthentication = new System.Windows.Forms.CheckBox();
            this.lbUserProxyYahooJapan = new System.Windows.Forms.Label();
            this.txtUserProxyYahooJapan = new System.Windows.Forms.TextBox();
            this.lbPasswordProxyYahooJapan = new System.Windows.Forms.Label();
            this.txtPasswordProxyYahooJapan = new System.Windows.Forms.TextBox();
            this.lbAvaiabilityOption = new System.Windows.Forms.Label();
            this.chkVoidChatJapan = new System.Windows.Forms.CheckBox();
            this.chkVideoChatJapan = new System.Windows.Forms.CheckBox();
            this.chkFileTransferJapan = new System.Windows.Forms.CheckBox();
            this.grMSN = new System.Windows.Forms.GroupBox();
            this.lbMSNOption = new System.Windows.Forms.Label();
            this.lbLogServer = new System.Windows.Forms.Label();
            this.txtLogServerMSN = new System.Windows.Forms.TextBox();
            this.lbPortMSN = new System.Windows.Forms.Label();
            this.maskPortMSN = new System.Windows.Forms.MaskedTextBox();
            this.chkUseHTTPMSN = new System.Windows.Forms.CheckBox();
            this.lbConversation = new System.Windows.Forms.Label();
            this.chkConversation = new System.Windows.Forms.CheckBox();
            this.chkTimeOut = new System.Windows.Forms.CheckBox();
            this.lbProxyOptionsMSN = new System.Windows.Forms.Label();
            this.lbProxyTypeMSN = new System.Windows.Forms.Label();
            this.cbProxyTypeMSN = new System.Windows.Forms.ComboBox();
            this.lbHostProxyMSN = new System.Windows.Forms.Label();
            this.txtHostProxyMSN = new System.Windows.Forms.TextBox();
            this.lbPortProxyMSN = new System.Windows.Forms.Label();
            this.maskPortProxyMSN = new System.Windows.Forms.MaskedTextBox();
            this.grProxyOptionsMSN = new System.Windows.Forms.GroupBox();
            this.cbMSNAuthentication = new System.Windows.Forms.CheckBox();
            this.lbUserProxyMSN = new System.Windows.Forms.Label();
            this.txtUserProxyMSN = new System.Windows.Forms.TextBox();
            this.lbPasswordProxyMSN = new System.Windows.Forms.Label();
            this.txtPasswordProxyMSN = new System.Windows.Forms.TextBox();
            this.lbAvOptionMSN = new System.Windows.Forms.Label();
            this.chkVoidChatMSN = new System.Windows.Forms.CheckBox();
            this.chkVieoMSN = new System.Windows.Forms.CheckBox();
            this.chkFileMSN = new System.Windows.Forms.CheckBox();
            this.grGoogle = new System.Windows.Forms.GroupBox();
            this.rdDetectProxyGoogle = new System.Windows.Forms.RadioButton();
            this.rdUsingProxyGoogle = new System.Windows.Forms.RadioButton();
            this.lblProxyTypeGtalk = new System.Windows.Forms.Label();
            this.cbProxyTypeGtalk = new System.Windows.Forms.ComboBox();
            this.lbHostGoogle = new System.Windows.Forms.Label();
            this.txtHostGoogle = new System.Windows.Forms.TextBox();
            this.lbPortGoogle = new System.Windows.Forms.Label();
            this.maskPortGoogle = new System.Windows.Forms.MaskedTextBox();
            this.grSubGoogle = new System.Windows.Forms.GroupBox();
            this.chkProxyAuthenGoogle = new System.Windows.Forms.CheckBox();
            this.lbUserGoogle = new System.Windows.Forms.Label();
            this.txtUserGoogle = new System.Windows.Forms.TextBox();
            this.lbPassGoogle = new System.Windows.Forms.Label();
            this.txtPassGoogle = new System.Windows.Forms.TextBox();
            this.lbAvaOptionGoogle = new System.Windows.Forms.Label();
            this.chkVoidChatGoogle = new System.Windows.Forms.CheckBox();
            this.grICQ = new System.Windows.Forms.GroupBox();
            this.lbICQOptions = new System.Windows.Forms.Label();
            this.lbAuthHostICQ = new System.Windows.Forms.Label();
            this.txtAuthHostICQ = new System.Windows.Forms.TextBox();
            this.lbAuthPortICQ = new System.Windows.Forms.Label();
            this.maskAuthPortICQ = new System.Windows.Forms.MaskedTextBox();
            this.lbEncodingICQ = new System.Windows.Forms.Label();
            this.txtEncodingICQ = new System.Windows.Forms.TextBox();
            this.lbProxyOptionICQ = new System.Windows.Forms.Label();
            this.lbProxyICQ = new System.Windows.Forms.Label();
            this.cbProxyICQ = new System.Windows.Forms.ComboBox();
            this.lbHostProxyICQ = new System.Windows.Forms.Label();
            this.txtHostProxyICQ = new System.Windows.Forms.TextBox();
            this.lbPortProxyICQ = new System.Windows.Forms.Label();
            this.maskPortProxyICQ = new System.Windows.Forms.MaskedTextBox();
            this.grProxyOptionsICQ = new System.Windows.Forms.GroupBox();
            this.chkAuthenticationICQ = new System.Windows.Forms.CheckBox();
            this.lbUserProxyICQ = new System.Windows.Forms.Label();
            this.txtUserProxyICQ = new System.Windows.Forms.TextBox();
            this.lbPasswosrdProxyICQ = new System.Windows.Forms.Label();
            this.txtPasswordProxyICQ = new System.Windows.Forms.TextBox();
            this.chkUseProxyICQ = new System.Windows.Forms.CheckBox();
            this.chkExternalIP = new System.Windows.Forms.CheckBox();
            this.txtExternalIP = new System.Windows.Forms.TextBox();
            this.lbAvaOptionICQ = new System.Windows.Forms.Label();
            this.chkVoidChatICQ = new System.Windows.Forms.CheckBox();
            this.chkVideoChatICQ = new System.Windows.Forms.CheckBox();
            this.chkFileICQ = new System.Windows.Forms.CheckBox();
            this.grAIM = new System.Windows.Forms.GroupBox();
            this.lbAIMOptions = new System.Windows.Forms.Label();
            this.lbAuthHostAIM = new System.Windows.Forms.Label();
            this.txtAuthHostAIM = new System.Windows.Forms.TextBox();
            this.lbAuthPortAIM = new System.Windows.Forms.Label();
            this.maskAuthPortAIM = new System.Windows.Forms.MaskedTextBox();
            this.lbENcodingAIM = new System.Windows.Forms.Label();
            this.txtEncodingAIM = new System.Windows.Forms.TextBox();
            this.lbProxyOptionAIM = new System.Windows.Forms.Label();
            this.lbProxyAIM = new System.Windows.Forms.Label();
            this.cbProxyAIM = new System.Windows.Forms.ComboBox();
            this.lbHostProxyAIM = new System.Windows.Forms.Label();
            this.txtHostProxyAIM = new System.Windows.Forms.TextBox();
            this.lbPortProxyAIM = new System.Windows.Forms.Label();
            this.maskPortProxyAIM = new System.Windows.Forms.MaskedTextBox();
            this.grProxyOptionsAIM = new System.Windows.Forms.GroupBox();
            this.cbAIMAuthentication = new System.Windows.Forms.CheckBox();
            this.lbUserProxyAIM = new System.Windows.Forms.Label();
            this.txtUserProxyAIM = new System.Windows.Forms.TextBox();
            this.lbPasswordProxyAIM = new System.Windows.Forms.Label();
            this.txtPasswordProxyAIM = new System.Windows.Forms.TextBox();
            this.lbAvaOptionAIM = new System.Windows.Forms.Label();
            this.chkVoidChatAIM = new System.Windows.Forms.CheckBox();
            this.chkVideoAIM = new System.Windows.Forms.CheckBox();
            this.chkFileAIM = new System.Windows.Forms.CheckBox();
            this.grSkype = new System.Windows.Forms.GroupBox();
            this.lbProxySkype = new System.Windows.Forms.Label();
            this.cbProxySkype = new System.Windows.Forms.ComboBox();
            this.lbHostSkype = new System.Windows.Forms.Label();
            this.txtHostSkype = new System.Windows.Forms.TextBox();
            this.lbPortSkype = new System.Windows.Forms.Label();
            this.maskPortSkype = new System.Windows.Forms.MaskedTextBox();
            this.chkAuthenSkype = new System.Windows.Forms.CheckBox();
            this.lbUserSkype = new System.Windows.Forms.Label();
            this.txtUserSkype = new System.Windows.Forms.TextBox();
            this.lbPassSkype = new System.Windows.Forms.Label();
            this.txtPassSkype = new System.Windows.Forms.TextBox();
            this.lbAvaSkype = new System.Windows.Forms.Label();
            this.chkVoidChatSkype = new System.Windows.Forms.CheckBox();
            this.chkVideoChatSkype = new System.Windows.Forms.CheckBox();
            this.grArchive = new System.Windows.Forms.GroupBox();
            this.lbMessLog = new System.Windows.Forms.Label();
            this.lbLogFomat = new System.Windows.Forms.Label();
            this.cbLogFormat = new System.Windows.Forms.ComboBox();
            this.chkLogMessage = new System.Windows.Forms.CheckBox();
            this.chkLogChat = new System.Windows.Forms.CheckBox();
            this.lbSystemLog = new System.Windows.Forms.Label();
            this.chkEnable = new System.Windows.Forms.CheckBox();
            this.chkLog_login = new System.Windows.Forms.CheckBox();
            this.chkLogIdle = new System.Windows.Forms.CheckBox();
            this.chkLogAway = new System.Windows.Forms.CheckBox();
            this.grPlugins = new System.Windows.Forms.GroupBox();
            this.lvPlugins = new System.Windows.Forms.ListView();
            this.chLoad = new System.Windows.Forms.ColumnHeader();
            this.chName = new System.Windows.Forms.ColumnHeader();
            this.chDescription = new System.Windows.Forms.ColumnHeader();
            this.tabPlugin = new System.Windows.Forms.TabControl();
            this.tabDescription = new System.Windows.Forms.TabPage();
            this.tabDetails = new System.Windows.Forms.TabPage();
            this.grPOP3 = new System.Windows.Forms.GroupBox();
            this.lbServerPOP3 = new System.Windows.Forms.Label();
            this.txtPOP3Server = new System.Windows.Forms.TextBox();
            this.lbPortPOP3 = new System.Windows.Forms.Label();
            this.maskPOP3Port = new System.Windows.Forms.MaskedTextBox();
            this.lbUserPOP3 = new System.Windows.Forms.Label();
            this.txtUserNamePOP3 = new System.Windows.Forms.TextBox();
            this.lbPasswordPOP3 = new System.Windows.Forms.Label();
            this.txtPasswordPOP3 = new System.Windows.Forms.TextBox();
            this.lbEmailProgram = new System.Windows.Forms.Label();
            this.txtEmailProgram = new System.Windows.Forms.TextBox();
            this.btNew = new System.Windows.Forms.Button();
            this.btAddUsername = new System.Windows.Forms.Button();
            this.btReplace = new System.Windows.Forms.Button();
            this.btRemoveUsername = new System.Windows.Forms.Button();
            this.lbAccountList = new System.Windows.Forms.Label();
            this.lsAccountListPOP3 = new System.Windows.Forms.ListBox();
            this.grTyping = new System.Windows.Forms.GroupBox();
            this.lbTypingNotify = new System.Windows.Forms.Label();
            this.tvTyping = new System.Windows.Forms.TreeView();
            this.chkShowTypingMessage = new System.Windows.Forms.CheckBox();
            this.lblShowTyping = new System.Windows.Forms.Label();
            this.chkUpdateInactiveTyping = new System.Windows.Forms.CheckBox();
            this.lblUpdateInactiveMessage = new System.Windows.Forms.Label();
            this.chkShowTypingNoMessage = new System.Windows.Forms.CheckBox();
            this.rdFlashTrayTyping = new System.Windows.Forms.RadioButton();
            this.rdShowBalloonTyping = new System.Windows.Forms.RadioButton();
            this.grAlert = new System.Windows.Forms.GroupBox();
            this.chkEnableAlert = new System.Windows.Forms.CheckBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.grAlertWhen = new System.Windows.Forms.GroupBox();
            this.lsAlertMeWhen = new System.Windows.Forms.ListBox();
            this.lbAlertMe = new System.Windows.Forms.Label();
            this.chkShowMessageAlert = new System.Windows.Forms.CheckBox();
            this.chkPlayingAlert = new System.Windows.Forms.CheckBox();
            this.txtURLSoundAlert = new System.Windows.Forms.TextBox();
            this.btPlaySoundAlert = new System.Windows.Forms.Button();
            this.btBrowseAlert = new System.Windows.Forms.Button();
            this.chkFlashingAlert = new System.Windows.Forms.CheckBox();
            this.chkShowMessageAlertBottom = new System.Windows.Forms.CheckBox();
            this.chkShowIconAlert = new System.Windows.Forms.CheckBox();
            this.grAudio = new System.Windows.Forms.GroupBox();
            this.lbQuanlity = new System.Windows.Forms.Label();
            this.grMicroPhone = new System.Windows.Forms.GroupBox();
            this.lbVolumeMicro = new System.Windows.Forms.Label();
            this.lbDeviceMicro = new System.Windows.Forms.Label();
            this.grSpeaker = new System.Windows.Forms.GroupBox();
            this.lbVolumeSpeaker = new System.Windows.Forms.Label();
            this.lbDeviceSpeaker = new System.Windows.Forms.Label();
            this.grRingstone = new System.Windows.Forms.GroupBox();
            this.chkPlayRingstone = new System.Windows.Forms.CheckBox();
            this.lbFileRengstone = new System.Windows.Forms.Label();
            this.txtFileRingstone = new System.Windows.Forms.TextBox();
            this.btBrowseRingstone = new System.Windows.Forms.Button();
            this.grVideo = new System.Windows.Forms.GroupBox();
            this.lbQualityVideo = new System.Windows.Forms.Label();
            this.lbWebCamVideo = new System.Windows.Forms.Label();
            this.grAutoVideo = new System.Windows.Forms.GroupBox();
            this.rdNoOneAuto = new System.Windows.Forms.RadioButton();
            this.rdPeopleAuto = new System.Windows.Forms.RadioButton();
            this.grShowVideo = new System.Windows.Forms.GroupBox();
            this.rdNoOneShow = new System.Windows.Forms.RadioButton();
            this.rdPeopleShow = new System.Windows.Forms.RadioButton();
            this.grFile = new System.Windows.Forms.GroupBox();
            this.grSaveFile = new System.Windows.Forms.GroupBox();
            this.lbThisFolder = new System.Windows.Forms.Label();
            this.txtThisFolder = new System.Windows.Forms.TextBox();
            this.btBrowseThisFile = new System.Windows.Forms.Button();
            this.chkCreateFolderOnChat = new System.Windows.Forms.CheckBox();
            this.chkCreateFolderMyChat = new System.Windows.Forms.CheckBox();
            this.chkCreateFolderOnSender = new System.Windows.Forms.CheckBox();
            this.grVirusScanFile = new System.Windows.Forms.GroupBox();
            this.chkVirusScanFile = new System.Windows.Forms.CheckBox();
            this.txtVirusScaner = new System.Windows.Forms.TextBox();
            this.btBrowseVisrusFile = new System.Windows.Forms.Button();
            this.grAcceptingFile = new System.Windows.Forms.GroupBox();
            this.lbUserContactList = new System.Windows.Forms.Label();
            this.cbUserOnContactFile = new System.Windows.Forms.ComboBox();
            this.lbUserNotContactList = new System.Windows.Forms.Label();
            this.cbUserNotOnContactFile = new System.Windows.Forms.ComboBox();
            this.grOtherOptionFile = new System.Windows.Forms.GroupBox();
            this.chkMinFileTransfer = new System.Windows.Forms.CheckBox();
            this.chkCloseFileTransfer = new System.Windows.Forms.CheckBox();
            this.grAccountIcon = new System.Windows.Forms.GroupBox();
            this.grNorlefen = new System.Windows.Forms.GroupBox();
            this.lbWelcome = new System.Windows.Forms.Label();
            this.lbNickNameAccount = new System.Windows.Forms.Label();
            this.txtNickName = new System.Windows.Forms.TextBox();
            this.lbGraphichAccount = new System.Windows.Forms.Label();
            this.rdDefaulAccIcon = new System.Windows.Forms.RadioButton();
            this.rdOtherAccIcon = new System.Windows.Forms.RadioButton();
            this.rdDoNotAccIcon = new System.Windows.Forms.RadioButton();
            this.lvAccountIcon = new System.Windows.Forms.ListView();
            this.pbAccountIcon = new System.Windows.Forms.PictureBox();
            this.btAddAvatar = new System.Windows.Forms.Button();
            this.btRemoveAvatar = new System.Windows.Forms.Button();
            this.ttValidData = new System.Windows.Forms.ToolTip(this.components);
            this.ilAccountIcon = new System.Windows.Forms.ImageList(this.components);
            this.ofdSettingPreference = new System.Windows.Forms.OpenFileDialog();
            this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.tabControlSettings.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.tabPage4.SuspendLayout();
            this.tabPage5.SuspendLayout();
            this.tabPage6.SuspendLayout();
            this.tabPage7.SuspendLayout();
            this.tabPage8.SuspendLayout();
            this.tabPage9.SuspendLayout();
            this.tabPage10.SuspendLayout();
            this.tabPage11.SuspendLayout();
            this.tabPage12.SuspendLayout();
            this.tabPage13.SuspendLayout();
            this.tabPage14.SuspendLayout();
            this.tabPage15.SuspendLayout();
            this.tabPage16.SuspendLayout();
            this.tabPage17.SuspendLayout();
            this.tabPage18.SuspendLayout();
            this.grConnection.SuspendLayout();
            this.grYahoo.SuspendLayout();
            this.grProxyOptionsYahoo.SuspendLayout();
            this.grYahooJapan.SuspendLayout();
            this.grProxyOptionsYahooJapan.SuspendLayout();
            this.grMSN.SuspendLayout();
            this.grProxyOptionsMSN.SuspendLayout();
            this.grGoogle.SuspendLayout();
            this.grSubGoogle.SuspendLayout();
            this.grICQ.SuspendLayout();
            this.grProxyOptionsICQ.SuspendLayout();
            this.grAIM.SuspendLayout();
            this.grProxyOptionsAIM.SuspendLayout();
            this.grSkype.SuspendLayout();
            this.grArchive.SuspendLayout();
            this.grPlugins.SuspendLayout();
            this.tabPlugin.SuspendLayout();
            this.tabDescription.SuspendLayout();
            this.tabDetails.SuspendLayout();
            this.grPOP3.SuspendLayout();
            this.grTyping.SuspendLayout();
            this.grAlert.SuspendLayout();
            this.panel1.SuspendLayout();
            this.grAlertWhen.SuspendLayout();
            this.grAudio.SuspendLayout();
            this.grMicroPhone.SuspendLayout();
            this.grSpeaker.SuspendLayout();
            this.grRingstone.SuspendLayout();
            this.grVideo.SuspendLayout();
            this.grAutoVideo.SuspendLayout();
            this.grShowVideo.SuspendLayout();
            this.grFile.SuspendLayout();
            this.grSaveFile.SuspendLayout();
            this.grVirusScanFile.SuspendLayout();
            this.grAcceptingFile.SuspendLayout();
            this.grOtherOptionFile.SuspendLayout();
            this.grAccountIcon.SuspendLayout();
            this.grNorlefen.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.domStartPort)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.domEndPort)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbAccountIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // tvSettings
            // 
            this.tvSettings.HideSelection = false;
            this.tvSettings.Location = new System.Drawing.Point(10, 19);
            this.tvSettings.Name = "tvSettings";
            treeNode1.Name = "ndYahooGlobal";
            treeNode1.Text = "Yahoo";
            treeNode2.Name = "ndYahooJapan";
            treeNode2.Text = "Yahoo Japan";
            treeNode3.Name = "ndYahoo";
            treeNode3.Text = "Yahoo";
            treeNode4.Name = "ndMSN";
            treeNode4.Text = "MSN";
            treeNode5.Name = "ndGoogle";
            treeNode5.Text = "Google";
            treeNode6.Name = "ndICQ";
            treeNode6.Text = "ICQ";
            treeNode7.Name = "ndAIM";
            treeNode7.Text = "AIM";
            treeNode8.Name = "ndSkype";
            treeNode8.Text = "Skype";
            treeNode9.Name = "ndConnection";
            treeNode9.Text = "Network Connection";
            treeNode10.Name = "ndArchive";
            treeNode10.Text = "Archive";
            treeNode11.Name = "ndPlugins";
            treeNode11.Text = "Plugins";
            treeNode12.Name = "ndPOP3";
            treeNode12.Text = "POP3 Mail";
            treeNode13.Name = "ndTyping";
            treeNode13.Text = "Typing Notification";
            treeNode14.Name = "ndAlert";
            treeNode14.Text = "Alert & Sounds";
            treeNode15.Name = "ndAudio";
            treeNode15.Text = "Audio";
            treeNode16.Name = "ndVideo";
            treeNode16.Text = "Video";
            treeNode17.Name = "ndFile";
            treeNode17.Text = "File Transfer";
            treeNode18.Name = "ndAccountIcon";
            treeNode18.Text = "Account Icons";
            treeNode19.Name = "ndPreference";
            treeNode19.Text = "Preference";
            this.tvSettings.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
            treeNode19});
            this.tvSettings.Size = new System.Drawing.Size(160, 405);
            this.tvSettings.TabIndex = 0;
            this.tvSettings.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvSettings_AfterSelect);
            // 
            // tabControlSettings
            // 
            this.tabControlSettings.Controls.Add(this.tabPage1);
            this.tabControlSettings.Controls.Add(this.tabPage2);
            this.tabControlSettings.Controls.Add(this.tabPage3);
            this.tabControlSettings.Controls.Add(this.tabPage4);
            this.tabControlSettings.Controls.Add(this.tabPage5);
            this.tabControlSettings.Controls.Add(this.tabPage6);
            this.tabControlSettings.Controls.Add(this.tabPage7);
            this.tabControlSettings.Controls.Add(this.tabPage8);
            this.tabControlSettings.Controls.Add(this.tabPage9);
            this.tabControlSettings.Controls.Add(this.tabPage10);
            this.tabControlSettings.Controls.Add(this.tabPage11);
            this.tabControlSettings.Controls.Add(this.tabPage12);
            this.tabControlSettings.Controls.Add(this.tabPage13);
            this.tabControlSettings.Controls.Add(this.tabPage14);
            this.tabControlSettings.Controls.Add(this.tabPage15);
            this.tabControlSettings.Controls.Add(this.tabPage16);
            this.tabControlSettings.Controls.Add(this.tabPage17);
            this.tabControlSettings.Controls.Add(this.tabPage18);
            this.tabControlSettings.Location = new System.Drawing.Point(176, 12);
            this.tabControlSettings.Name = "tabControlSettings";
            this.tabControlSettings.Size = new System.Drawing.Size(530, 440);
            this.tabControlSettings.TabIndex = 1;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.grConnection);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(522, 414);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "tabPage1";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.grYahoo);
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(522, 414);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "tabPage2";
            this.tabPage2.UseVisualStyleBackColor = true;
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.grYahooJapan);
            this.tabPage3.Location = new System.Drawing.Point(4, 22);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage3.Size = new System.Drawing.Size(522, 414);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "tabPage3";
            this.tabPage3.UseVisualStyleBackColor = true;
            // 
            // tabPage4
            // 
            this.tabPage4.Controls.Add(this.grMSN);
            this.tabPage4.Location = new System.Drawing.Point(4, 22);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage4.Size = new System.Drawing.Size(522, 414);
            this.tabPage4.TabIndex = 3;
            this.tabPage4.Text = "tabPage4";
            this.tabPage4.UseVisualStyleBackColor = true;
            // 
            // tabPage5
            // 
            this.tabPage5.Controls.Add(this.grGoogle);
            this.tabPage5.Location = new System.Drawing.Point(4, 22);
            this.tabPage5.Name = "tabPage5";
            this.tabPage5.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage5.Size = new System.Drawing.Size(522, 414);
            this.tabPage5.TabIndex = 4;
            this.tabPage5.Text = "tabPage5";
            this.tabPage5.UseVisualStyleBackColor = true;
            // 
            // tabPage6
            // 
            this.tabPage6.Controls.Add(this.grICQ);
            this.tabPage6.Location = new System.Drawing.Point(4, 22);
            this.tabPage6.Name = "tabPage6";
            this.tabPage6.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage6.Size = new System.Drawing.Size(522, 414);
            this.tabPage6.TabIndex = 5;
            this.tabPage6.Text = "tabPage6";
            this.tabPage6.UseVisualStyleBackColor = true;
            // 
            // tabPage7
            // 
            this.tabPage7.Controls.Add(this.grAIM);
            this.tabPage7.Location = new System.Drawing.Point(4, 22);
            this.tabPage7.Name = "tabPage7";
            this.tabPage7.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage7.Size = new System.Drawing.Size(522, 414);
            this.tabPage7.TabIndex = 6;
            this.tabPage7.Text = "tabPage7";
            this.tabPage7.UseVisualStyleBackColor = true;
            // 
            // tabPage8
            // 
            this.tabPage8.Controls.Add(this.grSkype);
            this.tabPage8.Location = new System.Drawing.Point(4, 22);
            this.tabPage8.Name = "tabPage8";
            this.tabPage8.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage8.Size = new System.Drawing.Size(522, 414);
            this.tabPage8.TabIndex = 7;
            this.tabPage8.Text = "tabPage8";
            this.tabPage8.UseVisualStyleBackColor = true;
            // 
            // tabPage9
            // 
            this.tabPage9.Controls.Add(this.grArchive);
            this.tabPage9.Location = new System.Drawing.Point(4, 22);
            this.tabPage9.Name = "tabPage9";
            this.tabPage9.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage9.Size = new System.Drawing.Size(522, 414);
            this.tabPage9.TabIndex = 8;
            this.tabPage9.Text = "tabPage9";
            this.tabPage9.UseVisualStyleBackColor = true;
            // 
            // tabPage10
            // 
            this.tabPage10.Controls.Add(this.grPlugins);
            this.tabPage10.Location = new System.Drawing.Point(4, 22);
            this.tabPage10.Name = "tabPage10";
            this.tabPage10.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage10.Size = new System.Drawing.Size(522, 414);
            this.tabPage10.TabIndex = 9;
            this.tabPage10.Text = "tabPage10";
            this.tabPage10.UseVisualStyleBackColor = true;
            // 
            // tabPage11
            // 
            this.tabPage11.Controls.Add(this.grPOP3);
            this.tabPage11.Location = new System.Drawing.Point(4, 22);
            this.tabPage11.Name = "tabPage11";
            this.tabPage11.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage11.Size = new System.Drawing.Size(522, 414);
            this.tabPage11.TabIndex = 10;
            this.tabPage11.Text = "tabPage11";
            this.tabPage11.UseVisualStyleBackColor = true;
            // 
            // tabPage12
            // 
            this.tabPage12.Controls.Add(this.grTyping);
            this.tabPage12.Location = new System.Drawing.Point(4, 22);
            this.tabPage12.Name = "tabPage12";
            this.tabPage12.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage12.Size = new System.Drawing.Size(522, 414);
            this.tabPage12.TabIndex = 11;
            this.tabPage12.Text = "tabPage12";
            this.tabPage12.UseVisualStyleBackColor = true;
            // 
            // tabPage13
            // 
            this.tabPage13.Controls.Add(this.grAlert);
            this.tabPage13.Location = new System.Drawing.Point(4, 22);
            this.tabPage13.Name = "tabPage13";
            this.tabPage13.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage13.Size = new System.Drawing.Size(522, 414);
            this.tabPage13.TabIndex = 12;
            this.tabPage13.Text = "tabPage13";
            this.tabPage13.UseVisualStyleBackColor = true;
            // 
            // tabPage14
            // 
            this.tabPage14.Controls.Add(this.grAudio);
            this.tabPage14.Location = new System.Drawing.Point(4, 22);
            this.tabPage14.Name = "tabPage14";
            this.tabPage14.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage14.Size = new System.Drawing.Size(522, 414);
            this.tabPage14.TabIndex = 13;
            this.tabPage14.Text = "tabPage14";
            this.tabPage14.UseVisualStyleBackColor = true;
            // 
            // tabPage15
            // 
            this.tabPage15.Controls.Add(this.grVideo);
            this.tabPage15.Location = new System.Drawing.Point(4, 22);
            this.tabPage15.Name = "tabPage15";
            this.tabPage15.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage15.Size = new System.Drawing.Size(522, 414);
            this.tabPage15.TabIndex = 14;
            this.tabPage15.Text = "tabPage15";
            this.tabPage15.UseVisualStyleBackColor = true;
            // 
            // tabPage16
            // 
            this.tabPage16.Controls.Add(this.grFile);
            this.tabPage16.Location = new System.Drawing.Point(4, 22);
            this.tabPage16.Name = "tabPage16";
            this.tabPage16.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage16.Size = new System.Drawing.Size(522, 414);
            this.tabPage16.TabIndex = 15;
            this.tabPage16.Text = "tabPage16";
            this.tabPage16.UseVisualStyleBackColor = true;
            // 
            // tabPage17
            // 
            this.tabPage17.Location = new System.Drawing.Point(4, 22);
            this.tabPage17.Name = "tabPage17";
            this.tabPage17.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage17.Size = new System.Drawing.Size(522, 414);
            this.tabPage17.TabIndex = 16;
            this.tabPage17.Text = "tabPage17";
            this.tabPage17.UseVisualStyleBackColor = true;
            // 
            // tabPage18
            // 
            this.tabPage18.Controls.Add(this.grAccountIcon);
            this.tabPage18.Location = new System.Drawing.Point(4, 22);
            this.tabPage18.Name = "tabPage18";
            this.tabPage18.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage18.Size = new System.Drawing.Size(522, 414);
            this.tabPage18.TabIndex = 17;
            this.tabPage18.Text = "tabPage18";
            this.tabPage18.UseVisualStyleBackColor = true;
            // 
            // btNetSave
            // 
            this.btNetSave.Enabled = false;
            this.btNetSave.Location = new System.Drawing.Point(440, 435);
            this.btNetSave.Name = "btNetSave";
            this.btNetSave.Size = new System.Drawing.Size(80, 23);
            this.btNetSave.TabIndex = 2;
            this.btNetSave.Text = "Save";
            this.btNetSave.UseVisualStyleBackColor = true;
            this.btNetSave.Click += new System.EventHandler(this.btNetSave_Click);
            // 
            // btNetCancel
            // 
            this.btNetCancel.Location = new System.Drawing.Point(528, 435);
            this.btNetCancel.Name = "btNetCancel";
            this.btNetCancel.Size = new System.Drawing.Size(80, 23);
            this.btNetCancel.TabIndex = 3;
            this.btNetCancel.Text = "Cancel";
            this.btNetCancel.UseVisualStyleBackColor = true;
            this.btNetCancel.Click += new System.EventHandler(this.btNetCancel_Click);
            // 
            // btNetClose
            // 
            this.btNetClose.Location = new System.Drawing.Point(616, 435);
            this.btNetClose.Name = "btNetClose";
            this.btNetClose.Size = new System.Drawing.Size(80, 23);
            this.btNetClose.TabIndex = 4;
            this.btNetClose.Text = "Close";
            this.btNetClose.UseVisualStyleBackColor = true;
            this.btNetClose.Click += new System.EventHandler(this.btNetClose_Click);
            // 
            // btBackFirstTime
            // 
            this.btBackFirstTime.Enabled = false;
            this.btBackFirstTime.Location = new System.Drawing.Point(440, 435);
            this.btBackFirstTime.Name = "btBackFirstTime";
            this.btBackFirstTime.Size = new System.Drawing.Size(80, 23);
            this.btBackFirstTime.TabIndex = 5;
            this.btBackFirstTime.Text = "< Back";
            this.btBackFirstTime.UseVisualStyleBackColor = true;
            this.btBackFirstTime.Visible = false;
            // 
            // btNextFirstTime
            // 
            this.btNextFirstTime.Enabled = false;
            this.btNextFirstTime.Location = new System.Drawing.Point(528, 435);
            this.btNextFirstTime.Name = "btNextFirstTime";
            this.btNextFirstTime.Size = new System.Drawing.Size(80, 23);
            this.btNextFirstTime.TabIndex = 6;
            this.btNextFirstTime.Text = "Next >";
            this.btNextFirstTime.UseVisualStyleBackColor = true;
            this.btNextFirstTime.Visible = false;
            this.btNextFirstTime.Click += new System.EventHandler(this.btNextFirstTime_Click);
            // 
            // btCancelFirstTime
            // 
            this.btCancelFirstTime.Location = new System.Drawing.Point(616, 435);
            this.btCancelFirstTime.Name = "btCancelFirstTime";
            this.btCancelFirstTime.Size = new System.Drawing.Size(80, 23);
            this.btCancelFirstTime.TabIndex = 7;
            this.btCancelFirstTime.Text = "Cancel";
            this.btCancelFirstTime.UseVisualStyleBackColor = true;
            this.btCancelFirstTime.Visible = false;
            this.btCancelFirstTime.Click += new System.EventHandler(this.btCancelFirstTime_Click);
            // 
            // grConnection
            // 
            this.grConnection.Controls.Add(this.lbIPAddress);
            this.grConnection.Controls.Add(this.chkAutodetect);
            this.grConnection.Controls.Add(this.lbPublicIP);
            this.grConnection.Controls.Add(this.txtPublicIP);
            this.grConnection.Controls.Add(this.lbPortNetwork);
            this.grConnection.Controls.Add(this.chkManual);
            this.grConnection.Controls.Add(this.lbStartPort);
            this.grConnection.Controls.Add(this.domStartPort);
            this.grConnection.Controls.Add(this.lbEndPort);
            this.grConnection.Controls.Add(this.domEndPort);
            this.grConnection.Controls.Add(this.lbProxyNetwork);
            this.grConnection.Controls.Add(this.lbProxyTypeNetwork);
            this.grConnection.Controls.Add(this.cbNetProxyTpe);
            this.grConnection.Controls.Add(this.lbHostProxyNetwork);
            this.grConnection.Controls.Add(this.txtNetHost);
            this.grConnection.Controls.Add(this.lbPortProxyNetwork);
            this.grConnection.Controls.Add(this.maskNetPort);
            this.grConnection.Controls.Add(this.cbNetworkAuthen);
            this.grConnection.Controls.Add(this.lbUserProxyNetwork);
            this.grConnection.Controls.Add(this.txtNetUser);
            this.grConnection.Controls.Add(this.lbPassProxyNetwork);
            this.grConnection.Controls.Add(this.txtNetPass);
            this.grConnection.Location = new System.Drawing.Point(0, 0);
            this.grConnection.Name = "grConnection";
            this.grConnection.Size = new System.Drawing.Size(520, 415);
            this.grConnection.TabIndex = 0;
            this.grConnection.TabStop = false;
            this.grConnection.Text = "Network Connection";
            // 
            // lbIPAddress
            // 
            this.lbIPAddress.AutoSize = true;
            this.lbIPAddress.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbIPAddress.Location = new System.Drawing.Point(12, 24);
            this.lbIPAddress.Name = "lbIPAddress";
            this.lbIPAddress.Size = new System.Drawing.Size(66, 13);
            this.lbIPAddress.TabIndex = 0;
            this.lbIPAddress.Text = "IP Address";
            // 
            // chkAutodetect
            // 
            this.chkAutodetect.AutoSize = true;
            this.chkAutodetect.Checked = true;
            this.chkAutodetect.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAutodetect.Location = new System.Drawing.Point(30, 46);
            this.chkAutodetect.Name = "chkAutodetect";
            this.chkAutodetect.Size = new System.Drawing.Size(160, 17);
            this.chkAutodetect.TabIndex = 1;
            this.chkAutodetect.Text = "Auto-detect IP address";
            this.chkAutodetect.UseVisualStyleBackColor = true;
            this.chkAutodetect.CheckedChanged += new System.EventHandler(this.chkAutodetect_CheckedChanged);
            // 
            // lbPublicIP
            // 
            this.lbPublicIP.AutoSize = true;
            this.lbPublicIP.Location = new System.Drawing.Point(30, 74);
            this.lbPublicIP.Name = "lbPublicIP";
            this.lbPublicIP.Size = new System.Drawing.Size(66, 13);
            this.lbPublicIP.TabIndex = 2;
            this.lbPublicIP.Text = "Public IP:";
            // 
            // txtPublicIP
            // 
            this.txtPublicIP.Enabled = false;
            this.txtPublicIP.Location = new System.Drawing.Point(140, 71);
            this.txtPublicIP.MaxLength = 150;
            this.txtPublicIP.Name = "txtPublicIP";
            this.txtPublicIP.Size = new System.Drawing.Size(200, 20);
            this.txtPublicIP.TabIndex = 3;
            this.txtPublicIP.TextChanged += new System.EventHandler(this.txtPublicIP_TextChanged);
            this.txtPublicIP.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPublicIP_KeyPress);
            // 
            // lbPortNetwork
            // 
            this.lbPortNetwork.AutoSize = true;
            this.lbPortNetwork.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbPortNetwork.Location = new System.Drawing.Point(12, 106);
            this.lbPortNetwork.Name = "lbPortNetwork";
            this.lbPortNetwork.Size = new System.Drawing.Size(35, 13);
            this.lbPortNetwork.TabIndex = 4;
            this.lbPortNetwork.Text = "Ports";
            // 
            // chkManual
            // 
            this.chkManual.AutoSize = true;
            this.chkManual.Location = new System.Drawing.Point(30, 128);
            this.chkManual.Name = "chkManual";
            this.chkManual.Size = new System.Drawing.Size(141, 17);
            this.chkManual.TabIndex = 5;
            this.chkManual.Text = "Use this port range";
            this.chkManual.UseVisualStyleBackColor = true;
            this.chkManual.CheckedChanged += new System.EventHandler(this.chkManual_CheckedChanged);
            // 
            // lbStartPort
            // 
            this.lbStartPort.AutoSize = true;
            this.lbStartPort.Location = new System.Drawing.Point(30, 156);
            this.lbStartPort.Name = "lbStartPort";
            this.lbStartPort.Size = new System.Drawing.Size(72, 13);
            this.lbStartPort.TabIndex = 6;
            this.lbStartPort.Text = "Start port:";
            // 
            // domStartPort
            // 
            this.domStartPort.Enabled = false;
            this.domStartPort.Location = new System.Drawing.Point(140, 154);
            this.domStartPort.Maximum = new decimal(new int[] {
            32767,
            0,
            0,
            0});
            this.domStartPort.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.domStartPort.Name = "domStartPort";
            this.domStartPort.Size = new System.Drawing.Size(70, 20);
            this.domStartPort.TabIndex = 7;
            this.domStartPort.Value = new decimal(new int[] {
            5000,
            0,
            0,
            0});
            this.domStartPort.ValueChanged += new System.EventHandler(this.domStartPort_ValueChanged);
            // 
            // lbEndPort
            // 
            this.lbEndPort.AutoSize = true;
            this.lbEndPort.Location = new System.Drawing.Point(230, 156);
            this.lbEndPort.Name = "lbEndPort";
            this.lbEndPort.Size = new System.Drawing.Size(59, 13);
            this.lbEndPort.TabIndex = 8;
            this.lbEndPort.Text = "End port:";
            // 
            // domEndPort
            // 
            this.domEndPort.Enabled = false;
            this.domEndPort.Location = new System.Drawing.Point(300, 154);
            this.domEndPort.Maximum = new decimal(new int[] {
            32767,
            0,
            0,
            0});
            this.domEndPort.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.domEndPort.Name = "domEndPort";
            this.domEndPort.Size = new System.Drawing.Size(70, 20);
            this.domEndPort.TabIndex = 9;
            this.domEndPort.Value = new decimal(new int[] {
            5010,
            0,
            0,
            0});
            this.domEndPort.ValueChanged += new System.EventHandler(this.domEndPort_ValueChanged);
            // 
            // lbProxyNetwork
            // 
            this.lbProxyNetwork.AutoSize = true;
            this.lbProxyNetwork.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbProxyNetwork.Location = new System.Drawing.Point(12, 190);
            this.lbProxyNetwork.Name = "lbProxyNetwork";
            this.lbProxyNetwork.Size = new System.Drawing.Size(35, 13);
            this.lbProxyNetwork.TabIndex = 10;
            this.lbProxyNetwork.Text = "Proxy";
            // 
            // lbProxyTypeNetwork
            // 
            this.lbProxyTypeNetwork.AutoSize = true;
            this.lbProxyTypeNetwork.Location = new System.Drawing.Point(30, 216);
            this.lbProxyTypeNetwork.Name = "lbProxyTypeNetwork";
            this.lbProxyTypeNetwork.Size = new System.Drawing.Size(72, 13);
            this.lbProxyTypeNetwork.TabIndex = 11;
            this.lbProxyTypeNetwork.Text = "Proxy type:";
            // 
            // cbNetProxyTpe
            // 
            this.cbNetProxyTpe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbNetProxyTpe.FormattingEnabled = true;
            this.cbNetProxyTpe.Items.AddRange(new object[] {
            "No Proxy",
            "SOCKS4",
            "SOCKS5",
            "HTTP"});
            this.cbNetProxyTpe.Location = new System.Drawing.Point(140, 213);
            this.cbNetProxyTpe.Name = "cbNetProxyTpe";
            this.cbNetProxyTpe.Size = new System.Drawing.Size(200, 21);
            this.cbNetProxyTpe.TabIndex = 12;
            this.cbNetProxyTpe.SelectedIndexChanged += new System.EventHandler(this.cbNetProxyTpe_SelectedIndexChanged);
            // 
            // lbHostProxyNetwork
            // 
            this.lbHostProxyNetwork.AutoSize = true;
            this.lbHostProxyNetwork.Location = new System.Drawing.Point(30, 246);
            this.lbHostProxyNetwork.Name = "lbHostProxyNetwork";
            this.lbHostProxyNetwork.Size = new System.Drawing.Size(35, 13);
            this.lbHostProxyNetwork.TabIndex = 13;
            this.lbHostProxyNetwork.Text = "Host:";
            // 
            // txtNetHost
            // 
            this.txtNetHost.Enabled = false;
            this.txtNetHost.Location = new System.Drawing.Point(140, 243);
            this.txtNetHost.Name = "txtNetHost";
            this.txtNetHost.Size = new System.Drawing.Size(200, 20);
            this.txtNetHost.TabIndex = 14;
            this.txtNetHost.TextChanged += new System.EventHandler(this.txtNetHost_TextChanged);
            // 
            // lbPortProxyNetwork
            // 
            this.lbPortProxyNetwork.AutoSize = true;
            this.lbPortProxyNetwork.Location = new System.Drawing.Point(350, 246);
            this.lbPortProxyNetwork.Name = "lbPortProxyNetwork";
            this.lbPortProxyNetwork.Size = new System.Drawing.Size(35, 13);
            this.lbPortProxyNetwork.TabIndex = 15;
            this.lbPortProxyNetwork.Text = "Port:";
            // 
            // maskNetPort
            // 
            this.maskNetPort.Enabled = false;
            this.maskNetPort.Location = new System.Drawing.Point(390, 243);
            this.maskNetPort.Mask = "99999";
            this.maskNetPort.Name = "maskNetPort";
            this.maskNetPort.Size = new System.Drawing.Size(60, 20);
            this.maskNetPort.TabIndex = 16;
            this.maskNetPort.ValidatingType = typeof(int);
            this.maskNetPort.TextChanged += new System.EventHandler(this.maskNetPort_TextChanged);
            // 
            // cbNetworkAuthen
            // 
            this.cbNetworkAuthen.AutoSize = true;
            this.cbNetworkAuthen.Enabled = false;
            this.cbNetworkAuthen.Location = new System.Drawing.Point(30, 274);
            this.cbNetworkAuthen.Name = "cbNetworkAuthen";
            this.cbNetworkAuthen.Size = new System.Drawing.Size(110, 17);
            this.cbNetworkAuthen.TabIndex = 17;
            this.cbNetworkAuthen.Text = "Authentication";
            this.cbNetworkAuthen.UseVisualStyleBackColor = true;
            this.cbNetworkAuthen.CheckedChanged += new System.EventHandler(this.cbNetProxyTpe_SelectedIndexChanged);
            // 
            // lbUserProxyNetwork
            // 
            this.lbUserProxyNetwork.AutoSize = true;
            this.lbUserProxyNetwork.Location = new System.Drawing.Point(30, 302);
            this.lbUserProxyNetwork.Name = "lbUserProxyNetwork";
            this.lbUserProxyNetwork.Size = new System.Drawing.Size(35, 13);
            this.lbUserProxyNetwork.TabIndex = 18;
            this.lbUserProxyNetwork.Text = "User:";
            // 
            // txtNetUser
            // 
            this.txtNetUser.Enabled = false;
            this.txtNetUser.Location = new System.Drawing.Point(140, 299);
            this.txtNetUser.Name = "txtNetUser";
            this.txtNetUser.Size = new System.Drawing.Size(200, 20);
            this.txtNetUser.TabIndex = 19;
            this.txtNetUser.TextChanged += new System.EventHandler(this.txtNetUser_TextChanged);
            // 
            // lbPassProxyNetwork
            // 
            this.lbPassProxyNetwork.AutoSize = true;
            this.lbPassProxyNetwork.Location = new System.Drawing.Point(30, 330);
            this.lbPassProxyNetwork.Name = "lbPassProxyNetwork";
            this.lbPassProxyNetwork.Size = new System.Drawing.Size(59, 13);
            this.lbPassProxyNetwork.TabIndex = 20;
            this.lbPassProxyNetwork.Text = "Password:";
            // 
            // txtNetPass
            // 
            this.txtNetPass.Enabled = false;
            this.txtNetPass.Location = new System.Drawing.Point(140, 327);
            this.txtNetPass.Name = "txtNetPass";
            this.txtNetPass.PasswordChar = '*';
            this.txtNetPass.Size = new System.Drawing.Size(200, 20);
            this.txtNetPass.TabIndex = 21;
            this.txtNetPass.TextChanged += new System.EventHandler(this.txtNetPass_TextChanged);
            // 
            // grYahoo
            // 
            this.grYahoo.Controls.Add(this.lbYahooOptions);
            this.grYahoo.Controls.Add(this.lbPagerHostYahoo);
            this.grYahoo.Controls.Add(this.txtPagerHost);
            this.grYahoo.Controls.Add(this.lbPagerPortYahoo);
            this.grYahoo.Controls.Add(this.maskPagerPort);
            this.grYahoo.Controls.Add(this.lbFileHostYahoo);
            this.grYahoo.Controls.Add(this.txtFileHost);
            this.grYahoo.Controls.Add(this.lbFilePortYahoo);
            this.grYahoo.Controls.Add(this.maskFilePort);
            this.grYahoo.Controls.Add(this.lbChatRoomYahoo);
            this.grYahoo.Controls.Add(this.txtChatRoom);
            this.grYahoo.Controls.Add(this.lbProxyOptions);
            this.grYahoo.Controls.Add(this.lbProxyTypeYahoo);
            this.grYahoo.Controls.Add(this.cbYahooProxy);
            this.grYahoo.Controls.Add(this.lbHostProxyYahoo);
            this.grYahoo.Controls.Add(this.txtHostProxyYahoo);
            this.grYahoo.Controls.Add(this.lbPortProxyYahoo);
            this.grYahoo.Controls.Add(this.maskPortProxyYahoo);
            this.grYahoo.Controls.Add(this.grProxyOptionsYahoo);
            this.grYahoo.Controls.Add(this.lbAvailablityOption);
            this.grYahoo.Controls.Add(this.chkVoidChat);
            this.grYahoo.Controls.Add(this.chkVideoChat);
            this.grYahoo.Controls.Add(this.chkFileTransfer);
            this.grYahoo.Location = new System.Drawing.Point(0, 0);
            this.grYahoo.Name = "grYahoo";
            this.grYahoo.Size = new System.Drawing.Size(520, 415);
            this.grYahoo.TabIndex = 0;
            this.grYahoo.TabStop = false;
            this.grYahoo.Text = "Yahoo";
            // 
            // lbYahooOptions
            // 
            this.lbYahooOptions.AutoSize = true;
            this.lbYahooOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbYahooOptions.Location = new System.Drawing.Point(12, 20);
            this.lbYahooOptions.Name = "lbYahooOptions";
            this.lbYahooOptions.Size = new System.Drawing.Size(84, 13);
            this.lbYahooOptions.TabIndex = 0;
            this.lbYahooOptions.Text = "Yahoo Options";
            // 
            // lbPagerHostYahoo
            // 
            this.lbPagerHostYahoo.AutoSize = true;
            this.lbPagerHostYahoo.Location = new System.Drawing.Point(30, 46);
            this.lbPagerHostYahoo.Name = "lbPagerHostYahoo";
            this.lbPagerHostYahoo.Size = new System.Drawing.Size(72, 13);
            this.lbPagerHostYahoo.TabIndex = 1;
            this.lbPagerHostYahoo.Text = "Pager host:";
            // 
            // txtPagerHost
            // 
            this.txtPagerHost.Location = new System.Drawing.Point(150, 43);
            this.txtPagerHost.Name = "txtPagerHost";
            this.txtPagerHost.Size = new System.Drawing.Size(200, 20);
            this.txtPagerHost.TabIndex = 2;
            this.txtPagerHost.Text = "scs.msg.yahoo.com";
            this.txtPagerHost.TextChanged += new System.EventHandler(this.txtPagerHost_TextChanged);
            // 
            // lbPagerPortYahoo
            // 
            this.lbPagerPortYahoo.AutoSize = true;
            this.lbPagerPortYahoo.Location = new System.Drawing.Point(30, 74);
            this.lbPagerPortYahoo.Name = "lbPagerPortYahoo";
            this.lbPagerPortYahoo.Size = new System.Drawing.Size(72, 13);
            this.lbPagerPortYahoo.TabIndex = 3;
            this.lbPagerPortYahoo.Text = "Pager port:";
            // 
            // maskPagerPort
            // 
            this.maskPagerPort.Location = new System.Drawing.Point(150, 71);
            this.maskPagerPort.Mask = "99999";
            this.maskPagerPort.Name = "maskPagerPort";
            this.maskPagerPort.Size = new System.Drawing.Size(60, 20);
            this.maskPagerPort.TabIndex = 4;
            this.maskPagerPort.Text = "5050";
            this.maskPagerPort.ValidatingType = typeof(int);
            this.maskPagerPort.TextChanged += new System.EventHandler(this.textBox1_TextChanged);
            this.maskPagerPort.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPagerPort_TypeValidationCompleted);
            // 
            // lbFileHostYahoo
            // 
            this.lbFileHostYahoo.AutoSize = true;
            this.lbFileHostYahoo.Location = new System.Drawing.Point(30, 102);
            this.lbFileHostYahoo.Name = "lbFileHostYahoo";
            this.lbFileHostYahoo.Size = new System.Drawing.Size(121, 13);
            this.lbFileHostYahoo.TabIndex = 5;
            this.lbFileHostYahoo.Text = "File transfer host:";
            // 
            // txtFileHost
            // 
            this.txtFileHost.Location = new System.Drawing.Point(150, 99);
            this.txtFileHost.Name = "txtFileHost";
            this.txtFileHost.Size = new System.Drawing.Size(200, 20);
            this.txtFileHost.TabIndex = 6;
            this.txtFileHost.Text = "filetransfer.msg.yahoo.com";
            this.txtFileHost.TextChanged += new System.EventHandler(this.txtFileHost_TextChanged);
            // 
            // lbFilePortYahoo
            // 
            this.lbFilePortYahoo.AutoSize = true;
            this.lbFilePortYahoo.Location = new System.Drawing.Point(30, 130);
            this.lbFilePortYahoo.Name = "lbFilePortYahoo";
            this.lbFilePortYahoo.Size = new System.Drawing.Size(121, 13);
            this.lbFilePortYahoo.TabIndex = 7;
            this.lbFilePortYahoo.Text = "File transfer port:";
            // 
            // maskFilePort
            // 
            this.maskFilePort.Location = new System.Drawing.Point(150, 127);
            this.maskFilePort.Mask = "99999";
            this.maskFilePort.Name = "maskFilePort";
            this.maskFilePort.Size = new System.Drawing.Size(60, 20);
            this.maskFilePort.TabIndex = 8;
            this.maskFilePort.Text = "80";
            this.maskFilePort.ValidatingType = typeof(int);
            this.maskFilePort.TextChanged += new System.EventHandler(this.maskFilePort_TextChanged);
            this.maskFilePort.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskFilePort_TypeValidationCompleted);
            // 
            // lbChatRoomYahoo
            // 
            this.lbChatRoomYahoo.AutoSize = true;
            this.lbChatRoomYahoo.Location = new System.Drawing.Point(30, 158);
            this.lbChatRoomYahoo.Name = "lbChatRoomYahoo";
            this.lbChatRoomYahoo.Size = new System.Drawing.Size(121, 13);
            this.lbChatRoomYahoo.TabIndex = 9;
            this.lbChatRoomYahoo.Text = "Chat room location:";
            // 
            // txtChatRoom
            // 
            this.txtChatRoom.Location = new System.Drawing.Point(150, 155);
            this.txtChatRoom.Name = "txtChatRoom";
            this.txtChatRoom.Size = new System.Drawing.Size(200, 20);
            this.txtChatRoom.TabIndex = 10;
            this.txtChatRoom.Text = "us";
            this.txtChatRoom.TextChanged += new System.EventHandler(this.txtChatRoom_TextChanged);
            // 
            // lbProxyOptions
            // 
            this.lbProxyOptions.AutoSize = true;
            this.lbProxyOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbProxyOptions.Location = new System.Drawing.Point(12, 190);
            this.lbProxyOptions.Name = "lbProxyOptions";
            this.lbProxyOptions.Size = new System.Drawing.Size(84, 13);
            this.lbProxyOptions.TabIndex = 11;
            this.lbProxyOptions.Text = "Proxy Options";
            // 
            // lbProxyTypeYahoo
            // 
            this.lbProxyTypeYahoo.AutoSize = true;
            this.lbProxyTypeYahoo.Location = new System.Drawing.Point(30, 216);
            this.lbProxyTypeYahoo.Name = "lbProxyTypeYahoo";
            this.lbProxyTypeYahoo.Size = new System.Drawing.Size(72, 13);
            this.lbProxyTypeYahoo.TabIndex = 12;
            this.lbProxyTypeYahoo.Text = "Proxy type:";
            // 
            // cbYahooProxy
            // 
            this.cbYahooProxy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbYahooProxy.FormattingEnabled = true;
            this.cbYahooProxy.Items.AddRange(new object[] {
            "Use Global Proxy Settings",
            "No Proxy",
            "SOCKS4",
            "SOCKS5",
            "HTTP"});
            this.cbYahooProxy.Location = new System.Drawing.Point(150, 213);
            this.cbYahooProxy.Name = "cbYahooProxy";
            this.cbYahooProxy.Size = new System.Drawing.Size(200, 21);
            this.cbYahooProxy.TabIndex = 13;
            this.cbYahooProxy.SelectedIndexChanged += new System.EventHandler(this.cbYahooProxy_SelectedIndexChanged);
            // 
            // lbHostProxyYahoo
            // 
            this.lbHostProxyYahoo.AutoSize = true;
            this.lbHostProxyYahoo.Location = new System.Drawing.Point(30, 246);
            this.lbHostProxyYahoo.Name = "lbHostProxyYahoo";
            this.lbHostProxyYahoo.Size = new System.Drawing.Size(35, 13);
            this.lbHostProxyYahoo.TabIndex = 14;
            this.lbHostProxyYahoo.Text = "Host:";
            this.lbHostProxyYahoo.Visible = false;
            // 
            // txtHostProxyYahoo
            // 
            this.txtHostProxyYahoo.Location = new System.Drawing.Point(150, 243);
            this.txtHostProxyYahoo.Name = "txtHostProxyYahoo";
            this.txtHostProxyYahoo.Size = new System.Drawing.Size(200, 20);
            this.txtHostProxyYahoo.TabIndex = 15;
            this.txtHostProxyYahoo.Visible = false;
            this.txtHostProxyYahoo.TextChanged += new System.EventHandler(this.textBox1_TextChanged);
            // 
            // lbPortProxyYahoo
            // 
            this.lbPortProxyYahoo.AutoSize = true;
            this.lbPortProxyYahoo.Location = new System.Drawing.Point(360, 246);
            this.lbPortProxyYahoo.Name = "lbPortProxyYahoo";
            this.lbPortProxyYahoo.Size = new System.Drawing.Size(35, 13);
            this.lbPortProxyYahoo.TabIndex = 16;
            this.lbPortProxyYahoo.Text = "Port:";
            this.lbPortProxyYahoo.Visible = false;
            // 
            // maskPortProxyYahoo
            // 
            this.maskPortProxyYahoo.Location = new System.Drawing.Point(400, 243);
            this.maskPortProxyYahoo.Mask = "99999";
            this.maskPortProxyYahoo.Name = "maskPortProxyYahoo";
            this.maskPortProxyYahoo.Size = new System.Drawing.Size(60, 20);
            this.maskPortProxyYahoo.TabIndex = 17;
            this.maskPortProxyYahoo.ValidatingType = typeof(int);
            this.maskPortProxyYahoo.Visible = false;
            this.maskPortProxyYahoo.TextChanged += new System.EventHandler(this.textBox1_TextChanged);
            // 
            // grProxyOptionsYahoo
            // 
            this.grProxyOptionsYahoo.Controls.Add(this.cbYahooAuthentication);
            this.grProxyOptionsYahoo.Controls.Add(this.lbUserProxyYahoo);
            this.grProxyOptionsYahoo.Controls.Add(this.txtUserProxyYahoo);
            this.grProxyOptionsYahoo.Controls.Add(this.lbPasswordProxyYahoo);
            this.grProxyOptionsYahoo.Controls.Add(this.txtPasswordProxyYahoo);
            this.grProxyOptionsYahoo.Location = new System.Drawing.Point(30, 270);
            this.grProxyOptionsYahoo.Name = "grProxyOptionsYahoo";
            this.grProxyOptionsYahoo.Size = new System.Drawing.Size(430, 80);
            this.grProxyOptionsYahoo.TabIndex = 18;
            this.grProxyOptionsYahoo.TabStop = false;
            this.grProxyOptionsYahoo.Visible = false;
            // 
            // cbYahooAuthentication
            // 
            this.cbYahooAuthentication.AutoSize = true;
            this.cbYahooAuthentication.Location = new System.Drawing.Point(10, 18);
            this.cbYahooAuthentication.Name = "cbYahooAuthentication";
            this.cbYahooAuthentication.Size = new System.Drawing.Size(110, 17);
            this.cbYahooAuthentication.TabIndex = 0;
            this.cbYahooAuthentication.Text = "Authentication";
            this.cbYahooAuthentication.UseVisualStyleBackColor = true;
            this.cbYahooAuthentication.CheckedChanged += new System.EventHandler(this.cbYahooAuthentication_CheckedChanged);
            // 
            // lbUserProxyYahoo
            // 
            this.lbUserProxyYahoo.AutoSize = true;
            this.lbUserProxyYahoo.Enabled = false;
            this.lbUserProxyYahoo.Location = new System.Drawing.Point(10, 48);
            this.lbUserProxyYahoo.Name = "lbUserProxyYahoo";
            this.lbUserProxyYahoo.Size = new System.Drawing.Size(35, 13);
            this.lbUserProxyYahoo.TabIndex = 1;
            this.lbUserProxyYahoo.Text = "User:";
            // 
            // txtUserProxyYahoo
            // 
            this.txtUserProxyYahoo.Enabled = false;
            this.txtUserProxyYahoo.Location = new System.Drawing.Point(60, 45);
            this.txtUserProxyYahoo.Name = "txtUserProxyYahoo";
            this.txtUserProxyYahoo.Size = new System.Drawing.Size(130, 20);
            this.txtUserProxyYahoo.TabIndex = 2;
            this.txtUserProxyYahoo.TextChanged += new System.EventHandler(this.textBox1_TextChanged);
            // 
            // lbPasswordProxyYahoo
            // 
            this.lbPasswordProxyYahoo.AutoSize = true;
            this.lbPasswordProxyYahoo.Enabled = false;
            this.lbPasswordProxyYahoo.Location = new System.Drawing.Point(210, 48);
            this.lbPasswordProxyYahoo.Name = "lbPasswordProxyYahoo";
            this.lbPasswordProxyYahoo.Size = new System.Drawing.Size(59, 13);
            this.lbPasswordProxyYahoo.TabIndex = 3;
            this.lbPasswordProxyYahoo.Text = "Password:";
            // 
            // txtPasswordProxyYahoo
            // 
            this.txtPasswordProxyYahoo.Enabled = false;
            this.txtPasswordProxyYahoo.Location = new System.Drawing.Point(280, 45);
            this.txtPasswordProxyYahoo.Name = "txtPasswordProxyYahoo";
            this.txtPasswordProxyYahoo.PasswordChar = '*';
            this.txtPasswordProxyYahoo.Size = new System.Drawing.Size(130, 20);
            this.txtPasswordProxyYahoo.TabIndex = 4;
            this.txtPasswordProxyYahoo.TextChanged += new System.EventHandler(this.textBox1_TextChanged);
            // 
            // lbAvailablityOption
            // 
            this.lbAvailablityOption.AutoSize = true;
            this.lbAvailablityOption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvailablityOption.Location = new System.Drawing.Point(12, 362);
            this.lbAvailablityOption.Name = "lbAvailablityOption";
            this.lbAvailablityOption.Size = new System.Drawing.Size(128, 13);
            this.lbAvailablityOption.TabIndex = 19;
            this.lbAvailablityOption.Text = "Availability Options";
            // 
            // chkVoidChat
            // 
            this.chkVoidChat.AutoSize = true;
            this.chkVoidChat.Location = new System.Drawing.Point(30, 384);
            this.chkVoidChat.Name = "chkVoidChat";
            this.chkVoidChat.Size = new System.Drawing.Size(86, 17);
            this.chkVoidChat.TabIndex = 20;
            this.chkVoidChat.Text = "Voice chat";
            this.chkVoidChat.UseVisualStyleBackColor = true;
            this.chkVoidChat.CheckedChanged += new System.EventHandler(this.chkVoidChat_CheckedChanged);
            // 
            // chkVideoChat
            // 
            this.chkVideoChat.AutoSize = true;
            this.chkVideoChat.Location = new System.Drawing.Point(160, 384);
            this.chkVideoChat.Name = "chkVideoChat";
            this.chkVideoChat.Size = new System.Drawing.Size(86, 17);
            this.chkVideoChat.TabIndex = 21;
            this.chkVideoChat.Text = "Video chat";
            this.chkVideoChat.UseVisualStyleBackColor = true;
            this.chkVideoChat.CheckedChanged += new System.EventHandler(this.chkVideoChat_CheckedChanged);
            // 
            // chkFileTransfer
            // 
            this.chkFileTransfer.AutoSize = true;
            this.chkFileTransfer.Location = new System.Drawing.Point(290, 384);
            this.chkFileTransfer.Name = "chkFileTransfer";
            this.chkFileTransfer.Size = new System.Drawing.Size(104, 17);
            this.chkFileTransfer.TabIndex = 22;
            this.chkFileTransfer.Text = "File transfer";
            this.chkFileTransfer.UseVisualStyleBackColor = true;
            this.chkFileTransfer.CheckedChanged += new System.EventHandler(this.chkFileTransfer_CheckedChanged);
            // 
            // grYahooJapan
            // 
            this.grYahooJapan.Controls.Add(this.lbYahooJapanOptions);
            this.grYahooJapan.Controls.Add(this.lbPageHostYahooJapan);
            this.grYahooJapan.Controls.Add(this.txtPagerHostJapan);
            this.grYahooJapan.Controls.Add(this.lbPagePortYahooJapan);
            this.grYahooJapan.Controls.Add(this.maskPagerPortJapan);
            this.grYahooJapan.Controls.Add(this.lbFileHostYahooJapan);
            this.grYahooJapan.Controls.Add(this.txtFileHostJapan);
            this.grYahooJapan.Controls.Add(this.lbFilePortYahooJapan);
            this.grYahooJapan.Controls.Add(this.maskFilePortJapan);
            this.grYahooJapan.Controls.Add(this.lbChatRoomYahooJapan);
            this.grYahooJapan.Controls.Add(this.txtChatRoomJapan);
            this.grYahooJapan.Controls.Add(this.lbProxyOptionsYahooJapan);
            this.grYahooJapan.Controls.Add(this.lbProxyTypeYahooJapan);
            this.grYahooJapan.Controls.Add(this.cbYahooProxyJapan);
            this.grYahooJapan.Controls.Add(this.lbHostProxyYahooJapan);
            this.grYahooJapan.Controls.Add(this.txtHostProxyYahooJapan);
            this.grYahooJapan.Controls.Add(this.lbPortProxyYahooJapan);
            this.grYahooJapan.Controls.Add(this.maskPortProxyYahooJapan);
            this.grYahooJapan.Controls.Add(this.grProxyOptionsYahooJapan);
            this.grYahooJapan.Controls.Add(this.lbAvaiabilityOption);
            this.grYahooJapan.Controls.Add(this.chkVoidChatJapan);
            this.grYahooJapan.Controls.Add(this.chkVideoChatJapan);
            this.grYahooJapan.Controls.Add(this.chkFileTransferJapan);
            this.grYahooJapan.Location = new System.Drawing.Point(0, 0);
            this.grYahooJapan.Name = "grYahooJapan";
            this.grYahooJapan.Size = new System.Drawing.Size(520, 415);
            this.grYahooJapan.TabIndex = 0;
            this.grYahooJapan.TabStop = false;
            this.grYahooJapan.Text = "Yahoo Japan";
            // 
            // lbYahooJapanOptions
            // 
            this.lbYahooJapanOptions.AutoSize = true;
            this.lbYahooJapanOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbYahooJapanOptions.Location = new System.Drawing.Point(12, 20);
            this.lbYahooJapanOptions.Name = "lbYahooJapanOptions";
            this.lbYahooJapanOptions.Size = new System.Drawing.Size(84, 13);
            this.lbYahooJapanOptions.TabIndex = 0;
            this.lbYahooJapanOptions.Text = "Yahoo Options";
            // 
            // lbPageHostYahooJapan
            // 
            this.lbPageHostYahooJapan.AutoSize = true;
            this.lbPageHostYahooJapan.Location = new System.Drawing.Point(30, 46);
            this.lbPageHostYahooJapan.Name = "lbPageHostYahooJapan";
            this.lbPageHostYahooJapan.Size = new System.Drawing.Size(72, 13);
            this.lbPageHostYahooJapan.TabIndex = 1;
            this.lbPageHostYahooJapan.Text = "Pager host:";
            // 
            // txtPagerHostJapan
            // 
            this.txtPagerHostJapan.Location = new System.Drawing.Point(150, 43);
            this.txtPagerHostJapan.Name = "txtPagerHostJapan";
            this.txtPagerHostJapan.Size = new System.Drawing.Size(200, 20);
            this.txtPagerHostJapan.TabIndex = 2;
            this.txtPagerHostJapan.Text = "cs.yahoo.co.jp";
            this.txtPagerHostJapan.TextChanged += new System.EventHandler(this.txtPagerHostJapan_TextChanged);
            // 
            // lbPagePortYahooJapan
            // 
            this.lbPagePortYahooJapan.AutoSize = true;
            this.lbPagePortYahooJapan.Location = new System.Drawing.Point(30, 74);
            this.lbPagePortYahooJapan.Name = "lbPagePortYahooJapan";
            this.lbPagePortYahooJapan.Size = new System.Drawing.Size(72, 13);
            this.lbPagePortYahooJapan.TabIndex = 3;
            this.lbPagePortYahooJapan.Text = "Pager port:";
            // 
            // maskPagerPortJapan
            // 
            this.maskPagerPortJapan.Location = new System.Drawing.Point(150, 71);
            this.maskPagerPortJapan.Mask = "99999";
            this.maskPagerPortJapan.Name = "maskPagerPortJapan";
            this.maskPagerPortJapan.Size = new System.Drawing.Size(60, 20);
            this.maskPagerPortJapan.TabIndex = 4;
            this.maskPagerPortJapan.Text = "5050";
            this.maskPagerPortJapan.ValidatingType = typeof(int);
            this.maskPagerPortJapan.TextChanged += new System.EventHandler(this.maskPagerPortJapan_TextChanged);
            this.maskPagerPortJapan.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPagerPortJapan_TypeValidationCompleted);
            // 
            // lbFileHostYahooJapan
            // 
            this.lbFileHostYahooJapan.AutoSize = true;
            this.lbFileHostYahooJapan.Location = new System.Drawing.Point(30, 102);
            this.lbFileHostYahooJapan.Name = "lbFileHostYahooJapan";
            this.lbFileHostYahooJapan.Size = new System.Drawing.Size(121, 13);
            this.lbFileHostYahooJapan.TabIndex = 5;
            this.lbFileHostYahooJapan.Text = "File transfer host:";
            // 
            // txtFileHostJapan
            // 
            this.txtFileHostJapan.Location = new System.Drawing.Point(150, 99);
            this.txtFileHostJapan.Name = "txtFileHostJapan";
            this.txtFileHostJapan.Size = new System.Drawing.Size(200, 20);
            this.txtFileHostJapan.TabIndex = 6;
            this.txtFileHostJapan.Text = "filetransfer.msg.yahoo.co.jp";
            this.txtFileHostJapan.TextChanged += new System.EventHandler(this.txtFileHostJapan_TextChanged);
            // 
            // lbFilePortYahooJapan
            // 
            this.lbFilePortYahooJapan.AutoSize = true;
            this.lbFilePortYahooJapan.Location = new System.Drawing.Point(30, 130);
            this.lbFilePortYahooJapan.Name = "lbFilePortYahooJapan";
            this.lbFilePortYahooJapan.Size = new System.Drawing.Size(121, 13);
            this.lbFilePortYahooJapan.TabIndex = 7;
            this.lbFilePortYahooJapan.Text = "File transfer port:";
            // 
            // maskFilePortJapan
            // 
            this.maskFilePortJapan.Location = new System.Drawing.Point(150, 127);
            this.maskFilePortJapan.Mask = "99999";
            this.maskFilePortJapan.Name = "maskFilePortJapan";
            this.maskFilePortJapan.Size = new System.Drawing.Size(60, 20);
            this.maskFilePortJapan.TabIndex = 8;
            this.maskFilePortJapan.Text = "80";
            this.maskFilePortJapan.ValidatingType = typeof(int);
            this.maskFilePortJapan.TextChanged += new System.EventHandler(this.maskFilePortJapan_TextChanged);
            this.maskFilePortJapan.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskFilePortJapan_TypeValidationCompleted);
            // 
            // lbChatRoomYahooJapan
            // 
            this.lbChatRoomYahooJapan.AutoSize = true;
            this.lbChatRoomYahooJapan.Location = new System.Drawing.Point(30, 158);
            this.lbChatRoomYahooJapan.Name = "lbChatRoomYahooJapan";
            this.lbChatRoomYahooJapan.Size = new System.Drawing.Size(121, 13);
            this.lbChatRoomYahooJapan.TabIndex = 9;
            this.lbChatRoomYahooJapan.Text = "Chat room location:";
            // 
            // txtChatRoomJapan
            // 
            this.txtChatRoomJapan.Location = new System.Drawing.Point(150, 155);
            this.txtChatRoomJapan.Name = "txtChatRoomJapan";
            this.txtChatRoomJapan.Size = new System.Drawing.Size(200, 20);
            this.txtChatRoomJapan.TabIndex = 10;
            this.txtChatRoomJapan.Text = "jp";
            this.txtChatRoomJapan.TextChanged += new System.EventHandler(this.txtChatRoomJapan_TextChanged);
            // 
            // lbProxyOptionsYahooJapan
            // 
            this.lbProxyOptionsYahooJapan.AutoSize = true;
            this.lbProxyOptionsYahooJapan.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbProxyOptionsYahooJapan.Location = new System.Drawing.Point(12, 190);
            this.lbProxyOptionsYahooJapan.Name = "lbProxyOptionsYahooJapan";
            this.lbProxyOptionsYahooJapan.Size = new System.Drawing.Size(84, 13);
            this.lbProxyOptionsYahooJapan.TabIndex = 11;
            this.lbProxyOptionsYahooJapan.Text = "Proxy Options";
            // 
            // lbProxyTypeYahooJapan
            // 
            this.lbProxyTypeYahooJapan.AutoSize = true;
            this.lbProxyTypeYahooJapan.Location = new System.Drawing.Point(30, 216);
            this.lbProxyTypeYahooJapan.Name = "lbProxyTypeYahooJapan";
            this.lbProxyTypeYahooJapan.Size = new System.Drawing.Size(72, 13);
            this.lbProxyTypeYahooJapan.TabIndex = 12;
            this.lbProxyTypeYahooJapan.Text = "Proxy type:";
            // 
            // cbYahooProxyJapan
            // 
            this.cbYahooProxyJapan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbYahooProxyJapan.FormattingEnabled = true;
            this.cbYahooProxyJapan.Items.AddRange(new object[] {
            "Use Global Proxy Settings",
            "No Proxy",
            "SOCKS4",
            "SOCKS5",
            "HTTP"});
            this.cbYahooProxyJapan.Location = new System.Drawing.Point(150, 213);
            this.cbYahooProxyJapan.Name = "cbYahooProxyJapan";
            this.cbYahooProxyJapan.Size = new System.Drawing.Size(200, 21);
            this.cbYahooProxyJapan.TabIndex = 13;
            this.cbYahooProxyJapan.SelectedIndexChanged += new System.EventHandler(this.cbYahooProxyJapan_SelectedIndexChanged);
            // 
            // lbHostProxyYahooJapan
            // 
            this.lbHostProxyYahooJapan.AutoSize = true;
            this.lbHostProxyYahooJapan.Location = new System.Drawing.Point(30, 246);
            this.lbHostProxyYahooJapan.Name = "lbHostProxyYahooJapan";
            this.lbHostProxyYahooJapan.Size = new System.Drawing.Size(35, 13);
            this.lbHostProxyYahooJapan.TabIndex = 14;
            this.lbHostProxyYahooJapan.Text = "Host:";
            this.lbHostProxyYahooJapan.Visible = false;
            // 
            // txtHostProxyYahooJapan
            // 
            this.txtHostProxyYahooJapan.Location = new System.Drawing.Point(150, 243);
            this.txtHostProxyYahooJapan.Name = "txtHostProxyYahooJapan";
            this.txtHostProxyYahooJapan.Size = new System.Drawing.Size(200, 20);
            this.txtHostProxyYahooJapan.TabIndex = 15;
            this.txtHostProxyYahooJapan.Visible = false;
            this.txtHostProxyYahooJapan.TextChanged += new System.EventHandler(this.textBox4_TextChanged);
            // 
            // lbPortProxyYahooJapan
            // 
            this.lbPortProxyYahooJapan.AutoSize = true;
            this.lbPortProxyYahooJapan.Location = new System.Drawing.Point(360, 246);
            this.lbPortProxyYahooJapan.Name = "lbPortProxyYahooJapan";
            this.lbPortProxyYahooJapan.Size = new System.Drawing.Size(35, 13);
            this.lbPortProxyYahooJapan.TabIndex = 16;
            this.lbPortProxyYahooJapan.Text = "Port:";
            this.lbPortProxyYahooJapan.Visible = false;
            // 
            // maskPortProxyYahooJapan
            // 
            this.maskPortProxyYahooJapan.Location = new System.Drawing.Point(400, 243);
            this.maskPortProxyYahooJapan.Mask = "99999";
            this.maskPortProxyYahooJapan.Name = "maskPortProxyYahooJapan";
            this.maskPortProxyYahooJapan.Size = new System.Drawing.Size(60, 20);
            this.maskPortProxyYahooJapan.TabIndex = 17;
            this.maskPortProxyYahooJapan.ValidatingType = typeof(int);
            this.maskPortProxyYahooJapan.Visible = false;
            this.maskPortProxyYahooJapan.TextChanged += new System.EventHandler(this.textBox4_TextChanged);
            this.maskPortProxyYahooJapan.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPortProxyYahooJapan_TypeValidationCompleted);
            // 
            // grProxyOptionsYahooJapan
            // 
            this.grProxyOptionsYahooJapan.Controls.Add(this.cbYahooJapanAuthentication);
            this.grProxyOptionsYahooJapan.Controls.Add(this.lbUserProxyYahooJapan);
            this.grProxyOptionsYahooJapan.Controls.Add(this.txtUserProxyYahooJapan);
            this.grProxyOptionsYahooJapan.Controls.Add(this.lbPasswordProxyYahooJapan);
            this.grProxyOptionsYahooJapan.Controls.Add(this.txtPasswordProxyYahooJapan);
            this.grProxyOptionsYahooJapan.Location = new System.Drawing.Point(30, 270);
            this.grProxyOptionsYahooJapan.Name = "grProxyOptionsYahooJapan";
            this.grProxyOptionsYahooJapan.Size = new System.Drawing.Size(430, 80);
            this.grProxyOptionsYahooJapan.TabIndex = 18;
            this.grProxyOptionsYahooJapan.TabStop = false;
            this.grProxyOptionsYahooJapan.Visible = false;
            // 
            // cbYahooJapanAuthentication
            // 
            this.cbYahooJapanAuthentication.AutoSize = true;
            this.cbYahooJapanAuthentication.Location = new System.Drawing.Point(10, 18);
            this.cbYahooJapanAuthentication.Name = "cbYahooJapanAuthentication";
            this.cbYahooJapanAuthentication.Size = new System.Drawing.Size(110, 17);
            this.cbYahooJapanAuthentication.TabIndex = 0;
            this.cbYahooJapanAuthentication.Text = "Authentication";
            this.cbYahooJapanAuthentication.UseVisualStyleBackColor = true;
            this.cbYahooJapanAuthentication.CheckedChanged += new System.EventHandler(this.cbYahooJapanAuthentication_CheckedChanged);
            // 
            // lbUserProxyYahooJapan
            // 
            this.lbUserProxyYahooJapan.AutoSize = true;
            this.lbUserProxyYahooJapan.Enabled = false;
            this.lbUserProxyYahooJapan.Location = new System.Drawing.Point(10, 48);
            this.lbUserProxyYahooJapan.Name = "lbUserProxyYahooJapan";
            this.lbUserProxyYahooJapan.Size = new System.Drawing.Size(35, 13);
            this.lbUserProxyYahooJapan.TabIndex = 1;
            this.lbUserProxyYahooJapan.Text = "User:";
            // 
            // txtUserProxyYahooJapan
            // 
            this.txtUserProxyYahooJapan.Enabled = false;
            this.txtUserProxyYahooJapan.Location = new System.Drawing.Point(60, 45);
            this.txtUserProxyYahooJapan.Name = "txtUserProxyYahooJapan";
            this.txtUserProxyYahooJapan.Size = new System.Drawing.Size(130, 20);
            this.txtUserProxyYahooJapan.TabIndex = 2;
            this.txtUserProxyYahooJapan.TextChanged += new System.EventHandler(this.textBox4_TextChanged);
            // 
            // lbPasswordProxyYahooJapan
            // 
            this.lbPasswordProxyYahooJapan.AutoSize = true;
            this.lbPasswordProxyYahooJapan.Enabled = false;
            this.lbPasswordProxyYahooJapan.Location = new System.Drawing.Point(210, 48);
            this.lbPasswordProxyYahooJapan.Name = "lbPasswordProxyYahooJapan";
            this.lbPasswordProxyYahooJapan.Size = new System.Drawing.Size(59, 13);
            this.lbPasswordProxyYahooJapan.TabIndex = 3;
            this.lbPasswordProxyYahooJapan.Text = "Password:";
            // 
            // txtPasswordProxyYahooJapan
            // 
            this.txtPasswordProxyYahooJapan.Enabled = false;
            this.txtPasswordProxyYahooJapan.Location = new System.Drawing.Point(280, 45);
            this.txtPasswordProxyYahooJapan.Name = "txtPasswordProxyYahooJapan";
            this.txtPasswordProxyYahooJapan.PasswordChar = '*';
            this.txtPasswordProxyYahooJapan.Size = new System.Drawing.Size(130, 20);
            this.txtPasswordProxyYahooJapan.TabIndex = 4;
            this.txtPasswordProxyYahooJapan.TextChanged += new System.EventHandler(this.textBox4_TextChanged);
            // 
            // lbAvaiabilityOption
            // 
            this.lbAvaiabilityOption.AutoSize = true;
            this.lbAvaiabilityOption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvaiabilityOption.Location = new System.Drawing.Point(12, 362);
            this.lbAvaiabilityOption.Name = "lbAvaiabilityOption";
            this.lbAvaiabilityOption.Size = new System.Drawing.Size(128, 13);
            this.lbAvaiabilityOption.TabIndex = 19;
            this.lbAvaiabilityOption.Text = "Availability Options";
            // 
            // chkVoidChatJapan
            // 
            this.chkVoidChatJapan.AutoSize = true;
            this.chkVoidChatJapan.Location = new System.Drawing.Point(30, 384);
            this.chkVoidChatJapan.Name = "chkVoidChatJapan";
            this.chkVoidChatJapan.Size = new System.Drawing.Size(86, 17);
            this.chkVoidChatJapan.TabIndex = 20;
            this.chkVoidChatJapan.Text = "Voice chat";
            this.chkVoidChatJapan.UseVisualStyleBackColor = true;
            this.chkVoidChatJapan.CheckedChanged += new System.EventHandler(this.chkVoidChatJapan_CheckedChanged);
            // 
            // chkVideoChatJapan
            // 
            this.chkVideoChatJapan.AutoSize = true;
            this.chkVideoChatJapan.Location = new System.Drawing.Point(160, 384);
            this.chkVideoChatJapan.Name = "chkVideoChatJapan";
            this.chkVideoChatJapan.Size = new System.Drawing.Size(86, 17);
            this.chkVideoChatJapan.TabIndex = 21;
            this.chkVideoChatJapan.Text = "Video chat";
            this.chkVideoChatJapan.UseVisualStyleBackColor = true;
            this.chkVideoChatJapan.CheckedChanged += new System.EventHandler(this.chkVideoChatJapan_CheckedChanged);
            // 
            // chkFileTransferJapan
            // 
            this.chkFileTransferJapan.AutoSize = true;
            this.chkFileTransferJapan.Location = new System.Drawing.Point(290, 384);
            this.chkFileTransferJapan.Name = "chkFileTransferJapan";
            this.chkFileTransferJapan.Size = new System.Drawing.Size(104, 17);
            this.chkFileTransferJapan.TabIndex = 22;
            this.chkFileTransferJapan.Text = "File transfer";
            this.chkFileTransferJapan.UseVisualStyleBackColor = true;
            this.chkFileTransferJapan.CheckedChanged += new System.EventHandler(this.chkFileTransferJapan_CheckedChanged);
            // 
            // grMSN
            // 
            this.grMSN.Controls.Add(this.lbMSNOption);
            this.grMSN.Controls.Add(this.lbLogServer);
            this.grMSN.Controls.Add(this.txtLogServerMSN);
            this.grMSN.Controls.Add(this.lbPortMSN);
            this.grMSN.Controls.Add(this.maskPortMSN);
            this.grMSN.Controls.Add(this.chkUseHTTPMSN);
            this.grMSN.Controls.Add(this.lbConversation);
            this.grMSN.Controls.Add(this.chkConversation);
            this.grMSN.Controls.Add(this.chkTimeOut);
            this.grMSN.Controls.Add(this.lbProxyOptionsMSN);
            this.grMSN.Controls.Add(this.lbProxyTypeMSN);
            this.grMSN.Controls.Add(this.cbProxyTypeMSN);
            this.grMSN.Controls.Add(this.lbHostProxyMSN);
            this.grMSN.Controls.Add(this.txtHostProxyMSN);
            this.grMSN.Controls.Add(this.lbPortProxyMSN);
            this.grMSN.Controls.Add(this.maskPortProxyMSN);
            this.grMSN.Controls.Add(this.grProxyOptionsMSN);
            this.grMSN.Controls.Add(this.lbAvOptionMSN);
            this.grMSN.Controls.Add(this.chkVoidChatMSN);
            this.grMSN.Controls.Add(this.chkVieoMSN);
            this.grMSN.Controls.Add(this.chkFileMSN);
            this.grMSN.Location = new System.Drawing.Point(0, 0);
            this.grMSN.Name = "grMSN";
            this.grMSN.Size = new System.Drawing.Size(520, 415);
            this.grMSN.TabIndex = 0;
            this.grMSN.TabStop = false;
            this.grMSN.Text = "MSN";
            // 
            // lbMSNOption
            // 
            this.lbMSNOption.AutoSize = true;
            this.lbMSNOption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbMSNOption.Location = new System.Drawing.Point(12, 20);
            this.lbMSNOption.Name = "lbMSNOption";
            this.lbMSNOption.Size = new System.Drawing.Size(72, 13);
            this.lbMSNOption.TabIndex = 0;
            this.lbMSNOption.Text = "MSN Options";
            // 
            // lbLogServer
            // 
            this.lbLogServer.AutoSize = true;
            this.lbLogServer.Location = new System.Drawing.Point(30, 46);
            this.lbLogServer.Name = "lbLogServer";
            this.lbLogServer.Size = new System.Drawing.Size(84, 13);
            this.lbLogServer.TabIndex = 1;
            this.lbLogServer.Text = "Login server:";
            // 
            // txtLogServerMSN
            // 
            this.txtLogServerMSN.Location = new System.Drawing.Point(150, 43);
            this.txtLogServerMSN.Name = "txtLogServerMSN";
            this.txtLogServerMSN.Size = new System.Drawing.Size(200, 20);
            this.txtLogServerMSN.TabIndex = 2;
            this.txtLogServerMSN.Text = "messenger.hotmail.com";
            this.txtLogServerMSN.TextChanged += new System.EventHandler(this.txtLogServerMSN_TextChanged);
            // 
            // lbPortMSN
            // 
            this.lbPortMSN.AutoSize = true;
            this.lbPortMSN.Location = new System.Drawing.Point(360, 46);
            this.lbPortMSN.Name = "lbPortMSN";
            this.lbPortMSN.Size = new System.Drawing.Size(35, 13);
            this.lbPortMSN.TabIndex = 3;
            this.lbPortMSN.Text = "Port:";
            // 
            // maskPortMSN
            // 
            this.maskPortMSN.Location = new System.Drawing.Point(400, 43);
            this.maskPortMSN.Mask = "99999";
            this.maskPortMSN.Name = "maskPortMSN";
            this.maskPortMSN.Size = new System.Drawing.Size(60, 20);
            this.maskPortMSN.TabIndex = 4;
            this.maskPortMSN.Text = "1863";
            this.maskPortMSN.ValidatingType = typeof(int);
            this.maskPortMSN.TextChanged += new System.EventHandler(this.maskPortMSN_TextChanged);
            this.maskPortMSN.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPortMSN_TypeValidationCompleted);
            // 
            // chkUseHTTPMSN
            // 
            this.chkUseHTTPMSN.AutoSize = true;
            this.chkUseHTTPMSN.Location = new System.Drawing.Point(30, 72);
            this.chkUseHTTPMSN.Name = "chkUseHTTPMSN";
            this.chkUseHTTPMSN.Size = new System.Drawing.Size(123, 17);
            this.chkUseHTTPMSN.TabIndex = 5;
            this.chkUseHTTPMSN.Text = "Use HTTP methods";
            this.chkUseHTTPMSN.UseVisualStyleBackColor = true;
            this.chkUseHTTPMSN.CheckedChanged += new System.EventHandler(this.chkUseHTTPMSN_CheckedChanged);
            // 
            // lbConversation
            // 
            this.lbConversation.AutoSize = true;
            this.lbConversation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbConversation.Location = new System.Drawing.Point(12, 104);
            this.lbConversation.Name = "lbConversation";
            this.lbConversation.Size = new System.Drawing.Size(78, 13);
            this.lbConversation.TabIndex = 6;
            this.lbConversation.Text = "Conversation";
            // 
            // chkConversation
            // 
            this.chkConversation.AutoSize = true;
            this.chkConversation.Checked = true;
            this.chkConversation.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkConversation.Location = new System.Drawing.Point(30, 126);
            this.chkConversation.Name = "chkConversation";
            this.chkConversation.Size = new System.Drawing.Size(160, 17);
            this.chkConversation.TabIndex = 7;
            this.chkConversation.Text = "Display closed notices";
            this.chkConversation.UseVisualStyleBackColor = true;
            this.chkConversation.CheckedChanged += new System.EventHandler(this.chkConversation_CheckedChanged);
            // 
            // chkTimeOut
            // 
            this.chkTimeOut.AutoSize = true;
            this.chkTimeOut.Checked = true;
            this.chkTimeOut.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkTimeOut.Location = new System.Drawing.Point(250, 126);
            this.chkTimeOut.Name = "chkTimeOut";
            this.chkTimeOut.Size = new System.Drawing.Size(166, 17);
            this.chkTimeOut.TabIndex = 8;
            this.chkTimeOut.Text = "Display timeout notices";
            this.chkTimeOut.UseVisualStyleBackColor = true;
            this.chkTimeOut.CheckedChanged += new System.EventHandler(this.chkTimeOut_CheckedChanged);
            // 
            // lbProxyOptionsMSN
            // 
            this.lbProxyOptionsMSN.AutoSize = true;
            this.lbProxyOptionsMSN.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbProxyOptionsMSN.Location = new System.Drawing.Point(12, 160);
            this.lbProxyOptionsMSN.Name = "lbProxyOptionsMSN";
            this.lbProxyOptionsMSN.Size = new System.Drawing.Size(84, 13);
            this.lbProxyOptionsMSN.TabIndex = 9;
            this.lbProxyOptionsMSN.Text = "Proxy Options";
            // 
            // lbProxyTypeMSN
            // 
            this.lbProxyTypeMSN.AutoSize = true;
            this.lbProxyTypeMSN.Location = new System.Drawing.Point(30, 186);
            this.lbProxyTypeMSN.Name = "lbProxyTypeMSN";
            this.lbProxyTypeMSN.Size = new System.Drawing.Size(72, 13);
            this.lbProxyTypeMSN.TabIndex = 10;
            this.lbProxyTypeMSN.Text = "Proxy type:";
            // 
            // cbProxyTypeMSN
            // 
            this.cbProxyTypeMSN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbProxyTypeMSN.FormattingEnabled = true;
            this.cbProxyTypeMSN.Items.AddRange(new object[] {
            "Use Global Proxy Settings",
            "No Proxy",
            "SOCKS4",
            "SOCKS5",
            "HTTP"});
            this.cbProxyTypeMSN.Location = new System.Drawing.Point(150, 183);
            this.cbProxyTypeMSN.Name = "cbProxyTypeMSN";
            this.cbProxyTypeMSN.Size = new System.Drawing.Size(200, 21);
            this.cbProxyTypeMSN.TabIndex = 11;
            this.cbProxyTypeMSN.SelectedIndexChanged += new System.EventHandler(this.cbProxyTypeMSN_SelectedIndexChanged);
            // 
            // lbHostProxyMSN
            // 
            this.lbHostProxyMSN.AutoSize = true;
            this.lbHostProxyMSN.Location = new System.Drawing.Point(30, 216);
            this.lbHostProxyMSN.Name = "lbHostProxyMSN";
            this.lbHostProxyMSN.Size = new System.Drawing.Size(35, 13);
            this.lbHostProxyMSN.TabIndex = 12;
            this.lbHostProxyMSN.Text = "Host:";
            this.lbHostProxyMSN.Visible = false;
            // 
            // txtHostProxyMSN
            // 
            this.txtHostProxyMSN.Location = new System.Drawing.Point(150, 213);
            this.txtHostProxyMSN.Name = "txtHostProxyMSN";
            this.txtHostProxyMSN.Size = new System.Drawing.Size(200, 20);
            this.txtHostProxyMSN.TabIndex = 13;
            this.txtHostProxyMSN.Visible = false;
            this.txtHostProxyMSN.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbPortProxyMSN
            // 
            this.lbPortProxyMSN.AutoSize = true;
            this.lbPortProxyMSN.Location = new System.Drawing.Point(360, 216);
            this.lbPortProxyMSN.Name = "lbPortProxyMSN";
            this.lbPortProxyMSN.Size = new System.Drawing.Size(35, 13);
            this.lbPortProxyMSN.TabIndex = 14;
            this.lbPortProxyMSN.Text = "Port:";
            this.lbPortProxyMSN.Visible = false;
            // 
            // maskPortProxyMSN
            // 
            this.maskPortProxyMSN.Location = new System.Drawing.Point(400, 213);
            this.maskPortProxyMSN.Mask = "99999";
            this.maskPortProxyMSN.Name = "maskPortProxyMSN";
            this.maskPortProxyMSN.Size = new System.Drawing.Size(60, 20);
            this.maskPortProxyMSN.TabIndex = 15;
            this.maskPortProxyMSN.ValidatingType = typeof(int);
            this.maskPortProxyMSN.Visible = false;
            this.maskPortProxyMSN.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            this.maskPortProxyMSN.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPortProxyMSN_TypeValidationCompleted);
            // 
            // grProxyOptionsMSN
            // 
            this.grProxyOptionsMSN.Controls.Add(this.cbMSNAuthentication);
            this.grProxyOptionsMSN.Controls.Add(this.lbUserProxyMSN);
            this.grProxyOptionsMSN.Controls.Add(this.txtUserProxyMSN);
            this.grProxyOptionsMSN.Controls.Add(this.lbPasswordProxyMSN);
            this.grProxyOptionsMSN.Controls.Add(this.txtPasswordProxyMSN);
            this.grProxyOptionsMSN.Location = new System.Drawing.Point(30, 240);
            this.grProxyOptionsMSN.Name = "grProxyOptionsMSN";
            this.grProxyOptionsMSN.Size = new System.Drawing.Size(430, 80);
            this.grProxyOptionsMSN.TabIndex = 16;
            this.grProxyOptionsMSN.TabStop = false;
            this.grProxyOptionsMSN.Visible = false;
            // 
            // cbMSNAuthentication
            // 
            this.cbMSNAuthentication.AutoSize = true;
            this.cbMSNAuthentication.Location = new System.Drawing.Point(10, 18);
            this.cbMSNAuthentication.Name = "cbMSNAuthentication";
            this.cbMSNAuthentication.Size = new System.Drawing.Size(110, 17);
            this.cbMSNAuthentication.TabIndex = 0;
            this.cbMSNAuthentication.Text = "Authentication";
            this.cbMSNAuthentication.UseVisualStyleBackColor = true;
            this.cbMSNAuthentication.CheckedChanged += new System.EventHandler(this.cbMSNAuthentication_CheckedChanged);
            // 
            // lbUserProxyMSN
            // 
            this.lbUserProxyMSN.AutoSize = true;
            this.lbUserProxyMSN.Enabled = false;
            this.lbUserProxyMSN.Location = new System.Drawing.Point(10, 48);
            this.lbUserProxyMSN.Name = "lbUserProxyMSN";
            this.lbUserProxyMSN.Size = new System.Drawing.Size(35, 13);
            this.lbUserProxyMSN.TabIndex = 1;
            this.lbUserProxyMSN.Text = "User:";
            // 
            // txtUserProxyMSN
            // 
            this.txtUserProxyMSN.Enabled = false;
            this.txtUserProxyMSN.Location = new System.Drawing.Point(60, 45);
            this.txtUserProxyMSN.Name = "txtUserProxyMSN";
            this.txtUserProxyMSN.Size = new System.Drawing.Size(130, 20);
            this.txtUserProxyMSN.TabIndex = 2;
            this.txtUserProxyMSN.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbPasswordProxyMSN
            // 
            this.lbPasswordProxyMSN.AutoSize = true;
            this.lbPasswordProxyMSN.Enabled = false;
            this.lbPasswordProxyMSN.Location = new System.Drawing.Point(210, 48);
            this.lbPasswordProxyMSN.Name = "lbPasswordProxyMSN";
            this.lbPasswordProxyMSN.Size = new System.Drawing.Size(59, 13);
            this.lbPasswordProxyMSN.TabIndex = 3;
            this.lbPasswordProxyMSN.Text = "Password:";
            // 
            // txtPasswordProxyMSN
            // 
            this.txtPasswordProxyMSN.Enabled = false;
            this.txtPasswordProxyMSN.Location = new System.Drawing.Point(280, 45);
            this.txtPasswordProxyMSN.Name = "txtPasswordProxyMSN";
            this.txtPasswordProxyMSN.PasswordChar = '*';
            this.txtPasswordProxyMSN.Size = new System.Drawing.Size(130, 20);
            this.txtPasswordProxyMSN.TabIndex = 4;
            this.txtPasswordProxyMSN.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbAvOptionMSN
            // 
            this.lbAvOptionMSN.AutoSize = true;
            this.lbAvOptionMSN.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvOptionMSN.Location = new System.Drawing.Point(12, 340);
            this.lbAvOptionMSN.Name = "lbAvOptionMSN";
            this.lbAvOptionMSN.Size = new System.Drawing.Size(128, 13);
            this.lbAvOptionMSN.TabIndex = 17;
            this.lbAvOptionMSN.Text = "Availability Options";
            // 
            // chkVoidChatMSN
            // 
            this.chkVoidChatMSN.AutoSize = true;
            this.chkVoidChatMSN.Location = new System.Drawing.Point(30, 362);
            this.chkVoidChatMSN.Name = "chkVoidChatMSN";
            this.chkVoidChatMSN.Size = new System.Drawing.Size(86, 17);
            this.chkVoidChatMSN.TabIndex = 18;
            this.chkVoidChatMSN.Text = "Voice chat";
            this.chkVoidChatMSN.UseVisualStyleBackColor = true;
            this.chkVoidChatMSN.CheckedChanged += new System.EventHandler(this.chkVoidChatMSN_CheckedChanged);
            // 
            // chkVieoMSN
            // 
            this.chkVieoMSN.AutoSize = true;
            this.chkVieoMSN.Location = new System.Drawing.Point(160, 362);
            this.chkVieoMSN.Name = "chkVieoMSN";
            this.chkVieoMSN.Size = new System.Drawing.Size(86, 17);
            this.chkVieoMSN.TabIndex = 19;
            this.chkVieoMSN.Text = "Video chat";
            this.chkVieoMSN.UseVisualStyleBackColor = true;
            this.chkVieoMSN.CheckedChanged += new System.EventHandler(this.chkVieoMSN_CheckedChanged);
            // 
            // chkFileMSN
            // 
            this.chkFileMSN.AutoSize = true;
            this.chkFileMSN.Location = new System.Drawing.Point(290, 362);
            this.chkFileMSN.Name = "chkFileMSN";
            this.chkFileMSN.Size = new System.Drawing.Size(104, 17);
            this.chkFileMSN.TabIndex = 20;
            this.chkFileMSN.Text = "File transfer";
            this.chkFileMSN.UseVisualStyleBackColor = true;
            this.chkFileMSN.CheckedChanged += new System.EventHandler(this.chkFileMSN_CheckedChanged);
            // 
            // grGoogle
            // 
            this.grGoogle.Controls.Add(this.rdDetectProxyGoogle);
            this.grGoogle.Controls.Add(this.rdUsingProxyGoogle);
            this.grGoogle.Controls.Add(this.lblProxyTypeGtalk);
            this.grGoogle.Controls.Add(this.cbProxyTypeGtalk);
            this.grGoogle.Controls.Add(this.lbHostGoogle);
            this.grGoogle.Controls.Add(this.txtHostGoogle);
            this.grGoogle.Controls.Add(this.lbPortGoogle);
            this.grGoogle.Controls.Add(this.maskPortGoogle);
            this.grGoogle.Controls.Add(this.grSubGoogle);
            this.grGoogle.Controls.Add(this.lbAvaOptionGoogle);
            this.grGoogle.Controls.Add(this.chkVoidChatGoogle);
            this.grGoogle.Location = new System.Drawing.Point(0, 0);
            this.grGoogle.Name = "grGoogle";
            this.grGoogle.Size = new System.Drawing.Size(520, 415);
            this.grGoogle.TabIndex = 0;
            this.grGoogle.TabStop = false;
            this.grGoogle.Text = "Google";
            // 
            // rdDetectProxyGoogle
            // 
            this.rdDetectProxyGoogle.AutoSize = true;
            this.rdDetectProxyGoogle.Location = new System.Drawing.Point(30, 24);
            this.rdDetectProxyGoogle.Name = "rdDetectProxyGoogle";
            this.rdDetectProxyGoogle.Size = new System.Drawing.Size(154, 17);
            this.rdDetectProxyGoogle.TabIndex = 0;
            this.rdDetectProxyGoogle.Text = "Detect proxy settings";
            this.rdDetectProxyGoogle.UseVisualStyleBackColor = true;
            this.rdDetectProxyGoogle.CheckedChanged += new System.EventHandler(this.rdDetectProxyGoogle_CheckedChanged);
            // 
            // rdUsingProxyGoogle
            // 
            this.rdUsingProxyGoogle.AutoSize = true;
            this.rdUsingProxyGoogle.Checked = true;
            this.rdUsingProxyGoogle.Location = new System.Drawing.Point(30, 48);
            this.rdUsingProxyGoogle.Name = "rdUsingProxyGoogle";
            this.rdUsingProxyGoogle.Size = new System.Drawing.Size(172, 17);
            this.rdUsingProxyGoogle.TabIndex = 1;
            this.rdUsingProxyGoogle.Text = "Use these proxy settings";
            this.rdUsingProxyGoogle.UseVisualStyleBackColor = true;
            this.rdUsingProxyGoogle.CheckedChanged += new System.EventHandler(this.rdUsingProxyGoogle_CheckedChanged);
            // 
            // lblProxyTypeGtalk
            // 
            this.lblProxyTypeGtalk.AutoSize = true;
            this.lblProxyTypeGtalk.Location = new System.Drawing.Point(50, 80);
            this.lblProxyTypeGtalk.Name = "lblProxyTypeGtalk";
            this.lblProxyTypeGtalk.Size = new System.Drawing.Size(72, 13);
            this.lblProxyTypeGtalk.TabIndex = 2;
            this.lblProxyTypeGtalk.Text = "Proxy type:";
            // 
            // cbProxyTypeGtalk
            // 
            this.cbProxyTypeGtalk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbProxyTypeGtalk.FormattingEnabled = true;
            this.cbProxyTypeGtalk.Items.AddRange(new object[] {
            "Use Global Proxy Settings",
            "No Proxy",
            "SOCKS4",
            "SOCKS5",
            "HTTP"});
            this.cbProxyTypeGtalk.Location = new System.Drawing.Point(150, 77);
            this.cbProxyTypeGtalk.Name = "cbProxyTypeGtalk";
            this.cbProxyTypeGtalk.Size = new System.Drawing.Size(200, 21);
            this.cbProxyTypeGtalk.TabIndex = 3;
            this.cbProxyTypeGtalk.SelectedIndexChanged += new System.EventHandler(this.cbProxyTypeGtalk_SelectedIndexChanged);
            // 
            // lbHostGoogle
            // 
            this.lbHostGoogle.AutoSize = true;
            this.lbHostGoogle.Location = new System.Drawing.Point(50, 110);
            this.lbHostGoogle.Name = "lbHostGoogle";
            this.lbHostGoogle.Size = new System.Drawing.Size(35, 13);
            this.lbHostGoogle.TabIndex = 4;
            this.lbHostGoogle.Text = "Host:";
            this.lbHostGoogle.Visible = false;
            // 
            // txtHostGoogle
            // 
            this.txtHostGoogle.Location = new System.Drawing.Point(150, 107);
            this.txtHostGoogle.Name = "txtHostGoogle";
            this.txtHostGoogle.Size = new System.Drawing.Size(200, 20);
            this.txtHostGoogle.TabIndex = 5;
            this.txtHostGoogle.Visible = false;
            this.txtHostGoogle.TextChanged += new System.EventHandler(this.txtHostGoogle_TextChanged);
            // 
            // lbPortGoogle
            // 
            this.lbPortGoogle.AutoSize = true;
            this.lbPortGoogle.Location = new System.Drawing.Point(360, 110);
            this.lbPortGoogle.Name = "lbPortGoogle";
            this.lbPortGoogle.Size = new System.Drawing.Size(35, 13);
            this.lbPortGoogle.TabIndex = 6;
            this.lbPortGoogle.Text = "Port:";
            this.lbPortGoogle.Visible = false;
            // 
            // maskPortGoogle
            // 
            this.maskPortGoogle.Location = new System.Drawing.Point(400, 107);
            this.maskPortGoogle.Mask = "99999";
            this.maskPortGoogle.Name = "maskPortGoogle";
            this.maskPortGoogle.Size = new System.Drawing.Size(60, 20);
            this.maskPortGoogle.TabIndex = 7;
            this.maskPortGoogle.ValidatingType = typeof(int);
            this.maskPortGoogle.Visible = false;
            this.maskPortGoogle.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            this.maskPortGoogle.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPortGoogle_TypeValidationCompleted);
            // 
            // grSubGoogle
            // 
            this.grSubGoogle.Controls.Add(this.chkProxyAuthenGoogle);
            this.grSubGoogle.Controls.Add(this.lbUserGoogle);
            this.grSubGoogle.Controls.Add(this.txtUserGoogle);
            this.grSubGoogle.Controls.Add(this.lbPassGoogle);
            this.grSubGoogle.Controls.Add(this.txtPassGoogle);
            this.grSubGoogle.Location = new System.Drawing.Point(50, 136);
            this.grSubGoogle.Name = "grSubGoogle";
            this.grSubGoogle.Size = new System.Drawing.Size(410, 80);
            this.grSubGoogle.TabIndex = 8;
            this.grSubGoogle.TabStop = false;
            this.grSubGoogle.Visible = false;
            // 
            // chkProxyAuthenGoogle
            // 
            this.chkProxyAuthenGoogle.AutoSize = true;
            this.chkProxyAuthenGoogle.Location = new System.Drawing.Point(10, 18);
            this.chkProxyAuthenGoogle.Name = "chkProxyAuthenGoogle";
            this.chkProxyAuthenGoogle.Size = new System.Drawing.Size(203, 17);
            this.chkProxyAuthenGoogle.TabIndex = 0;
            this.chkProxyAuthenGoogle.Text = "Proxy requires authentication";
            this.chkProxyAuthenGoogle.UseVisualStyleBackColor = true;
            this.chkProxyAuthenGoogle.CheckedChanged += new System.EventHandler(this.chkProxyAuthenGoogle_CheckedChanged);
            // 
            // lbUserGoogle
            // 
            this.lbUserGoogle.AutoSize = true;
            this.lbUserGoogle.Location = new System.Drawing.Point(10, 48);
            this.lbUserGoogle.Name = "lbUserGoogle";
            this.lbUserGoogle.Size = new System.Drawing.Size(35, 13);
            this.lbUserGoogle.TabIndex = 1;
            this.lbUserGoogle.Text = "User:";
            // 
            // txtUserGoogle
            // 
            this.txtUserGoogle.Enabled = false;
            this.txtUserGoogle.Location = new System.Drawing.Point(60, 45);
            this.txtUserGoogle.Name = "txtUserGoogle";
            this.txtUserGoogle.Size = new System.Drawing.Size(120, 20);
            this.txtUserGoogle.TabIndex = 2;
            this.txtUserGoogle.TextChanged += new System.EventHandler(this.txtUserGoogle_TextChanged);
            // 
            // lbPassGoogle
            // 
            this.lbPassGoogle.AutoSize = true;
            this.lbPassGoogle.Location = new System.Drawing.Point(200, 48);
            this.lbPassGoogle.Name = "lbPassGoogle";
            this.lbPassGoogle.Size = new System.Drawing.Size(59, 13);
            this.lbPassGoogle.TabIndex = 3;
            this.lbPassGoogle.Text = "Password:";
            // 
            // txtPassGoogle
            // 
            this.txtPassGoogle.Enabled = false;
            this.txtPassGoogle.Location = new System.Drawing.Point(270, 45);
            this.txtPassGoogle.Name = "txtPassGoogle";
            this.txtPassGoogle.PasswordChar = '*';
            this.txtPassGoogle.Size = new System.Drawing.Size(120, 20);
            this.txtPassGoogle.TabIndex = 4;
            this.txtPassGoogle.TextChanged += new System.EventHandler(this.txtPassGoogle_TextChanged);
            // 
            // lbAvaOptionGoogle
            // 
            this.lbAvaOptionGoogle.AutoSize = true;
            this.lbAvaOptionGoogle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvaOptionGoogle.Location = new System.Drawing.Point(12, 236);
            this.lbAvaOptionGoogle.Name = "lbAvaOptionGoogle";
            this.lbAvaOptionGoogle.Size = new System.Drawing.Size(128, 13);
            this.lbAvaOptionGoogle.TabIndex = 9;
            this.lbAvaOptionGoogle.Text = "Availability Options";
            // 
            // chkVoidChatGoogle
            // 
            this.chkVoidChatGoogle.AutoSize = true;
            this.chkVoidChatGoogle.Location = new System.Drawing.Point(30, 258);
            this.chkVoidChatGoogle.Name = "chkVoidChatGoogle";
            this.chkVoidChatGoogle.Size = new System.Drawing.Size(86, 17);
            this.chkVoidChatGoogle.TabIndex = 10;
            this.chkVoidChatGoogle.Text = "Voice chat";
            this.chkVoidChatGoogle.UseVisualStyleBackColor = true;
            this.chkVoidChatGoogle.CheckedChanged += new System.EventHandler(this.chkVoidChatGoogle_CheckedChanged);
            // 
            // grICQ
            // 
            this.grICQ.Controls.Add(this.lbICQOptions);
            this.grICQ.Controls.Add(this.lbAuthHostICQ);
            this.grICQ.Controls.Add(this.txtAuthHostICQ);
            this.grICQ.Controls.Add(this.lbAuthPortICQ);
            this.grICQ.Controls.Add(this.maskAuthPortICQ);
            this.grICQ.Controls.Add(this.lbEncodingICQ);
            this.grICQ.Controls.Add(this.txtEncodingICQ);
            this.grICQ.Controls.Add(this.lbProxyOptionICQ);
            this.grICQ.Controls.Add(this.lbProxyICQ);
            this.grICQ.Controls.Add(this.cbProxyICQ);
            this.grICQ.Controls.Add(this.lbHostProxyICQ);
            this.grICQ.Controls.Add(this.txtHostProxyICQ);
            this.grICQ.Controls.Add(this.lbPortProxyICQ);
            this.grICQ.Controls.Add(this.maskPortProxyICQ);
            this.grICQ.Controls.Add(this.grProxyOptionsICQ);
            this.grICQ.Controls.Add(this.chkUseProxyICQ);
            this.grICQ.Controls.Add(this.chkExternalIP);
            this.grICQ.Controls.Add(this.txtExternalIP);
            this.grICQ.Controls.Add(this.lbAvaOptionICQ);
            this.grICQ.Controls.Add(this.chkVoidChatICQ);
            this.grICQ.Controls.Add(this.chkVideoChatICQ);
            this.grICQ.Controls.Add(this.chkFileICQ);
            this.grICQ.Location = new System.Drawing.Point(0, 0);
            this.grICQ.Name = "grICQ";
            this.grICQ.Size = new System.Drawing.Size(520, 415);
            this.grICQ.TabIndex = 0;
            this.grICQ.TabStop = false;
            this.grICQ.Text = "ICQ";
            // 
            // lbICQOptions
            // 
            this.lbICQOptions.AutoSize = true;
            this.lbICQOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbICQOptions.Location = new System.Drawing.Point(12, 20);
            this.lbICQOptions.Name = "lbICQOptions";
            this.lbICQOptions.Size = new System.Drawing.Size(72, 13);
            this.lbICQOptions.TabIndex = 0;
            this.lbICQOptions.Text = "ICQ Options";
            // 
            // lbAuthHostICQ
            // 
            this.lbAuthHostICQ.AutoSize = true;
            this.lbAuthHostICQ.Location = new System.Drawing.Point(30, 46);
            this.lbAuthHostICQ.Name = "lbAuthHostICQ";
            this.lbAuthHostICQ.Size = new System.Drawing.Size(66, 13);
            this.lbAuthHostICQ.TabIndex = 1;
            this.lbAuthHostICQ.Text = "Auth host:";
            // 
            // txtAuthHostICQ
            // 
            this.txtAuthHostICQ.Location = new System.Drawing.Point(150, 43);
            this.txtAuthHostICQ.Name = "txtAuthHostICQ";
            this.txtAuthHostICQ.Size = new System.Drawing.Size(200, 20);
            this.txtAuthHostICQ.TabIndex = 2;
            this.txtAuthHostICQ.Text = "login.icq.com";
            this.txtAuthHostICQ.TextChanged += new System.EventHandler(this.txtAuthHostICQ_TextChanged);
            // 
            // lbAuthPortICQ
            // 
            this.lbAuthPortICQ.AutoSize = true;
            this.lbAuthPortICQ.Location = new System.Drawing.Point(360, 46);
            this.lbAuthPortICQ.Name = "lbAuthPortICQ";
            this.lbAuthPortICQ.Size = new System.Drawing.Size(66, 13);
            this.lbAuthPortICQ.TabIndex = 3;
            this.lbAuthPortICQ.Text = "Auth port:";
            // 
            // maskAuthPortICQ
            // 
            this.maskAuthPortICQ.Location = new System.Drawing.Point(420, 43);
            this.maskAuthPortICQ.Mask = "99999";
            this.maskAuthPortICQ.Name = "maskAuthPortICQ";
            this.maskAuthPortICQ.Size = new System.Drawing.Size(60, 20);
            this.maskAuthPortICQ.TabIndex = 4;
            this.maskAuthPortICQ.Text = "5190";
            this.maskAuthPortICQ.ValidatingType = typeof(int);
            this.maskAuthPortICQ.TextChanged += new System.EventHandler(this.txtAuthPortICQ_TextChanged);
            this.maskAuthPortICQ.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskAuthPortICQ_TypeValidationCompleted);
            // 
            // lbEncodingICQ
            // 
            this.lbEncodingICQ.AutoSize = true;
            this.lbEncodingICQ.Location = new System.Drawing.Point(30, 74);
            this.lbEncodingICQ.Name = "lbEncodingICQ";
            this.lbEncodingICQ.Size = new System.Drawing.Size(59, 13);
            this.lbEncodingICQ.TabIndex = 5;
            this.lbEncodingICQ.Text = "Encoding:";
            // 
            // txtEncodingICQ
            // 
            this.txtEncodingICQ.Location = new System.Drawing.Point(150, 71);
            this.txtEncodingICQ.Name = "txtEncodingICQ";
            this.txtEncodingICQ.Size = new System.Drawing.Size(200, 20);
            this.txtEncodingICQ.TabIndex = 6;
            this.txtEncodingICQ.Text = "UTF-8";
            this.txtEncodingICQ.TextChanged += new System.EventHandler(this.txtEncodingICQ_TextChanged);
            // 
            // lbProxyOptionICQ
            // 
            this.lbProxyOptionICQ.AutoSize = true;
            this.lbProxyOptionICQ.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbProxyOptionICQ.Location = new System.Drawing.Point(12, 100);
            this.lbProxyOptionICQ.Name = "lbProxyOptionICQ";
            this.lbProxyOptionICQ.Size = new System.Drawing.Size(84, 13);
            this.lbProxyOptionICQ.TabIndex = 7;
            this.lbProxyOptionICQ.Text = "Proxy Options";
            // 
            // lbProxyICQ
            // 
            this.lbProxyICQ.AutoSize = true;
            this.lbProxyICQ.Location = new System.Drawing.Point(30, 126);
            this.lbProxyICQ.Name = "lbProxyICQ";
            this.lbProxyICQ.Size = new System.Drawing.Size(72, 13);
            this.lbProxyICQ.TabIndex = 8;
            this.lbProxyICQ.Text = "Proxy type:";
            // 
            // cbProxyICQ
            // 
            this.cbProxyICQ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbProxyICQ.FormattingEnabled = true;
            this.cbProxyICQ.Items.AddRange(new object[] {
            "Use Global Proxy Settings",
            "No Proxy",
            "SOCKS4",
            "SOCKS5",
            "HTTP",
            "HTTPS"});
            this.cbProxyICQ.Location = new System.Drawing.Point(150, 123);
            this.cbProxyICQ.Name = "cbProxyICQ";
            this.cbProxyICQ.Size = new System.Drawing.Size(200, 21);
            this.cbProxyICQ.TabIndex = 9;
            this.cbProxyICQ.SelectedIndexChanged += new System.EventHandler(this.cbProxyICQ_SelectedIndexChanged);
            // 
            // lbHostProxyICQ
            // 
            this.lbHostProxyICQ.AutoSize = true;
            this.lbHostProxyICQ.Location = new System.Drawing.Point(30, 156);
            this.lbHostProxyICQ.Name = "lbHostProxyICQ";
            this.lbHostProxyICQ.Size = new System.Drawing.Size(35, 13);
            this.lbHostProxyICQ.TabIndex = 10;
            this.lbHostProxyICQ.Text = "Host:";
            this.lbHostProxyICQ.Visible = false;
            // 
            // txtHostProxyICQ
            // 
            this.txtHostProxyICQ.Location = new System.Drawing.Point(150, 153);
            this.txtHostProxyICQ.Name = "txtHostProxyICQ";
            this.txtHostProxyICQ.Size = new System.Drawing.Size(200, 20);
            this.txtHostProxyICQ.TabIndex = 11;
            this.txtHostProxyICQ.Visible = false;
            this.txtHostProxyICQ.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbPortProxyICQ
            // 
            this.lbPortProxyICQ.AutoSize = true;
            this.lbPortProxyICQ.Location = new System.Drawing.Point(360, 156);
            this.lbPortProxyICQ.Name = "lbPortProxyICQ";
            this.lbPortProxyICQ.Size = new System.Drawing.Size(35, 13);
            this.lbPortProxyICQ.TabIndex = 12;
            this.lbPortProxyICQ.Text = "Port:";
            this.lbPortProxyICQ.Visible = false;
            // 
            // maskPortProxyICQ
            // 
            this.maskPortProxyICQ.Location = new System.Drawing.Point(400, 153);
            this.maskPortProxyICQ.Mask = "99999";
            this.maskPortProxyICQ.Name = "maskPortProxyICQ";
            this.maskPortProxyICQ.Size = new System.Drawing.Size(60, 20);
            this.maskPortProxyICQ.TabIndex = 13;
            this.maskPortProxyICQ.ValidatingType = typeof(int);
            this.maskPortProxyICQ.Visible = false;
            this.maskPortProxyICQ.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            this.maskPortProxyICQ.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPortProxyICQ_TypeValidationCompleted);
            // 
            // grProxyOptionsICQ
            // 
            this.grProxyOptionsICQ.Controls.Add(this.chkAuthenticationICQ);
            this.grProxyOptionsICQ.Controls.Add(this.lbUserProxyICQ);
            this.grProxyOptionsICQ.Controls.Add(this.txtUserProxyICQ);
            this.grProxyOptionsICQ.Controls.Add(this.lbPasswosrdProxyICQ);
            this.grProxyOptionsICQ.Controls.Add(this.txtPasswordProxyICQ);
            this.grProxyOptionsICQ.Location = new System.Drawing.Point(30, 180);
            this.grProxyOptionsICQ.Name = "grProxyOptionsICQ";
            this.grProxyOptionsICQ.Size = new System.Drawing.Size(430, 80);
            this.grProxyOptionsICQ.TabIndex = 14;
            this.grProxyOptionsICQ.TabStop = false;
            this.grProxyOptionsICQ.Visible = false;
            // 
            // chkAuthenticationICQ
            // 
            this.chkAuthenticationICQ.AutoSize = true;
            this.chkAuthenticationICQ.Location = new System.Drawing.Point(10, 18);
            this.chkAuthenticationICQ.Name = "chkAuthenticationICQ";
            this.chkAuthenticationICQ.Size = new System.Drawing.Size(110, 17);
            this.chkAuthenticationICQ.TabIndex = 0;
            this.chkAuthenticationICQ.Text = "Authentication";
            this.chkAuthenticationICQ.UseVisualStyleBackColor = true;
            this.chkAuthenticationICQ.CheckedChanged += new System.EventHandler(this.chkAuthenticationICQ_CheckedChanged);
            // 
            // lbUserProxyICQ
            // 
            this.lbUserProxyICQ.AutoSize = true;
            this.lbUserProxyICQ.Enabled = false;
            this.lbUserProxyICQ.Location = new System.Drawing.Point(10, 48);
            this.lbUserProxyICQ.Name = "lbUserProxyICQ";
            this.lbUserProxyICQ.Size = new System.Drawing.Size(35, 13);
            this.lbUserProxyICQ.TabIndex = 1;
            this.lbUserProxyICQ.Text = "User:";
            // 
            // txtUserProxyICQ
            // 
            this.txtUserProxyICQ.Enabled = false;
            this.txtUserProxyICQ.Location = new System.Drawing.Point(60, 45);
            this.txtUserProxyICQ.Name = "txtUserProxyICQ";
            this.txtUserProxyICQ.Size = new System.Drawing.Size(130, 20);
            this.txtUserProxyICQ.TabIndex = 2;
            this.txtUserProxyICQ.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbPasswosrdProxyICQ
            // 
            this.lbPasswosrdProxyICQ.AutoSize = true;
            this.lbPasswosrdProxyICQ.Enabled = false;
            this.lbPasswosrdProxyICQ.Location = new System.Drawing.Point(210, 48);
            this.lbPasswosrdProxyICQ.Name = "lbPasswosrdProxyICQ";
            this.lbPasswosrdProxyICQ.Size = new System.Drawing.Size(59, 13);
            this.lbPasswosrdProxyICQ.TabIndex = 3;
            this.lbPasswosrdProxyICQ.Text = "Password:";
            // 
            // txtPasswordProxyICQ
            // 
            this.txtPasswordProxyICQ.Enabled = false;
            this.txtPasswordProxyICQ.Location = new System.Drawing.Point(280, 45);
            this.txtPasswordProxyICQ.Name = "txtPasswordProxyICQ";
            this.txtPasswordProxyICQ.PasswordChar = '*';
            this.txtPasswordProxyICQ.Size = new System.Drawing.Size(130, 20);
            this.txtPasswordProxyICQ.TabIndex = 4;
            this.txtPasswordProxyICQ.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // chkUseProxyICQ
            // 
            this.chkUseProxyICQ.AutoSize = true;
            this.chkUseProxyICQ.Location = new System.Drawing.Point(30, 270);
            this.chkUseProxyICQ.Name = "chkUseProxyICQ";
            this.chkUseProxyICQ.Size = new System.Drawing.Size(216, 17);
            this.chkUseProxyICQ.TabIndex = 15;
            this.chkUseProxyICQ.Text = "Use proxy to resolve host names";
            this.chkUseProxyICQ.UseVisualStyleBackColor = true;
            this.chkUseProxyICQ.CheckedChanged += new System.EventHandler(this.chkUseProxyICQ_CheckedChanged);
            // 
            // chkExternalIP
            // 
            this.chkExternalIP.AutoSize = true;
            this.chkExternalIP.Location = new System.Drawing.Point(30, 296);
            this.chkExternalIP.Name = "chkExternalIP";
            this.chkExternalIP.Size = new System.Drawing.Size(135, 17);
            this.chkExternalIP.TabIndex = 16;
            this.chkExternalIP.Text = "External proxy IP:";
            this.chkExternalIP.UseVisualStyleBackColor = true;
            this.chkExternalIP.CheckedChanged += new System.EventHandler(this.chkExternalIP_CheckedChanged);
            // 
            // txtExternalIP
            // 
            this.txtExternalIP.Enabled = false;
            this.txtExternalIP.Location = new System.Drawing.Point(150, 294);
            this.txtExternalIP.Name = "txtExternalIP";
            this.txtExternalIP.Size = new System.Drawing.Size(200, 20);
            this.txtExternalIP.TabIndex = 17;
            this.txtExternalIP.TextChanged += new System.EventHandler(this.txtExternalIP_TextChanged);
            // 
            // lbAvaOptionICQ
            // 
            this.lbAvaOptionICQ.AutoSize = true;
            this.lbAvaOptionICQ.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvaOptionICQ.Location = new System.Drawing.Point(12, 340);
            this.lbAvaOptionICQ.Name = "lbAvaOptionICQ";
            this.lbAvaOptionICQ.Size = new System.Drawing.Size(128, 13);
            this.lbAvaOptionICQ.TabIndex = 18;
            this.lbAvaOptionICQ.Text = "Availability Options";
            // 
            // chkVoidChatICQ
            // 
            this.chkVoidChatICQ.AutoSize = true;
            this.chkVoidChatICQ.Location = new System.Drawing.Point(30, 362);
            this.chkVoidChatICQ.Name = "chkVoidChatICQ";
            this.chkVoidChatICQ.Size = new System.Drawing.Size(86, 17);
            this.chkVoidChatICQ.TabIndex = 19;
            this.chkVoidChatICQ.Text = "Voice chat";
            this.chkVoidChatICQ.UseVisualStyleBackColor = true;
            this.chkVoidChatICQ.CheckedChanged += new System.EventHandler(this.chkVoidChatICQ_CheckedChanged);
            // 
            // chkVideoChatICQ
            // 
            this.chkVideoChatICQ.AutoSize = true;
            this.chkVideoChatICQ.Location = new System.Drawing.Point(160, 362);
            this.chkVideoChatICQ.Name = "chkVideoChatICQ";
            this.chkVideoChatICQ.Size = new System.Drawing.Size(86, 17);
            this.chkVideoChatICQ.TabIndex = 20;
            this.chkVideoChatICQ.Text = "Video chat";
            this.chkVideoChatICQ.UseVisualStyleBackColor = true;
            this.chkVideoChatICQ.CheckedChanged += new System.EventHandler(this.chkVideoChatICQ_CheckedChanged);
            // 
            // chkFileICQ
            // 
            this.chkFileICQ.AutoSize = true;
            this.chkFileICQ.Location = new System.Drawing.Point(290, 362);
            this.chkFileICQ.Name = "chkFileICQ";
            this.chkFileICQ.Size = new System.Drawing.Size(104, 17);
            this.chkFileICQ.TabIndex = 21;
            this.chkFileICQ.Text = "File transfer";
            this.chkFileICQ.UseVisualStyleBackColor = true;
            this.chkFileICQ.CheckedChanged += new System.EventHandler(this.chkFileICQ_CheckedChanged);
            // 
            // grAIM
            // 
            this.grAIM.Controls.Add(this.lbAIMOptions);
            this.grAIM.Controls.Add(this.lbAuthHostAIM);
            this.grAIM.Controls.Add(this.txtAuthHostAIM);
            this.grAIM.Controls.Add(this.lbAuthPortAIM);
            this.grAIM.Controls.Add(this.maskAuthPortAIM);
            this.grAIM.Controls.Add(this.lbENcodingAIM);
            this.grAIM.Controls.Add(this.txtEncodingAIM);
            this.grAIM.Controls.Add(this.lbProxyOptionAIM);
            this.grAIM.Controls.Add(this.lbProxyAIM);
            this.grAIM.Controls.Add(this.cbProxyAIM);
            this.grAIM.Controls.Add(this.lbHostProxyAIM);
            this.grAIM.Controls.Add(this.txtHostProxyAIM);
            this.grAIM.Controls.Add(this.lbPortProxyAIM);
            this.grAIM.Controls.Add(this.maskPortProxyAIM);
            this.grAIM.Controls.Add(this.grProxyOptionsAIM);
            this.grAIM.Controls.Add(this.lbAvaOptionAIM);
            this.grAIM.Controls.Add(this.chkVoidChatAIM);
            this.grAIM.Controls.Add(this.chkVideoAIM);
            this.grAIM.Controls.Add(this.chkFileAIM);
            this.grAIM.Location = new System.Drawing.Point(0, 0);
            this.grAIM.Name = "grAIM";
            this.grAIM.Size = new System.Drawing.Size(520, 415);
            this.grAIM.TabIndex = 0;
            this.grAIM.TabStop = false;
            this.grAIM.Text = "AIM";
            // 
            // lbAIMOptions
            // 
            this.lbAIMOptions.AutoSize = true;
            this.lbAIMOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAIMOptions.Location = new System.Drawing.Point(12, 20);
            this.lbAIMOptions.Name = "lbAIMOptions";
            this.lbAIMOptions.Size = new System.Drawing.Size(72, 13);
            this.lbAIMOptions.TabIndex = 0;
            this.lbAIMOptions.Text = "AIM Options";
            // 
            // lbAuthHostAIM
            // 
            this.lbAuthHostAIM.AutoSize = true;
            this.lbAuthHostAIM.Location = new System.Drawing.Point(30, 46);
            this.lbAuthHostAIM.Name = "lbAuthHostAIM";
            this.lbAuthHostAIM.Size = new System.Drawing.Size(66, 13);
            this.lbAuthHostAIM.TabIndex = 1;
            this.lbAuthHostAIM.Text = "Auth host:";
            // 
            // txtAuthHostAIM
            // 
            this.txtAuthHostAIM.Location = new System.Drawing.Point(150, 43);
            this.txtAuthHostAIM.Name = "txtAuthHostAIM";
            this.txtAuthHostAIM.Size = new System.Drawing.Size(200, 20);
            this.txtAuthHostAIM.TabIndex = 2;
            this.txtAuthHostAIM.Text = "login.oscar.aol.com";
            this.txtAuthHostAIM.TextChanged += new System.EventHandler(this.txtAuthHostAIM_TextChanged);
            // 
            // lbAuthPortAIM
            // 
            this.lbAuthPortAIM.AutoSize = true;
            this.lbAuthPortAIM.Location = new System.Drawing.Point(360, 46);
            this.lbAuthPortAIM.Name = "lbAuthPortAIM";
            this.lbAuthPortAIM.Size = new System.Drawing.Size(66, 13);
            this.lbAuthPortAIM.TabIndex = 3;
            this.lbAuthPortAIM.Text = "Auth port:";
            // 
            // maskAuthPortAIM
            // 
            this.maskAuthPortAIM.Location = new System.Drawing.Point(420, 43);
            this.maskAuthPortAIM.Mask = "99999";
            this.maskAuthPortAIM.Name = "maskAuthPortAIM";
            this.maskAuthPortAIM.Size = new System.Drawing.Size(60, 20);
            this.maskAuthPortAIM.TabIndex = 4;
            this.maskAuthPortAIM.Text = "5190";
            this.maskAuthPortAIM.ValidatingType = typeof(int);
            this.maskAuthPortAIM.TextChanged += new System.EventHandler(this.maskAuthPortAIM_TextChanged);
            this.maskAuthPortAIM.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskAuthPortAIM_TypeValidationCompleted);
            // 
            // lbENcodingAIM
            // 
            this.lbENcodingAIM.AutoSize = true;
            this.lbENcodingAIM.Location = new System.Drawing.Point(30, 74);
            this.lbENcodingAIM.Name = "lbENcodingAIM";
            this.lbENcodingAIM.Size = new System.Drawing.Size(59, 13);
            this.lbENcodingAIM.TabIndex = 5;
            this.lbENcodingAIM.Text = "Encoding:";
            // 
            // txtEncodingAIM
            // 
            this.txtEncodingAIM.Location = new System.Drawing.Point(150, 71);
            this.txtEncodingAIM.Name = "txtEncodingAIM";
            this.txtEncodingAIM.Size = new System.Drawing.Size(200, 20);
            this.txtEncodingAIM.TabIndex = 6;
            this.txtEncodingAIM.Text = "UTF-8";
            this.txtEncodingAIM.TextChanged += new System.EventHandler(this.txtEncodingAIM_TextChanged);
            // 
            // lbProxyOptionAIM
            // 
            this.lbProxyOptionAIM.AutoSize = true;
            this.lbProxyOptionAIM.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbProxyOptionAIM.Location = new System.Drawing.Point(12, 100);
            this.lbProxyOptionAIM.Name = "lbProxyOptionAIM";
            this.lbProxyOptionAIM.Size = new System.Drawing.Size(84, 13);
            this.lbProxyOptionAIM.TabIndex = 7;
            this.lbProxyOptionAIM.Text = "Proxy Options";
            // 
            // lbProxyAIM
            // 
            this.lbProxyAIM.AutoSize = true;
            this.lbProxyAIM.Location = new System.Drawing.Point(30, 126);
            this.lbProxyAIM.Name = "lbProxyAIM";
            this.lbProxyAIM.Size = new System.Drawing.Size(72, 13);
            this.lbProxyAIM.TabIndex = 8;
            this.lbProxyAIM.Text = "Proxy type:";
            // 
            // cbProxyAIM
            // 
            this.cbProxyAIM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbProxyAIM.FormattingEnabled = true;
            this.cbProxyAIM.Items.AddRange(new object[] {
            "Use Global Proxy Settings",
            "No Proxy",
            "SOCKS4",
            "SOCKS5",
            "HTTP"});
            this.cbProxyAIM.Location = new System.Drawing.Point(150, 123);
            this.cbProxyAIM.Name = "cbProxyAIM";
            this.cbProxyAIM.Size = new System.Drawing.Size(200, 21);
            this.cbProxyAIM.TabIndex = 9;
            this.cbProxyAIM.SelectedIndexChanged += new System.EventHandler(this.cbProxyAIM_SelectedIndexChanged);
            // 
            // lbHostProxyAIM
            // 
            this.lbHostProxyAIM.AutoSize = true;
            this.lbHostProxyAIM.Location = new System.Drawing.Point(30, 156);
            this.lbHostProxyAIM.Name = "lbHostProxyAIM";
            this.lbHostProxyAIM.Size = new System.Drawing.Size(35, 13);
            this.lbHostProxyAIM.TabIndex = 10;
            this.lbHostProxyAIM.Text = "Host:";
            this.lbHostProxyAIM.Visible = false;
            // 
            // txtHostProxyAIM
            // 
            this.txtHostProxyAIM.Location = new System.Drawing.Point(150, 153);
            this.txtHostProxyAIM.Name = "txtHostProxyAIM";
            this.txtHostProxyAIM.Size = new System.Drawing.Size(200, 20);
            this.txtHostProxyAIM.TabIndex = 11;
            this.txtHostProxyAIM.Visible = false;
            this.txtHostProxyAIM.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbPortProxyAIM
            // 
            this.lbPortProxyAIM.AutoSize = true;
            this.lbPortProxyAIM.Location = new System.Drawing.Point(360, 156);
            this.lbPortProxyAIM.Name = "lbPortProxyAIM";
            this.lbPortProxyAIM.Size = new System.Drawing.Size(35, 13);
            this.lbPortProxyAIM.TabIndex = 12;
            this.lbPortProxyAIM.Text = "Port:";
            this.lbPortProxyAIM.Visible = false;
            // 
            // maskPortProxyAIM
            // 
            this.maskPortProxyAIM.Location = new System.Drawing.Point(400, 153);
            this.maskPortProxyAIM.Mask = "99999";
            this.maskPortProxyAIM.Name = "maskPortProxyAIM";
            this.maskPortProxyAIM.Size = new System.Drawing.Size(60, 20);
            this.maskPortProxyAIM.TabIndex = 13;
            this.maskPortProxyAIM.ValidatingType = typeof(int);
            this.maskPortProxyAIM.Visible = false;
            this.maskPortProxyAIM.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            this.maskPortProxyAIM.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPortProxyAIM_TypeValidationCompleted);
            // 
            // grProxyOptionsAIM
            // 
            this.grProxyOptionsAIM.Controls.Add(this.cbAIMAuthentication);
            this.grProxyOptionsAIM.Controls.Add(this.lbUserProxyAIM);
            this.grProxyOptionsAIM.Controls.Add(this.txtUserProxyAIM);
            this.grProxyOptionsAIM.Controls.Add(this.lbPasswordProxyAIM);
            this.grProxyOptionsAIM.Controls.Add(this.txtPasswordProxyAIM);
            this.grProxyOptionsAIM.Location = new System.Drawing.Point(30, 180);
            this.grProxyOptionsAIM.Name = "grProxyOptionsAIM";
            this.grProxyOptionsAIM.Size = new System.Drawing.Size(430, 80);
            this.grProxyOptionsAIM.TabIndex = 14;
            this.grProxyOptionsAIM.TabStop = false;
            this.grProxyOptionsAIM.Visible = false;
            // 
            // cbAIMAuthentication
            // 
            this.cbAIMAuthentication.AutoSize = true;
            this.cbAIMAuthentication.Location = new System.Drawing.Point(10, 18);
            this.cbAIMAuthentication.Name = "cbAIMAuthentication";
            this.cbAIMAuthentication.Size = new System.Drawing.Size(110, 17);
            this.cbAIMAuthentication.TabIndex = 0;
            this.cbAIMAuthentication.Text = "Authentication";
            this.cbAIMAuthentication.UseVisualStyleBackColor = true;
            this.cbAIMAuthentication.CheckedChanged += new System.EventHandler(this.cbAIMAuthentication_CheckedChanged);
            // 
            // lbUserProxyAIM
            // 
            this.lbUserProxyAIM.AutoSize = true;
            this.lbUserProxyAIM.Enabled = false;
            this.lbUserProxyAIM.Location = new System.Drawing.Point(10, 48);
            this.lbUserProxyAIM.Name = "lbUserProxyAIM";
            this.lbUserProxyAIM.Size = new System.Drawing.Size(35, 13);
            this.lbUserProxyAIM.TabIndex = 1;
            this.lbUserProxyAIM.Text = "User:";
            // 
            // txtUserProxyAIM
            // 
            this.txtUserProxyAIM.Enabled = false;
            this.txtUserProxyAIM.Location = new System.Drawing.Point(60, 45);
            this.txtUserProxyAIM.Name = "txtUserProxyAIM";
            this.txtUserProxyAIM.Size = new System.Drawing.Size(130, 20);
            this.txtUserProxyAIM.TabIndex = 2;
            this.txtUserProxyAIM.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbPasswordProxyAIM
            // 
            this.lbPasswordProxyAIM.AutoSize = true;
            this.lbPasswordProxyAIM.Enabled = false;
            this.lbPasswordProxyAIM.Location = new System.Drawing.Point(210, 48);
            this.lbPasswordProxyAIM.Name = "lbPasswordProxyAIM";
            this.lbPasswordProxyAIM.Size = new System.Drawing.Size(59, 13);
            this.lbPasswordProxyAIM.TabIndex = 3;
            this.lbPasswordProxyAIM.Text = "Password:";
            // 
            // txtPasswordProxyAIM
            // 
            this.txtPasswordProxyAIM.Enabled = false;
            this.txtPasswordProxyAIM.Location = new System.Drawing.Point(280, 45);
            this.txtPasswordProxyAIM.Name = "txtPasswordProxyAIM";
            this.txtPasswordProxyAIM.PasswordChar = '*';
            this.txtPasswordProxyAIM.Size = new System.Drawing.Size(130, 20);
            this.txtPasswordProxyAIM.TabIndex = 4;
            this.txtPasswordProxyAIM.TextChanged += new System.EventHandler(this.flatTextBox1_TextChanged);
            // 
            // lbAvaOptionAIM
            // 
            this.lbAvaOptionAIM.AutoSize = true;
            this.lbAvaOptionAIM.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvaOptionAIM.Location = new System.Drawing.Point(12, 280);
            this.lbAvaOptionAIM.Name = "lbAvaOptionAIM";
            this.lbAvaOptionAIM.Size = new System.Drawing.Size(128, 13);
            this.lbAvaOptionAIM.TabIndex = 15;
            this.lbAvaOptionAIM.Text = "Availability Options";
            // 
            // chkVoidChatAIM
            // 
            this.chkVoidChatAIM.AutoSize = true;
            this.chkVoidChatAIM.Location = new System.Drawing.Point(30, 302);
            this.chkVoidChatAIM.Name = "chkVoidChatAIM";
            this.chkVoidChatAIM.Size = new System.Drawing.Size(86, 17);
            this.chkVoidChatAIM.TabIndex = 16;
            this.chkVoidChatAIM.Text = "Voice chat";
            this.chkVoidChatAIM.UseVisualStyleBackColor = true;
            this.chkVoidChatAIM.CheckedChanged += new System.EventHandler(this.chkVoidChatAIM_CheckedChanged);
            // 
            // chkVideoAIM
            // 
            this.chkVideoAIM.AutoSize = true;
            this.chkVideoAIM.Location = new System.Drawing.Point(160, 302);
            this.chkVideoAIM.Name = "chkVideoAIM";
            this.chkVideoAIM.Size = new System.Drawing.Size(86, 17);
            this.chkVideoAIM.TabIndex = 17;
            this.chkVideoAIM.Text = "Video chat";
            this.chkVideoAIM.UseVisualStyleBackColor = true;
            this.chkVideoAIM.CheckedChanged += new System.EventHandler(this.chkVideoAIM_CheckedChanged);
            // 
            // chkFileAIM
            // 
            this.chkFileAIM.AutoSize = true;
            this.chkFileAIM.Location = new System.Drawing.Point(290, 302);
            this.chkFileAIM.Name = "chkFileAIM";
            this.chkFileAIM.Size = new System.Drawing.Size(104, 17);
            this.chkFileAIM.TabIndex = 18;
            this.chkFileAIM.Text = "File transfer";
            this.chkFileAIM.UseVisualStyleBackColor = true;
            this.chkFileAIM.CheckedChanged += new System.EventHandler(this.chkFileAIM_CheckedChanged);
            // 
            // grSkype
            // 
            this.grSkype.Controls.Add(this.lbProxySkype);
            this.grSkype.Controls.Add(this.cbProxySkype);
            this.grSkype.Controls.Add(this.lbHostSkype);
            this.grSkype.Controls.Add(this.txtHostSkype);
            this.grSkype.Controls.Add(this.lbPortSkype);
            this.grSkype.Controls.Add(this.maskPortSkype);
            this.grSkype.Controls.Add(this.chkAuthenSkype);
            this.grSkype.Controls.Add(this.lbUserSkype);
            this.grSkype.Controls.Add(this.txtUserSkype);
            this.grSkype.Controls.Add(this.lbPassSkype);
            this.grSkype.Controls.Add(this.txtPassSkype);
            this.grSkype.Controls.Add(this.lbAvaSkype);
            this.grSkype.Controls.Add(this.chkVoidChatSkype);
            this.grSkype.Controls.Add(this.chkVideoChatSkype);
            this.grSkype.Location = new System.Drawing.Point(0, 0);
            this.grSkype.Name = "grSkype";
            this.grSkype.Size = new System.Drawing.Size(520, 415);
            this.grSkype.TabIndex = 0;
            this.grSkype.TabStop = false;
            this.grSkype.Text = "Skype";
            // 
            // lbProxySkype
            // 
            this.lbProxySkype.AutoSize = true;
            this.lbProxySkype.Location = new System.Drawing.Point(30, 26);
            this.lbProxySkype.Name = "lbProxySkype";
            this.lbProxySkype.Size = new System.Drawing.Size(72, 13);
            this.lbProxySkype.TabIndex = 0;
            this.lbProxySkype.Text = "Proxy type:";
            // 
            // cbProxySkype
            // 
            this.cbProxySkype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbProxySkype.FormattingEnabled = true;
            this.cbProxySkype.Items.AddRange(new object[] {
            "Auto Detect",
            "No Proxy",
            "HTTPS",
            "SOCKS5"});
            this.cbProxySkype.Location = new System.Drawing.Point(150, 23);
            this.cbProxySkype.Name = "cbProxySkype";
            this.cbProxySkype.Size = new System.Drawing.Size(200, 21);
            this.cbProxySkype.TabIndex = 1;
            this.cbProxySkype.SelectedIndexChanged += new System.EventHandler(this.cbProxySkype_SelectedIndexChanged);
            // 
            // lbHostSkype
            // 
            this.lbHostSkype.AutoSize = true;
            this.lbHostSkype.Location = new System.Drawing.Point(30, 56);
            this.lbHostSkype.Name = "lbHostSkype";
            this.lbHostSkype.Size = new System.Drawing.Size(35, 13);
            this.lbHostSkype.TabIndex = 2;
            this.lbHostSkype.Text = "Host:";
            // 
            // txtHostSkype
            // 
            this.txtHostSkype.Enabled = false;
            this.txtHostSkype.Location = new System.Drawing.Point(150, 53);
            this.txtHostSkype.Name = "txtHostSkype";
            this.txtHostSkype.Size = new System.Drawing.Size(200, 20);
            this.txtHostSkype.TabIndex = 3;
            this.txtHostSkype.TextChanged += new System.EventHandler(this.txtHostSkype_TextChanged);
            // 
            // lbPortSkype
            // 
            this.lbPortSkype.AutoSize = true;
            this.lbPortSkype.Location = new System.Drawing.Point(360, 56);
            this.lbPortSkype.Name = "lbPortSkype";
            this.lbPortSkype.Size = new System.Drawing.Size(35, 13);
            this.lbPortSkype.TabIndex = 4;
            this.lbPortSkype.Text = "Port:";
            // 
            // maskPortSkype
            // 
            this.maskPortSkype.Enabled = false;
            this.maskPortSkype.Location = new System.Drawing.Point(400, 53);
            this.maskPortSkype.Mask = "99999";
            this.maskPortSkype.Name = "maskPortSkype";
            this.maskPortSkype.Size = new System.Drawing.Size(60, 20);
            this.maskPortSkype.TabIndex = 5;
            this.maskPortSkype.ValidatingType = typeof(int);
            this.maskPortSkype.TextChanged += new System.EventHandler(this.maskPortSkype_TextChanged);
            this.maskPortSkype.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPortSkype_TypeValidationCompleted);
            // 
            // chkAuthenSkype
            // 
            this.chkAuthenSkype.AutoSize = true;
            this.chkAuthenSkype.Location = new System.Drawing.Point(30, 84);
            this.chkAuthenSkype.Name = "chkAuthenSkype";
            this.chkAuthenSkype.Size = new System.Drawing.Size(191, 17);
            this.chkAuthenSkype.TabIndex = 6;
            this.chkAuthenSkype.Text = "Enable proxy authentication";
            this.chkAuthenSkype.UseVisualStyleBackColor = true;
            this.chkAuthenSkype.CheckedChanged += new System.EventHandler(this.chkAuthenSkype_CheckedChanged);
            // 
            // lbUserSkype
            // 
            this.lbUserSkype.AutoSize = true;
            this.lbUserSkype.Location = new System.Drawing.Point(50, 112);
            this.lbUserSkype.Name = "lbUserSkype";
            this.lbUserSkype.Size = new System.Drawing.Size(35, 13);
            this.lbUserSkype.TabIndex = 7;
            this.lbUserSkype.Text = "User:";
            // 
            // txtUserSkype
            // 
            this.txtUserSkype.Enabled = false;
            this.txtUserSkype.Location = new System.Drawing.Point(150, 109);
            this.txtUserSkype.Name = "txtUserSkype";
            this.txtUserSkype.Size = new System.Drawing.Size(200, 20);
            this.txtUserSkype.TabIndex = 8;
            this.txtUserSkype.TextChanged += new System.EventHandler(this.txtUserSkype_TextChanged);
            // 
            // lbPassSkype
            // 
            this.lbPassSkype.AutoSize = true;
            this.lbPassSkype.Location = new System.Drawing.Point(50, 140);
            this.lbPassSkype.Name = "lbPassSkype";
            this.lbPassSkype.Size = new System.Drawing.Size(59, 13);
            this.lbPassSkype.TabIndex = 9;
            this.lbPassSkype.Text = "Password:";
            // 
            // txtPassSkype
            // 
            this.txtPassSkype.Enabled = false;
            this.txtPassSkype.Location = new System.Drawing.Point(150, 137);
            this.txtPassSkype.Name = "txtPassSkype";
            this.txtPassSkype.PasswordChar = '*';
            this.txtPassSkype.Size = new System.Drawing.Size(200, 20);
            this.txtPassSkype.TabIndex = 10;
            this.txtPassSkype.TextChanged += new System.EventHandler(this.txtPassSkype_TextChanged);
            // 
            // lbAvaSkype
            // 
            this.lbAvaSkype.AutoSize = true;
            this.lbAvaSkype.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvaSkype.Location = new System.Drawing.Point(12, 176);
            this.lbAvaSkype.Name = "lbAvaSkype";
            this.lbAvaSkype.Size = new System.Drawing.Size(128, 13);
            this.lbAvaSkype.TabIndex = 11;
            this.lbAvaSkype.Text = "Availability Options";
            // 
            // chkVoidChatSkype
            // 
            this.chkVoidChatSkype.AutoSize = true;
            this.chkVoidChatSkype.Location = new System.Drawing.Point(30, 198);
            this.chkVoidChatSkype.Name = "chkVoidChatSkype";
            this.chkVoidChatSkype.Size = new System.Drawing.Size(86, 17);
            this.chkVoidChatSkype.TabIndex = 12;
            this.chkVoidChatSkype.Text = "Voice chat";
            this.chkVoidChatSkype.UseVisualStyleBackColor = true;
            this.chkVoidChatSkype.CheckedChanged += new System.EventHandler(this.chkVoidChatSkype_CheckedChanged);
            // 
            // chkVideoChatSkype
            // 
            this.chkVideoChatSkype.AutoSize = true;
            this.chkVideoChatSkype.Location = new System.Drawing.Point(160, 198);
            this.chkVideoChatSkype.Name = "chkVideoChatSkype";
            this.chkVideoChatSkype.Size = new System.Drawing.Size(86, 17);
            this.chkVideoChatSkype.TabIndex = 13;
            this.chkVideoChatSkype.Text = "Video chat";
            this.chkVideoChatSkype.UseVisualStyleBackColor = true;
            this.chkVideoChatSkype.CheckedChanged += new System.EventHandler(this.chkVideoChatSkype_CheckedChanged);
            // 
            // grArchive
            // 
            this.grArchive.Controls.Add(this.lbMessLog);
            this.grArchive.Controls.Add(this.lbLogFomat);
            this.grArchive.Controls.Add(this.cbLogFormat);
            this.grArchive.Controls.Add(this.chkLogMessage);
            this.grArchive.Controls.Add(this.chkLogChat);
            this.grArchive.Controls.Add(this.lbSystemLog);
            this.grArchive.Controls.Add(this.chkEnable);
            this.grArchive.Controls.Add(this.chkLog_login);
            this.grArchive.Controls.Add(this.chkLogIdle);
            this.grArchive.Controls.Add(this.chkLogAway);
            this.grArchive.Location = new System.Drawing.Point(0, 0);
            this.grArchive.Name = "grArchive";
            this.grArchive.Size = new System.Drawing.Size(520, 415);
            this.grArchive.TabIndex = 0;
            this.grArchive.TabStop = false;
            this.grArchive.Text = "Archive";
            // 
            // lbMessLog
            // 
            this.lbMessLog.AutoSize = true;
            this.lbMessLog.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbMessLog.Location = new System.Drawing.Point(12, 20);
            this.lbMessLog.Name = "lbMessLog";
            this.lbMessLog.Size = new System.Drawing.Size(78, 13);
            this.lbMessLog.TabIndex = 0;
            this.lbMessLog.Text = "Message Logs";
            // 
            // lbLogFomat
            // 
            this.lbLogFomat.AutoSize = true;
            this.lbLogFomat.Location = new System.Drawing.Point(30, 46);
            this.lbLogFomat.Name = "lbLogFomat";
            this.lbLogFomat.Size = new System.Drawing.Size(72, 13);
            this.lbLogFomat.TabIndex = 1;
            this.lbLogFomat.Text = "Log format:";
            // 
            // cbLogFormat
            // 
            this.cbLogFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbLogFormat.FormattingEnabled = true;
            this.cbLogFormat.Items.AddRange(new object[] {
            "HTML",
            "Text"});
            this.cbLogFormat.Location = new System.Drawing.Point(150, 43);
            this.cbLogFormat.Name = "cbLogFormat";
            this.cbLogFormat.Size = new System.Drawing.Size(120, 21);
            this.cbLogFormat.TabIndex = 2;
            this.cbLogFormat.SelectedIndexChanged += new System.EventHandler(this.cbLogFormat_SelectedIndexChanged);
            // 
            // chkLogMessage
            // 
            this.chkLogMessage.AutoSize = true;
            this.chkLogMessage.Checked = true;
            this.chkLogMessage.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkLogMessage.Location = new System.Drawing.Point(30, 74);
            this.chkLogMessage.Name = "chkLogMessage";
            this.chkLogMessage.Size = new System.Drawing.Size(172, 17);
            this.chkLogMessage.TabIndex = 3;
            this.chkLogMessage.Text = "Log all instant messages";
            this.chkLogMessage.UseVisualStyleBackColor = true;
            this.chkLogMessage.CheckedChanged += new System.EventHandler(this.chkLogMessage_CheckedChanged);
            // 
            // chkLogChat
            // 
            this.chkLogChat.AutoSize = true;
            this.chkLogChat.Checked = true;
            this.chkLogChat.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkLogChat.Location = new System.Drawing.Point(30, 98);
            this.chkLogChat.Name = "chkLogChat";
            this.chkLogChat.Size = new System.Drawing.Size(104, 17);
            this.chkLogChat.TabIndex = 4;
            this.chkLogChat.Text = "Log all chats";
            this.chkLogChat.UseVisualStyleBackColor = true;
            this.chkLogChat.CheckedChanged += new System.EventHandler(this.chkLogChat_CheckedChanged);
            // 
            // lbSystemLog
            // 
            this.lbSystemLog.AutoSize = true;
            this.lbSystemLog.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbSystemLog.Location = new System.Drawing.Point(12, 132);
            this.lbSystemLog.Name = "lbSystemLog";
            this.lbSystemLog.Size = new System.Drawing.Size(66, 13);
            this.lbSystemLog.TabIndex = 5;
            this.lbSystemLog.Text = "System Log";
            // 
            // chkEnable
            // 
            this.chkEnable.AutoSize = true;
            this.chkEnable.Location = new System.Drawing.Point(30, 154);
            this.chkEnable.Name = "chkEnable";
            this.chkEnable.Size = new System.Drawing.Size(129, 17);
            this.chkEnable.TabIndex = 6;
            this.chkEnable.Text = "Enable system log";
            this.chkEnable.UseVisualStyleBackColor = true;
            this.chkEnable.CheckedChanged += new System.EventHandler(this.chkEnable_CheckedChanged);
            // 
            // chkLog_login
            // 
            this.chkLog_login.AutoSize = true;
            this.chkLog_login.Enabled = false;
            this.chkLog_login.Location = new System.Drawing.Point(50, 178);
            this.chkLog_login.Name = "chkLog_login";
            this.chkLog_login.Size = new System.Drawing.Size(210, 17);
            this.chkLog_login.TabIndex = 7;
            this.chkLog_login.Text = "Log when a user logs in or out";
            this.chkLog_login.UseVisualStyleBackColor = true;
            this.chkLog_login.CheckedChanged += new System.EventHandler(this.chkLog_login_CheckedChanged);
            // 
            // chkLogIdle
            // 
            this.chkLogIdle.AutoSize = true;
            this.chkLogIdle.Enabled = false;
            this.chkLogIdle.Location = new System.Drawing.Point(50, 202);
            this.chkLogIdle.Name = "chkLogIdle";
            this.chkLogIdle.Size = new System.Drawing.Size(265, 17);
            this.chkLogIdle.TabIndex = 8;
            this.chkLogIdle.Text = "Log when a user becomes idle or returns";
            this.chkLogIdle.UseVisualStyleBackColor = true;
            this.chkLogIdle.CheckedChanged += new System.EventHandler(this.chkLogIdle_CheckedChanged);
            // 
            // chkLogAway
            // 
            this.chkLogAway.AutoSize = true;
            this.chkLogAway.Enabled = false;
            this.chkLogAway.Location = new System.Drawing.Point(50, 226);
            this.chkLogAway.Name = "chkLogAway";
            this.chkLogAway.Size = new System.Drawing.Size(265, 17);
            this.chkLogAway.TabIndex = 9;
            this.chkLogAway.Text = "Log when a user goes away or comes back";
            this.chkLogAway.UseVisualStyleBackColor = true;
            this.chkLogAway.CheckedChanged += new System.EventHandler(this.chkLogAway_CheckedChanged);
            // 
            // grPlugins
            // 
            this.grPlugins.Controls.Add(this.lvPlugins);
            this.grPlugins.Controls.Add(this.tabPlugin);
            this.grPlugins.Location = new System.Drawing.Point(0, 0);
            this.grPlugins.Name = "grPlugins";
            this.grPlugins.Size = new System.Drawing.Size(520, 415);
            this.grPlugins.TabIndex = 0;
            this.grPlugins.TabStop = false;
            this.grPlugins.Text = "Plugins";
            // 
            // lvPlugins
            // 
            this.lvPlugins.CheckBoxes = true;
            this.lvPlugins.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chLoad,
            this.chName,
            this.chDescription});
            this.lvPlugins.FullRowSelect = true;
            this.lvPlugins.Location = new System.Drawing.Point(12, 20);
            this.lvPlugins.Name = "lvPlugins";
            this.lvPlugins.Size = new System.Drawing.Size(496, 200);
            this.lvPlugins.TabIndex = 0;
            // 
            // chLoad
            // 
            this.chLoad.Text = "Load";
            this.chLoad.Width = 50;
            // 
            // chName
            // 
            this.chName.Text = "Name";
            this.chName.Width = 150;
            // 
            // chDescription
            // 
            this.chDescription.Text = "Description";
            this.chDescription.Width = 270;
            // 
            // tabPlugin
            // 
            this.tabPlugin.Controls.Add(this.tabDescription);
            this.tabPlugin.Controls.Add(this.tabDetails);
            this.tabPlugin.Location = new System.Drawing.Point(12, 230);
            this.tabPlugin.Name = "tabPlugin";
            this.tabPlugin.Size = new System.Drawing.Size(496, 170);
            this.tabPlugin.TabIndex = 1;
            // 
            // tabDescription
            // 
            this.tabDescription.Location = new System.Drawing.Point(4, 22);
            this.tabDescription.Name = "tabDescription";
            this.tabDescription.Padding = new System.Windows.Forms.Padding(3);
            this.tabDescription.Size = new System.Drawing.Size(488, 144);
            this.tabDescription.TabIndex = 0;
            this.tabDescription.Text = "Description";
            this.tabDescription.UseVisualStyleBackColor = true;
            // 
            // tabDetails
            // 
            this.tabDetails.Location = new System.Drawing.Point(4, 22);
            this.tabDetails.Name = "tabDetails";
            this.tabDetails.Padding = new System.Windows.Forms.Padding(3);
            this.tabDetails.Size = new System.Drawing.Size(488, 144);
            this.tabDetails.TabIndex = 1;
            this.tabDetails.Text = "Details";
            this.tabDetails.UseVisualStyleBackColor = true;
            // 
            // grPOP3
            // 
            this.grPOP3.Controls.Add(this.lbServerPOP3);
            this.grPOP3.Controls.Add(this.txtPOP3Server);
            this.grPOP3.Controls.Add(this.lbPortPOP3);
            this.grPOP3.Controls.Add(this.maskPOP3Port);
            this.grPOP3.Controls.Add(this.lbUserPOP3);
            this.grPOP3.Controls.Add(this.txtUserNamePOP3);
            this.grPOP3.Controls.Add(this.lbPasswordPOP3);
            this.grPOP3.Controls.Add(this.txtPasswordPOP3);
            this.grPOP3.Controls.Add(this.lbEmailProgram);
            this.grPOP3.Controls.Add(this.txtEmailProgram);
            this.grPOP3.Controls.Add(this.btNew);
            this.grPOP3.Controls.Add(this.btAddUsername);
            this.grPOP3.Controls.Add(this.btReplace);
            this.grPOP3.Controls.Add(this.btRemoveUsername);
            this.grPOP3.Controls.Add(this.lbAccountList);
            this.grPOP3.Controls.Add(this.lsAccountListPOP3);
            this.grPOP3.Location = new System.Drawing.Point(0, 0);
            this.grPOP3.Name = "grPOP3";
            this.grPOP3.Size = new System.Drawing.Size(520, 415);
            this.grPOP3.TabIndex = 0;
            this.grPOP3.TabStop = false;
            this.grPOP3.Text = "POP3 Mail";
            // 
            // lbServerPOP3
            // 
            this.lbServerPOP3.AutoSize = true;
            this.lbServerPOP3.Location = new System.Drawing.Point(30, 26);
            this.lbServerPOP3.Name = "lbServerPOP3";
            this.lbServerPOP3.Size = new System.Drawing.Size(78, 13);
            this.lbServerPOP3.TabIndex = 0;
            this.lbServerPOP3.Text = "POP3 server:";
            // 
            // txtPOP3Server
            // 
            this.txtPOP3Server.Location = new System.Drawing.Point(150, 23);
            this.txtPOP3Server.Name = "txtPOP3Server";
            this.txtPOP3Server.Size = new System.Drawing.Size(200, 20);
            this.txtPOP3Server.TabIndex = 1;
            this.txtPOP3Server.TextChanged += new System.EventHandler(this.txtPOP3Server_TextChanged);
            // 
            // lbPortPOP3
            // 
            this.lbPortPOP3.AutoSize = true;
            this.lbPortPOP3.Location = new System.Drawing.Point(360, 26);
            this.lbPortPOP3.Name = "lbPortPOP3";
            this.lbPortPOP3.Size = new System.Drawing.Size(35, 13);
            this.lbPortPOP3.TabIndex = 2;
            this.lbPortPOP3.Text = "Port:";
            // 
            // maskPOP3Port
            // 
            this.maskPOP3Port.Location = new System.Drawing.Point(400, 23);
            this.maskPOP3Port.Mask = "99999";
            this.maskPOP3Port.Name = "maskPOP3Port";
            this.maskPOP3Port.Size = new System.Drawing.Size(60, 20);
            this.maskPOP3Port.TabIndex = 3;
            this.maskPOP3Port.Text = "110";
            this.maskPOP3Port.ValidatingType = typeof(int);
            this.maskPOP3Port.TextChanged += new System.EventHandler(this.maskPOP3Port_TextChanged);
            this.maskPOP3Port.TypeValidationCompleted += new System.Windows.Forms.TypeValidationEventHandler(this.maskPOP3Port_TypeValidationCompleted);
            // 
            // lbUserPOP3
            // 
            this.lbUserPOP3.AutoSize = true;
            this.lbUserPOP3.Location = new System.Drawing.Point(30, 54);
            this.lbUserPOP3.Name = "lbUserPOP3";
            this.lbUserPOP3.Size = new System.Drawing.Size(59, 13);
            this.lbUserPOP3.TabIndex = 4;
            this.lbUserPOP3.Text = "Username:";
            // 
            // txtUserNamePOP3
            // 
            this.txtUserNamePOP3.Location = new System.Drawing.Point(150, 51);
            this.txtUserNamePOP3.Name = "txtUserNamePOP3";
            this.txtUserNamePOP3.Size = new System.Drawing.Size(200, 20);
            this.txtUserNamePOP3.TabIndex = 5;
            this.txtUserNamePOP3.TextChanged += new System.EventHandler(this.txtUserNamePOP3_TextChanged_1);
            // 
            // lbPasswordPOP3
            // 
            this.lbPasswordPOP3.AutoSize = true;
            this.lbPasswordPOP3.Location = new System.Drawing.Point(30, 82);
            this.lbPasswordPOP3.Name = "lbPasswordPOP3";
            this.lbPasswordPOP3.Size = new System.Drawing.Size(59, 13);
            this.lbPasswordPOP3.TabIndex = 6;
            this.lbPasswordPOP3.Text = "Password:";
            // 
            // txtPasswordPOP3
            // 
            this.txtPasswordPOP3.Location = new System.Drawing.Point(150, 79);
            this.txtPasswordPOP3.Name = "txtPasswordPOP3";
            this.txtPasswordPOP3.PasswordChar = '*';
            this.txtPasswordPOP3.Size = new System.Drawing.Size(200, 20);
            this.txtPasswordPOP3.TabIndex = 7;
            this.txtPasswordPOP3.TextChanged += new System.EventHandler(this.txtPasswordPOP3_TextChanged_1);
            // 
            // lbEmailProgram
            // 
            this.lbEmailProgram.AutoSize = true;
            this.lbEmailProgram.Location = new System.Drawing.Point(30, 110);
            this.lbEmailProgram.Name = "lbEmailProgram";
            this.lbEmailProgram.Size = new System.Drawing.Size(84, 13);
            this.lbEmailProgram.TabIndex = 8;
            this.lbEmailProgram.Text = "Mail program:";
            // 
            // txtEmailProgram
            // 
            this.txtEmailProgram.Location = new System.Drawing.Point(150, 107);
            this.txtEmailProgram.Name = "txtEmailProgram";
            this.txtEmailProgram.Size = new System.Drawing.Size(200, 20);
            this.txtEmailProgram.TabIndex = 9;
            this.txtEmailProgram.TextChanged += new System.EventHandler(this.txtEmailProgram_TextChanged);
            // 
            // btNew
            // 
            this.btNew.Location = new System.Drawing.Point(150, 138);
            this.btNew.Name = "btNew";
            this.btNew.Size = new System.Drawing.Size(75, 23);
            this.btNew.TabIndex = 10;
            this.btNew.Text = "New";
            this.btNew.UseVisualStyleBackColor = true;
            this.btNew.Click += new System.EventHandler(this.btNew_Click);
            // 
            // btAddUsername
            // 
            this.btAddUsername.Enabled = false;
            this.btAddUsername.Location = new System.Drawing.Point(231, 138);
            this.btAddUsername.Name = "btAddUsername";
            this.btAddUsername.Size = new System.Drawing.Size(75, 23);
            this.btAddUsername.TabIndex = 11;
            this.btAddUsername.Text = "Add";
            this.btAddUsername.UseVisualStyleBackColor = true;
            this.btAddUsername.Click += new System.EventHandler(this.btAddUsername_Click);
            // 
            // btReplace
            // 
            this.btReplace.Enabled = false;
            this.btReplace.Location = new System.Drawing.Point(312, 138);
            this.btReplace.Name = "btReplace";
            this.btReplace.Size = new System.Drawing.Size(75, 23);
            this.btReplace.TabIndex = 12;
            this.btReplace.Text = "Replace";
            this.btReplace.UseVisualStyleBackColor = true;
            this.btReplace.Click += new System.EventHandler(this.btReplace_Click);
            // 
            // btRemoveUsername
            // 
            this.btRemoveUsername.Enabled = false;
            this.btRemoveUsername.Location = new System.Drawing.Point(393, 138);
            this.btRemoveUsername.Name = "btRemoveUsername";
            this.btRemoveUsername.Size = new System.Drawing.Size(75, 23);
            this.btRemoveUsername.TabIndex = 13;
            this.btRemoveUsername.Text = "Remove";
            this.btRemoveUsername.UseVisualStyleBackColor = true;
            this.btRemoveUsername.Click += new System.EventHandler(this.btRemoveUsername_Click);
            this.btRemoveUsername.EnabledChanged += new System.EventHandler(this.btRemoveUsername_EnabledChanged);
            // 
            // lbAccountList
            // 
            this.lbAccountList.AutoSize = true;
            this.lbAccountList.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAccountList.Location = new System.Drawing.Point(12, 176);
            this.lbAccountList.Name = "lbAccountList";
            this.lbAccountList.Size = new System.Drawing.Size(78, 13);
            this.lbAccountList.TabIndex = 14;
            this.lbAccountList.Text = "Account list";
            // 
            // lsAccountListPOP3
            // 
            this.lsAccountListPOP3.FormattingEnabled = true;
            this.lsAccountListPOP3.Location = new System.Drawing.Point(30, 198);
            this.lsAccountListPOP3.Name = "lsAccountListPOP3";
            this.lsAccountListPOP3.Size = new System.Drawing.Size(438, 186);
            this.lsAccountListPOP3.TabIndex = 15;
            this.lsAccountListPOP3.SelectedIndexChanged += new System.EventHandler(this.lsAccountListPOP3_SelectedIndexChanged);
            // 
            // grTyping
            // 
            this.grTyping.Controls.Add(this.lbTypingNotify);
            this.grTyping.Controls.Add(this.tvTyping);
            this.grTyping.Controls.Add(this.chkShowTypingMessage);
            this.grTyping.Controls.Add(this.lblShowTyping);
            this.grTyping.Controls.Add(this.chkUpdateInactiveTyping);
            this.grTyping.Controls.Add(this.lblUpdateInactiveMessage);
            this.grTyping.Controls.Add(this.chkShowTypingNoMessage);
            this.grTyping.Controls.Add(this.rdFlashTrayTyping);
            this.grTyping.Controls.Add(this.rdShowBalloonTyping);
            this.grTyping.Location = new System.Drawing.Point(0, 0);
            this.grTyping.Name = "grTyping";
            this.grTyping.Size = new System.Drawing.Size(520, 415);
            this.grTyping.TabIndex = 0;
            this.grTyping.TabStop = false;
            this.grTyping.Text = "Typing Notification";
            // 
            // lbTypingNotify
            // 
            this.lbTypingNotify.AutoSize = true;
            this.lbTypingNotify.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbTypingNotify.Location = new System.Drawing.Point(12, 20);
            this.lbTypingNotify.Name = "lbTypingNotify";
            this.lbTypingNotify.Size = new System.Drawing.Size(177, 13);
            this.lbTypingNotify.TabIndex = 0;
            this.lbTypingNotify.Text = "Send typing notification to:";
            // 
            // tvTyping
            // 
            this.tvTyping.CheckBoxes = true;
            this.tvTyping.Location = new System.Drawing.Point(30, 42);
            this.tvTyping.Name = "tvTyping";
            treeNode20.Name = "ndNewContact";
            treeNode20.Text = "New contacts";
            this.tvTyping.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
            treeNode20});
            this.tvTyping.Size = new System.Drawing.Size(250, 60);
            this.tvTyping.TabIndex = 1;
            this.tvTyping.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.tvTyping_AfterCheck);
            // 
            // chkShowTypingMessage
            // 
            this.chkShowTypingMessage.AutoSize = true;
            this.chkShowTypingMessage.Checked = true;
            this.chkShowTypingMessage.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShowTypingMessage.Location = new System.Drawing.Point(30, 120);
            this.chkShowTypingMessage.Name = "chkShowTypingMessage";
            this.chkShowTypingMessage.Size = new System.Drawing.Size(15, 14);
            this.chkShowTypingMessage.TabIndex = 2;
            this.chkShowTypingMessage.Text = "";
            this.chkShowTypingMessage.UseVisualStyleBackColor = true;
            this.chkShowTypingMessage.CheckedChanged += new System.EventHandler(this.chkShowTypingMessage_CheckedChanged);
            // 
            // lblShowTyping
            // 
            this.lblShowTyping.AutoSize = true;
            this.lblShowTyping.Location = new System.Drawing.Point(48, 121);
            this.lblShowTyping.Name = "lblShowTyping";
            this.lblShowTyping.Size = new System.Drawing.Size(245, 13);
            this.lblShowTyping.TabIndex = 3;
            this.lblShowTyping.Text = "Show when a contact is typing a message";
            this.lblShowTyping.Click += new System.EventHandler(this.lblShowTyping_Click);
            // 
            // chkUpdateInactiveTyping
            // 
            this.chkUpdateInactiveTyping.AutoSize = true;
            this.chkUpdateInactiveTyping.Checked = true;
            this.chkUpdateInactiveTyping.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkUpdateInactiveTyping.Location = new System.Drawing.Point(30, 146);
            this.chkUpdateInactiveTyping.Name = "chkUpdateInactiveTyping";
            this.chkUpdateInactiveTyping.Size = new System.Drawing.Size(15, 14);
            this.chkUpdateInactiveTyping.TabIndex = 4;
            this.chkUpdateInactiveTyping.Text = "";
            this.chkUpdateInactiveTyping.UseVisualStyleBackColor = true;
            this.chkUpdateInactiveTyping.CheckedChanged += new System.EventHandler(this.chkUpdateInactiveTyping_CheckedChanged);
            // 
            // lblUpdateInactiveMessage
            // 
            this.lblUpdateInactiveMessage.AutoSize = true;
            this.lblUpdateInactiveMessage.Location = new System.Drawing.Point(48, 147);
            this.lblUpdateInactiveMessage.Name = "lblUpdateInactiveMessage";
            this.lblUpdateInactiveMessage.Size = new System.Drawing.Size(283, 13);
            this.lblUpdateInactiveMessage.TabIndex = 5;
            this.lblUpdateInactiveMessage.Text = "Update the message window when it is inactive";
            this.lblUpdateInactiveMessage.Click += new System.EventHandler(this.lblUpdateInactiveMessage_Click);
            // 
            // chkShowTypingNoMessage
            // 
            this.chkShowTypingNoMessage.AutoSize = true;
            this.chkShowTypingNoMessage.Checked = true;
            this.chkShowTypingNoMessage.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShowTypingNoMessage.Location = new System.Drawing.Point(30, 172);
            this.chkShowTypingNoMessage.Name = "chkShowTypingNoMessage";
            this.chkShowTypingNoMessage.Size = new System.Drawing.Size(365, 17);
            this.chkShowTypingNoMessage.TabIndex = 6;
            this.chkShowTypingNoMessage.Text = "Show typing notification when no message window is open";
            this.chkShowTypingNoMessage.UseVisualStyleBackColor = true;
            this.chkShowTypingNoMessage.CheckedChanged += new System.EventHandler(this.chkShowTypingNoMessage_CheckedChanged);
            // 
            // rdFlashTrayTyping
            // 
            this.rdFlashTrayTyping.AutoSize = true;
            this.rdFlashTrayTyping.Location = new System.Drawing.Point(50, 198);
            this.rdFlashTrayTyping.Name = "rdFlashTrayTyping";
            this.rdFlashTrayTyping.Size = new System.Drawing.Size(141, 17);
            this.rdFlashTrayTyping.TabIndex = 7;
            this.rdFlashTrayTyping.Text = "Flash the tray icon";
            this.rdFlashTrayTyping.UseVisualStyleBackColor = true;
            this.rdFlashTrayTyping.CheckedChanged += new System.EventHandler(this.rdFlashTrayTyping_CheckedChanged);
            // 
            // rdShowBalloonTyping
            // 
            this.rdShowBalloonTyping.AutoSize = true;
            this.rdShowBalloonTyping.Checked = true;
            this.rdShowBalloonTyping.Location = new System.Drawing.Point(50, 222);
            this.rdShowBalloonTyping.Name = "rdShowBalloonTyping";
            this.rdShowBalloonTyping.Size = new System.Drawing.Size(110, 17);
            this.rdShowBalloonTyping.TabIndex = 8;
            this.rdShowBalloonTyping.Text = "Show a balloon";
            this.rdShowBalloonTyping.UseVisualStyleBackColor = true;
            this.rdShowBalloonTyping.CheckedChanged += new System.EventHandler(this.rdShowBalloonTyping_CheckedChanged);
            // 
            // grAlert
            // 
            this.grAlert.Controls.Add(this.chkEnableAlert);
            this.grAlert.Controls.Add(this.panel1);
            this.grAlert.Location = new System.Drawing.Point(0, 0);
            this.grAlert.Name = "grAlert";
            this.grAlert.Size = new System.Drawing.Size(520, 415);
            this.grAlert.TabIndex = 0;
            this.grAlert.TabStop = false;
            this.grAlert.Text = "Alert & Sounds";
            // 
            // chkEnableAlert
            // 
            this.chkEnableAlert.AutoSize = true;
            this.chkEnableAlert.Checked = true;
            this.chkEnableAlert.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkEnableAlert.Location = new System.Drawing.Point(12, 22);
            this.chkEnableAlert.Name = "chkEnableAlert";
            this.chkEnableAlert.Size = new System.Drawing.Size(141, 17);
            this.chkEnableAlert.TabIndex = 0;
            this.chkEnableAlert.Text = "Enable alert sounds";
            this.chkEnableAlert.UseVisualStyleBackColor = true;
            this.chkEnableAlert.CheckedChanged += new System.EventHandler(this.chkEnableAlert_CheckedChanged);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.grAlertWhen);
            this.panel1.Controls.Add(this.lbAlertMe);
            this.panel1.Controls.Add(this.chkShowMessageAlert);
            this.panel1.Controls.Add(this.chkPlayingAlert);
            this.panel1.Controls.Add(this.txtURLSoundAlert);
            this.panel1.Controls.Add(this.btPlaySoundAlert);
            this.panel1.Controls.Add(this.btBrowseAlert);
            this.panel1.Controls.Add(this.chkFlashingAlert);
            this.panel1.Controls.Add(this.chkShowMessageAlertBottom);
            this.panel1.Controls.Add(this.chkShowIconAlert);
            this.panel1.Location = new System.Drawing.Point(6, 46);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(508, 300);
            this.panel1.TabIndex = 1;
            // 
            // grAlertWhen
            // 
            this.grAlertWhen.Controls.Add(this.lsAlertMeWhen);
            this.grAlertWhen.Location = new System.Drawing.Point(34, 0);
            this.grAlertWhen.Name = "grAlertWhen";
            this.grAlertWhen.Size = new System.Drawing.Size(330, 150);
            this.grAlertWhen.TabIndex = 0;
            this.grAlertWhen.TabStop = false;
            this.grAlertWhen.Text = "Alert me when";
            // 
            // lsAlertMeWhen
            // 
            this.lsAlertMeWhen.FormattingEnabled = true;
            this.lsAlertMeWhen.Items.AddRange(new object[] {
            "Contact comes online",
            "Contact goes offline",
            "I receive an instant message",
            "I receive an e-mail"});
            this.lsAlertMeWhen.Location = new System.Drawing.Point(10, 18);
            this.lsAlertMeWhen.Name = "lsAlertMeWhen";
            this.lsAlertMeWhen.Size = new System.Drawing.Size(310, 121);
            this.lsAlertMeWhen.TabIndex = 0;
            this.lsAlertMeWhen.SelectedIndexChanged += new System.EventHandler(this.lsAlertMeWhen_SelectedIndexChanged);
            // 
            // lbAlertMe
            // 
            this.lbAlertMe.AutoSize = true;
            this.lbAlertMe.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAlertMe.Location = new System.Drawing.Point(34, 170);
            this.lbAlertMe.Name = "lbAlertMe";
            this.lbAlertMe.Size = new System.Drawing.Size(78, 13);
            this.lbAlertMe.TabIndex = 1;
            this.lbAlertMe.Text = "Alert me by:";
            // 
            // chkShowMessageAlert
            // 
            this.chkShowMessageAlert.AutoSize = true;
            this.chkShowMessageAlert.Checked = true;
            this.chkShowMessageAlert.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShowMessageAlert.Location = new System.Drawing.Point(40, 200);
            this.chkShowMessageAlert.Name = "chkShowMessageAlert";
            this.chkShowMessageAlert.Size = new System.Drawing.Size(234, 17);
            this.chkShowMessageAlert.TabIndex = 2;
            this.chkShowMessageAlert.Text = "Show a message at the bottom right";
            this.chkShowMessageAlert.UseVisualStyleBackColor = true;
            this.chkShowMessageAlert.CheckedChanged += new System.EventHandler(this.chkShowMessageAlert_CheckedChanged);
            // 
            // chkPlayingAlert
            // 
            this.chkPlayingAlert.AutoSize = true;
            this.chkPlayingAlert.Checked = true;
            this.chkPlayingAlert.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkPlayingAlert.Location = new System.Drawing.Point(40, 232);
            this.chkPlayingAlert.Name = "chkPlayingAlert";
            this.chkPlayingAlert.Size = new System.Drawing.Size(86, 17);
            this.chkPlayingAlert.TabIndex = 3;
            this.chkPlayingAlert.Text = "Play sound";
            this.chkPlayingAlert.UseVisualStyleBackColor = true;
            this.chkPlayingAlert.CheckedChanged += new System.EventHandler(this.chkPlayingAlert_CheckedChanged);
            // 
            // txtURLSoundAlert
            // 
            this.txtURLSoundAlert.Location = new System.Drawing.Point(144, 233);
            this.txtURLSoundAlert.Name = "txtURLSoundAlert";
            this.txtURLSoundAlert.Size = new System.Drawing.Size(195, 20);
            this.txtURLSoundAlert.TabIndex = 4;
            this.txtURLSoundAlert.TextChanged += new System.EventHandler(this.txtURLSoundAlert_TextChanged);
            // 
            // btPlaySoundAlert
            // 
            this.btPlaySoundAlert.Location = new System.Drawing.Point(344, 231);
            this.btPlaySoundAlert.Name = "btPlaySoundAlert";
            this.btPlaySoundAlert.Size = new System.Drawing.Size(36, 23);
            this.btPlaySoundAlert.TabIndex = 5;
            this.btPlaySoundAlert.Text = ">";
            this.btPlaySoundAlert.UseVisualStyleBackColor = true;
            this.btPlaySoundAlert.Click += new System.EventHandler(this.btPlaySoundAlert_Click);
            // 
            // btBrowseAlert
            // 
            this.btBrowseAlert.Location = new System.Drawing.Point(384, 231);
            this.btBrowseAlert.Name = "btBrowseAlert";
            this.btBrowseAlert.Size = new System.Drawing.Size(75, 23);
            this.btBrowseAlert.TabIndex = 6;
            this.btBrowseAlert.Text = "Browse...";
            this.btBrowseAlert.UseVisualStyleBackColor = true;
            this.btBrowseAlert.Click += new System.EventHandler(this.btBrowseAlert_Click);
            // 
            // chkFlashingAlert
            // 
            this.chkFlashingAlert.AutoSize = true;
            this.chkFlashingAlert.Checked = true;
            this.chkFlashingAlert.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkFlashingAlert.Location = new System.Drawing.Point(40, 200);
            this.chkFlashingAlert.Name = "chkFlashingAlert";
            this.chkFlashingAlert.Size = new System.Drawing.Size(172, 17);
            this.chkFlashingAlert.TabIndex = 7;
            this.chkFlashingAlert.Text = "Flash the message window";
            this.chkFlashingAlert.UseVisualStyleBackColor = true;
            this.chkFlashingAlert.Visible = false;
            this.chkFlashingAlert.CheckedChanged += new System.EventHandler(this.chkFlashingAlert_CheckedChanged);
            // 
            // chkShowMessageAlertBottom
            // 
            this.chkShowMessageAlertBottom.AutoSize = true;
            this.chkShowMessageAlertBottom.Checked = true;
            this.chkShowMessageAlertBottom.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShowMessageAlertBottom.Location = new System.Drawing.Point(40, 264);
            this.chkShowMessageAlertBottom.Name = "chkShowMessageAlertBottom";
            this.chkShowMessageAlertBottom.Size = new System.Drawing.Size(247, 17);
            this.chkShowMessageAlertBottom.TabIndex = 8;
            this.chkShowMessageAlertBottom.Text = "Show the message at the bottom right";
            this.chkShowMessageAlertBottom.UseVisualStyleBackColor = true;
            this.chkShowMessageAlertBottom.Visible = false;
            this.chkShowMessageAlertBottom.CheckedChanged += new System.EventHandler(this.chkShowMessageAlertBottom_CheckedChanged);
            // 
            // chkShowIconAlert
            // 
            this.chkShowIconAlert.AutoSize = true;
            this.chkShowIconAlert.Checked = true;
            this.chkShowIconAlert.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShowIconAlert.Location = new System.Drawing.Point(40, 264);
            this.chkShowIconAlert.Name = "chkShowIconAlert";
            this.chkShowIconAlert.Size = new System.Drawing.Size(216, 17);
            this.chkShowIconAlert.TabIndex = 9;
            this.chkShowIconAlert.Text = "Show an icon in the system tray";
            this.chkShowIconAlert.UseVisualStyleBackColor = true;
            this.chkShowIconAlert.Visible = false;
            this.chkShowIconAlert.CheckedChanged += new System.EventHandler(this.chkShowIconAlert_CheckedChanged);
            // 
            // grAudio
            // 
            this.grAudio.Controls.Add(this.lbQuanlity);
            this.grAudio.Controls.Add(this.grMicroPhone);
            this.grAudio.Controls.Add(this.grSpeaker);
            this.grAudio.Controls.Add(this.grRingstone);
            this.grAudio.Location = new System.Drawing.Point(0, 0);
            this.grAudio.Name = "grAudio";
            this.grAudio.Size = new System.Drawing.Size(520, 415);
            this.grAudio.TabIndex = 0;
            this.grAudio.TabStop = false;
            this.grAudio.Text = "Audio";
            // 
            // lbQuanlity
            // 
            this.lbQuanlity.AutoSize = true;
            this.lbQuanlity.Location = new System.Drawing.Point(12, 22);
            this.lbQuanlity.Name = "lbQuanlity";
            this.lbQuanlity.Size = new System.Drawing.Size(53, 13);
            this.lbQuanlity.TabIndex = 0;
            this.lbQuanlity.Text = "Quality:";
            // 
            // grMicroPhone
            // 
            this.grMicroPhone.Controls.Add(this.lbVolumeMicro);
            this.grMicroPhone.Controls.Add(this.lbDeviceMicro);
            this.grMicroPhone.Location = new System.Drawing.Point(12, 48);
            this.grMicroPhone.Name = "grMicroPhone";
            this.grMicroPhone.Size = new System.Drawing.Size(496, 70);
            this.grMicroPhone.TabIndex = 1;
            this.grMicroPhone.TabStop = false;
            this.grMicroPhone.Text = "Microphone";
            // 
            // lbVolumeMicro
            // 
            this.lbVolumeMicro.AutoSize = true;
            this.lbVolumeMicro.Location = new System.Drawing.Point(16, 22);
            this.lbVolumeMicro.Name = "lbVolumeMicro";
            this.lbVolumeMicro.Size = new System.Drawing.Size(47, 13);
            this.lbVolumeMicro.TabIndex = 0;
            this.lbVolumeMicro.Text = "Volume:";
            // 
            // lbDeviceMicro
            // 
            this.lbDeviceMicro.AutoSize = true;
            this.lbDeviceMicro.Location = new System.Drawing.Point(16, 44);
            this.lbDeviceMicro.Name = "lbDeviceMicro";
            this.lbDeviceMicro.Size = new System.Drawing.Size(47, 13);
            this.lbDeviceMicro.TabIndex = 1;
            this.lbDeviceMicro.Text = "Device:";
            // 
            // grSpeaker
            // 
            this.grSpeaker.Controls.Add(this.lbVolumeSpeaker);
            this.grSpeaker.Controls.Add(this.lbDeviceSpeaker);
            this.grSpeaker.Location = new System.Drawing.Point(12, 126);
            this.grSpeaker.Name = "grSpeaker";
            this.grSpeaker.Size = new System.Drawing.Size(496, 70);
            this.grSpeaker.TabIndex = 2;
            this.grSpeaker.TabStop = false;
            this.grSpeaker.Text = "Speaker";
            // 
            // lbVolumeSpeaker
            // 
            this.lbVolumeSpeaker.AutoSize = true;
            this.lbVolumeSpeaker.Location = new System.Drawing.Point(16, 22);
            this.lbVolumeSpeaker.Name = "lbVolumeSpeaker";
            this.lbVolumeSpeaker.Size = new System.Drawing.Size(47, 13);
            this.lbVolumeSpeaker.TabIndex = 0;
            this.lbVolumeSpeaker.Text = "Volume:";
            // 
            // lbDeviceSpeaker
            // 
            this.lbDeviceSpeaker.AutoSize = true;
            this.lbDeviceSpeaker.Location = new System.Drawing.Point(16, 44);
            this.lbDeviceSpeaker.Name = "lbDeviceSpeaker";
            this.lbDeviceSpeaker.Size = new System.Drawing.Size(47, 13);
            this.lbDeviceSpeaker.TabIndex = 1;
            this.lbDeviceSpeaker.Text = "Device:";
            // 
            // grRingstone
            // 
            this.grRingstone.Controls.Add(this.chkPlayRingstone);
            this.grRingstone.Controls.Add(this.lbFileRengstone);
            this.grRingstone.Controls.Add(this.txtFileRingstone);
            this.grRingstone.Controls.Add(this.btBrowseRingstone);
            this.grRingstone.Location = new System.Drawing.Point(12, 204);
            this.grRingstone.Name = "grRingstone";
            this.grRingstone.Size = new System.Drawing.Size(496, 80);
            this.grRingstone.TabIndex = 3;
            this.grRingstone.TabStop = false;
            this.grRingstone.Text = "Ringtone";
            // 
            // chkPlayRingstone
            // 
            this.chkPlayRingstone.AutoSize = true;
            this.chkPlayRingstone.Location = new System.Drawing.Point(16, 20);
            this.chkPlayRingstone.Name = "chkPlayRingstone";
            this.chkPlayRingstone.Size = new System.Drawing.Size(104, 17);
            this.chkPlayRingstone.TabIndex = 0;
            this.chkPlayRingstone.Text = "Play ringtone";
            this.chkPlayRingstone.UseVisualStyleBackColor = true;
            this.chkPlayRingstone.CheckedChanged += new System.EventHandler(this.chkPlayRingstone_CheckedChanged);
            // 
            // lbFileRengstone
            // 
            this.lbFileRengstone.AutoSize = true;
            this.lbFileRengstone.Location = new System.Drawing.Point(16, 50);
            this.lbFileRengstone.Name = "lbFileRengstone";
            this.lbFileRengstone.Size = new System.Drawing.Size(35, 13);
            this.lbFileRengstone.TabIndex = 1;
            this.lbFileRengstone.Text = "File:";
            // 
            // txtFileRingstone
            // 
            this.txtFileRingstone.Enabled = false;
            this.txtFileRingstone.Location = new System.Drawing.Point(70, 47);
            this.txtFileRingstone.Name = "txtFileRingstone";
            this.txtFileRingstone.Size = new System.Drawing.Size(300, 20);
            this.txtFileRingstone.TabIndex = 2;
            // 
            // btBrowseRingstone
            // 
            this.btBrowseRingstone.Enabled = false;
            this.btBrowseRingstone.Location = new System.Drawing.Point(380, 45);
            this.btBrowseRingstone.Name = "btBrowseRingstone";
            this.btBrowseRingstone.Size = new System.Drawing.Size(75, 23);
            this.btBrowseRingstone.TabIndex = 3;
            this.btBrowseRingstone.Text = "Browse...";
            this.btBrowseRingstone.UseVisualStyleBackColor = true;
            this.btBrowseRingstone.Click += new System.EventHandler(this.btBrowseRingstone_Click);
            // 
            // grVideo
            // 
            this.grVideo.Controls.Add(this.lbQualityVideo);
            this.grVideo.Controls.Add(this.lbWebCamVideo);
            this.grVideo.Controls.Add(this.grAutoVideo);
            this.grVideo.Controls.Add(this.grShowVideo);
            this.grVideo.Location = new System.Drawing.Point(0, 0);
            this.grVideo.Name = "grVideo";
            this.grVideo.Size = new System.Drawing.Size(520, 415);
            this.grVideo.TabIndex = 0;
            this.grVideo.TabStop = false;
            this.grVideo.Text = "Video";
            // 
            // lbQualityVideo
            // 
            this.lbQualityVideo.AutoSize = true;
            this.lbQualityVideo.Location = new System.Drawing.Point(12, 22);
            this.lbQualityVideo.Name = "lbQualityVideo";
            this.lbQualityVideo.Size = new System.Drawing.Size(53, 13);
            this.lbQualityVideo.TabIndex = 0;
            this.lbQualityVideo.Text = "Quality:";
            // 
            // lbWebCamVideo
            // 
            this.lbWebCamVideo.AutoSize = true;
            this.lbWebCamVideo.Location = new System.Drawing.Point(12, 48);
            this.lbWebCamVideo.Name = "lbWebCamVideo";
            this.lbWebCamVideo.Size = new System.Drawing.Size(90, 13);
            this.lbWebCamVideo.TabIndex = 1;
            this.lbWebCamVideo.Text = "Select webcam:";
            // 
            // grAutoVideo
            // 
            this.grAutoVideo.Controls.Add(this.rdNoOneAuto);
            this.grAutoVideo.Controls.Add(this.rdPeopleAuto);
            this.grAutoVideo.Location = new System.Drawing.Point(12, 76);
            this.grAutoVideo.Name = "grAutoVideo";
            this.grAutoVideo.Size = new System.Drawing.Size(496, 70);
            this.grAutoVideo.TabIndex = 2;
            this.grAutoVideo.TabStop = false;
            this.grAutoVideo.Text = "Automatically receive video from";
            // 
            // rdNoOneAuto
            // 
            this.rdNoOneAuto.AutoSize = true;
            this.rdNoOneAuto.Checked = true;
            this.rdNoOneAuto.Location = new System.Drawing.Point(16, 20);
            this.rdNoOneAuto.Name = "rdNoOneAuto";
            this.rdNoOneAuto.Size = new System.Drawing.Size(61, 17);
            this.rdNoOneAuto.TabIndex = 0;
            this.rdNoOneAuto.Text = "No one";
            this.rdNoOneAuto.UseVisualStyleBackColor = true;
            // 
            // rdPeopleAuto
            // 
            this.rdPeopleAuto.AutoSize = true;
            this.rdPeopleAuto.Location = new System.Drawing.Point(16, 42);
            this.rdPeopleAuto.Name = "rdPeopleAuto";
            this.rdPeopleAuto.Size = new System.Drawing.Size(179, 17);
            this.rdPeopleAuto.TabIndex = 1;
            this.rdPeopleAuto.Text = "People in my contact list";
            this.rdPeopleAuto.UseVisualStyleBackColor = true;
            // 
            // grShowVideo
            // 
            this.grShowVideo.Controls.Add(this.rdNoOneShow);
            this.grShowVideo.Controls.Add(this.rdPeopleShow);
            this.grShowVideo.Location = new System.Drawing.Point(12, 154);
            this.grShowVideo.Name = "grShowVideo";
            this.grShowVideo.Size = new System.Drawing.Size(496, 70);
            this.grShowVideo.TabIndex = 3;
            this.grShowVideo.TabStop = false;
            this.grShowVideo.Text = "Show that I have video to";
            // 
            // rdNoOneShow
            // 
            this.rdNoOneShow.AutoSize = true;
            this.rdNoOneShow.Checked = true;
            this.rdNoOneShow.Location = new System.Drawing.Point(16, 20);
            this.rdNoOneShow.Name = "rdNoOneShow";
            this.rdNoOneShow.Size = new System.Drawing.Size(61, 17);
            this.rdNoOneShow.TabIndex = 0;
            this.rdNoOneShow.Text = "No one";
            this.rdNoOneShow.UseVisualStyleBackColor = true;
            // 
            // rdPeopleShow
            // 
            this.rdPeopleShow.AutoSize = true;
            this.rdPeopleShow.Location = new System.Drawing.Point(16, 42);
            this.rdPeopleShow.Name = "rdPeopleShow";
            this.rdPeopleShow.Size = new System.Drawing.Size(179, 17);
            this.rdPeopleShow.TabIndex = 1;
            this.rdPeopleShow.Text = "People in my contact list";
            this.rdPeopleShow.UseVisualStyleBackColor = true;
            // 
            // grFile
            // 
            this.grFile.Controls.Add(this.grSaveFile);
            this.grFile.Controls.Add(this.grVirusScanFile);
            this.grFile.Controls.Add(this.grAcceptingFile);
            this.grFile.Controls.Add(this.grOtherOptionFile);
            this.grFile.Location = new System.Drawing.Point(0, 0);
            this.grFile.Name = "grFile";
            this.grFile.Size = new System.Drawing.Size(520, 415);
            this.grFile.TabIndex = 0;
            this.grFile.TabStop = false;
            this.grFile.Text = "File Transfer";
            // 
            // grSaveFile
            // 
            this.grSaveFile.Controls.Add(this.lbThisFolder);
            this.grSaveFile.Controls.Add(this.txtThisFolder);
            this.grSaveFile.Controls.Add(this.btBrowseThisFile);
            this.grSaveFile.Controls.Add(this.chkCreateFolderOnChat);
            this.grSaveFile.Controls.Add(this.chkCreateFolderMyChat);
            this.grSaveFile.Controls.Add(this.chkCreateFolderOnSender);
            this.grSaveFile.Location = new System.Drawing.Point(12, 18);
            this.grSaveFile.Name = "grSaveFile";
            this.grSaveFile.Size = new System.Drawing.Size(496, 122);
            this.grSaveFile.TabIndex = 0;
            this.grSaveFile.TabStop = false;
            this.grSaveFile.Text = "Save files to";
            // 
            // lbThisFolder
            // 
            this.lbThisFolder.AutoSize = true;
            this.lbThisFolder.Location = new System.Drawing.Point(16, 24);
            this.lbThisFolder.Name = "lbThisFolder";
            this.lbThisFolder.Size = new System.Drawing.Size(78, 13);
            this.lbThisFolder.TabIndex = 0;
            this.lbThisFolder.Text = "This folder:";
            // 
            // txtThisFolder
            // 
            this.txtThisFolder.Location = new System.Drawing.Point(100, 21);
            this.txtThisFolder.Name = "txtThisFolder";
            this.txtThisFolder.Size = new System.Drawing.Size(290, 20);
            this.txtThisFolder.TabIndex = 1;
            this.txtThisFolder.TextChanged += new System.EventHandler(this.txtThisFolder_TextChanged);
            // 
            // btBrowseThisFile
            // 
            this.btBrowseThisFile.Location = new System.Drawing.Point(400, 19);
            this.btBrowseThisFile.Name = "btBrowseThisFile";
            this.btBrowseThisFile.Size = new System.Drawing.Size(75, 23);
            this.btBrowseThisFile.TabIndex = 2;
            this.btBrowseThisFile.Text = "Browse...";
            this.btBrowseThisFile.UseVisualStyleBackColor = true;
            this.btBrowseThisFile.Click += new System.EventHandler(this.btBrowseThisFile_Click);
            // 
            // chkCreateFolderOnChat
            // 
            this.chkCreateFolderOnChat.AutoSize = true;
            this.chkCreateFolderOnChat.Location = new System.Drawing.Point(16, 50);
            this.chkCreateFolderOnChat.Name = "chkCreateFolderOnChat";
            this.chkCreateFolderOnChat.Size = new System.Drawing.Size(253, 17);
            this.chkCreateFolderOnChat.TabIndex = 3;
            this.chkCreateFolderOnChat.Text = "Create a folder for each chat network";
            this.chkCreateFolderOnChat.UseVisualStyleBackColor = true;
            this.chkCreateFolderOnChat.CheckedChanged += new System.EventHandler(this.chkCreateFolderOnChat_CheckedChanged);
            // 
            // chkCreateFolderMyChat
            // 
            this.chkCreateFolderMyChat.AutoSize = true;
            this.chkCreateFolderMyChat.Location = new System.Drawing.Point(16, 74);
            this.chkCreateFolderMyChat.Name = "chkCreateFolderMyChat";
            this.chkCreateFolderMyChat.Size = new System.Drawing.Size(241, 17);
            this.chkCreateFolderMyChat.TabIndex = 4;
            this.chkCreateFolderMyChat.Text = "Create a folder for each login name";
            this.chkCreateFolderMyChat.UseVisualStyleBackColor = true;
            this.chkCreateFolderMyChat.CheckedChanged += new System.EventHandler(this.chkCreateFolderMyChat_CheckedChanged);
            // 
            // chkCreateFolderOnSender
            // 
            this.chkCreateFolderOnSender.AutoSize = true;
            this.chkCreateFolderOnSender.Location = new System.Drawing.Point(16, 98);
            this.chkCreateFolderOnSender.Name = "chkCreateFolderOnSender";
            this.chkCreateFolderOnSender.Size = new System.Drawing.Size(216, 17);
            this.chkCreateFolderOnSender.TabIndex = 5;
            this.chkCreateFolderOnSender.Text = "Create a folder for each sender";
            this.chkCreateFolderOnSender.UseVisualStyleBackColor = true;
            this.chkCreateFolderOnSender.CheckedChanged += new System.EventHandler(this.chkCreateFolderOnSender_CheckedChanged);
            // 
            // grVirusScanFile
            // 
            this.grVirusScanFile.Controls.Add(this.chkVirusScanFile);
            this.grVirusScanFile.Controls.Add(this.txtVirusScaner);
            this.grVirusScanFile.Controls.Add(this.btBrowseVisrusFile);
            this.grVirusScanFile.Location = new System.Drawing.Point(12, 146);
            this.grVirusScanFile.Name = "grVirusScanFile";
            this.grVirusScanFile.Size = new System.Drawing.Size(496, 76);
            this.grVirusScanFile.TabIndex = 1;
            this.grVirusScanFile.TabStop = false;
            this.grVirusScanFile.Text = "Virus scanner";
            // 
            // chkVirusScanFile
            // 
            this.chkVirusScanFile.AutoSize = true;
            this.chkVirusScanFile.Location = new System.Drawing.Point(16, 20);
            this.chkVirusScanFile.Name = "chkVirusScanFile";
            this.chkVirusScanFile.Size = new System.Drawing.Size(172, 17);
            this.chkVirusScanFile.TabIndex = 0;
            this.chkVirusScanFile.Text = "Scan received files with";
            this.chkVirusScanFile.UseVisualStyleBackColor = true;
            this.chkVirusScanFile.CheckedChanged += new System.EventHandler(this.chkVirusScanFile_CheckedChanged);
            // 
            // txtVirusScaner
            // 
            this.txtVirusScaner.Enabled = false;
            this.txtVirusScaner.Location = new System.Drawing.Point(34, 45);
            this.txtVirusScaner.Name = "txtVirusScaner";
            this.txtVirusScaner.Size = new System.Drawing.Size(356, 20);
            this.txtVirusScaner.TabIndex = 1;
            this.txtVirusScaner.TextChanged += new System.EventHandler(this.txtVirusScaner_TextChanged);
            // 
            // btBrowseVisrusFile
            // 
            this.btBrowseVisrusFile.Enabled = false;
            this.btBrowseVisrusFile.Location = new System.Drawing.Point(400, 43);
            this.btBrowseVisrusFile.Name = "btBrowseVisrusFile";
            this.btBrowseVisrusFile.Size = new System.Drawing.Size(75, 23);
            this.btBrowseVisrusFile.TabIndex = 2;
            this.btBrowseVisrusFile.Text = "Browse...";
            this.btBrowseVisrusFile.UseVisualStyleBackColor = true;
            this.btBrowseVisrusFile.Click += new System.EventHandler(this.btBrowseVisrusFile_Click);
            // 
            // grAcceptingFile
            // 
            this.grAcceptingFile.Controls.Add(this.lbUserContactList);
            this.grAcceptingFile.Controls.Add(this.cbUserOnContactFile);
            this.grAcceptingFile.Controls.Add(this.lbUserNotContactList);
            this.grAcceptingFile.Controls.Add(this.cbUserNotOnContactFile);
            this.grAcceptingFile.Location = new System.Drawing.Point(12, 228);
            this.grAcceptingFile.Name = "grAcceptingFile";
            this.grAcceptingFile.Size = new System.Drawing.Size(496, 80);
            this.grAcceptingFile.TabIndex = 2;
            this.grAcceptingFile.TabStop = false;
            this.grAcceptingFile.Text = "Accepting files";
            // 
            // lbUserContactList
            // 
            this.lbUserContactList.AutoSize = true;
            this.lbUserContactList.Location = new System.Drawing.Point(16, 24);
            this.lbUserContactList.Name = "lbUserContactList";
            this.lbUserContactList.Size = new System.Drawing.Size(159, 13);
            this.lbUserContactList.TabIndex = 0;
            this.lbUserContactList.Text = "Users on my contact list:";
            // 
            // cbUserOnContactFile
            // 
            this.cbUserOnContactFile.FormattingEnabled = true;
            this.cbUserOnContactFile.Items.AddRange(new object[] {
            "Ask me",
            "Always accept",
            "Always decline"});
            this.cbUserOnContactFile.Location = new System.Drawing.Point(220, 21);
            this.cbUserOnContactFile.Name = "cbUserOnContactFile";
            this.cbUserOnContactFile.Size = new System.Drawing.Size(160, 21);
            this.cbUserOnContactFile.TabIndex = 1;
            this.cbUserOnContactFile.Text = "Ask me";
            this.cbUserOnContactFile.SelectedIndexChanged += new System.EventHandler(this.cbUserOnContactFile_SelectedIndexChanged);
            // 
            // lbUserNotContactList
            // 
            this.lbUserNotContactList.AutoSize = true;
            this.lbUserNotContactList.Location = new System.Drawing.Point(16, 52);
            this.lbUserNotContactList.Name = "lbUserNotContactList";
            this.lbUserNotContactList.Size = new System.Drawing.Size(183, 13);
            this.lbUserNotContactList.TabIndex = 2;
            this.lbUserNotContactList.Text = "Users not on my contact list:";
            // 
            // cbUserNotOnContactFile
            // 
            this.cbUserNotOnContactFile.FormattingEnabled = true;
            this.cbUserNotOnContactFile.Items.AddRange(new object[] {
            "Ask me",
            "Always accept",
            "Always decline"});
            this.cbUserNotOnContactFile.Location = new System.Drawing.Point(220, 49);
            this.cbUserNotOnContactFile.Name = "cbUserNotOnContactFile";
            this.cbUserNotOnContactFile.Size = new System.Drawing.Size(160, 21);
            this.cbUserNotOnContactFile.TabIndex = 3;
            this.cbUserNotOnContactFile.Text = "Ask me";
            this.cbUserNotOnContactFile.SelectedIndexChanged += new System.EventHandler(this.cbUserNotOnContactFile_SelectedIndexChanged);
            // 
            // grOtherOptionFile
            // 
            this.grOtherOptionFile.Controls.Add(this.chkMinFileTransfer);
            this.grOtherOptionFile.Controls.Add(this.chkCloseFileTransfer);
            this.grOtherOptionFile.Location = new System.Drawing.Point(12, 314);
            this.grOtherOptionFile.Name = "grOtherOptionFile";
            this.grOtherOptionFile.Size = new System.Drawing.Size(496, 70);
            this.grOtherOptionFile.TabIndex = 3;
            this.grOtherOptionFile.TabStop = false;
            this.grOtherOptionFile.Text = "Other options";
            // 
            // chkMinFileTransfer
            // 
            this.chkMinFileTransfer.AutoSize = true;
            this.chkMinFileTransfer.Location = new System.Drawing.Point(16, 20);
            this.chkMinFileTransfer.Name = "chkMinFileTransfer";
            this.chkMinFileTransfer.Size = new System.Drawing.Size(197, 17);
            this.chkMinFileTransfer.TabIndex = 0;
            this.chkMinFileTransfer.Text = "Minimize the transfer window";
            this.chkMinFileTransfer.UseVisualStyleBackColor = true;
            this.chkMinFileTransfer.CheckedChanged += new System.EventHandler(this.chkMinFileTransfer_CheckedChanged);
            // 
            // chkCloseFileTransfer
            // 
            this.chkCloseFileTransfer.AutoSize = true;
            this.chkCloseFileTransfer.Location = new System.Drawing.Point(16, 44);
            this.chkCloseFileTransfer.Name = "chkCloseFileTransfer";
            this.chkCloseFileTransfer.Size = new System.Drawing.Size(241, 17);
            this.chkCloseFileTransfer.TabIndex = 1;
            this.chkCloseFileTransfer.Text = "Close the transfer window when done";
            this.chkCloseFileTransfer.UseVisualStyleBackColor = true;
            this.chkCloseFileTransfer.CheckedChanged += new System.EventHandler(this.chkCloseFileTransfer_CheckedChanged);
            // 
            // grAccountIcon
            // 
            this.grAccountIcon.Controls.Add(this.grNorlefen);
            this.grAccountIcon.Controls.Add(this.lbNickNameAccount);
            this.grAccountIcon.Controls.Add(this.txtNickName);
            this.grAccountIcon.Controls.Add(this.lbGraphichAccount);
            this.grAccountIcon.Controls.Add(this.rdDefaulAccIcon);
            this.grAccountIcon.Controls.Add(this.rdOtherAccIcon);
            this.grAccountIcon.Controls.Add(this.rdDoNotAccIcon);
            this.grAccountIcon.Controls.Add(this.lvAccountIcon);
            this.grAccountIcon.Controls.Add(this.pbAccountIcon);
            this.grAccountIcon.Controls.Add(this.btAddAvatar);
            this.grAccountIcon.Controls.Add(this.btRemoveAvatar);
            this.grAccountIcon.Location = new System.Drawing.Point(0, 0);
            this.grAccountIcon.Name = "grAccountIcon";
            this.grAccountIcon.Size = new System.Drawing.Size(520, 415);
            this.grAccountIcon.TabIndex = 0;
            this.grAccountIcon.TabStop = false;
            this.grAccountIcon.Text = "Account Icons";
            // 
            // grNorlefen
            // 
            this.grNorlefen.Controls.Add(this.lbWelcome);
            this.grNorlefen.Location = new System.Drawing.Point(12, 16);
            this.grNorlefen.Name = "grNorlefen";
            this.grNorlefen.Size = new System.Drawing.Size(496, 56);
            this.grNorlefen.TabIndex = 0;
            this.grNorlefen.TabStop = false;
            this.grNorlefen.Text = "Welcome";
            this.grNorlefen.Visible = false;
            // 
            // lbWelcome
            // 
            this.lbWelcome.AutoSize = true;
            this.lbWelcome.Location = new System.Drawing.Point(12, 22);
            this.lbWelcome.Name = "lbWelcome";
            this.lbWelcome.Size = new System.Drawing.Size(444, 13);
            this.lbWelcome.TabIndex = 0;
            this.lbWelcome.Text = "Choose your nickname and picture, then click Next to add your accounts.";
            // 
            // lbNickNameAccount
            // 
            this.lbNickNameAccount.AutoSize = true;
            this.lbNickNameAccount.Location = new System.Drawing.Point(12, 84);
            this.lbNickNameAccount.Name = "lbNickNameAccount";
            this.lbNickNameAccount.Size = new System.Drawing.Size(208, 13);
            this.lbNickNameAccount.TabIndex = 1;
            this.lbNickNameAccount.Text = "What nickname do you want to use?";
            // 
            // txtNickName
            // 
            this.txtNickName.Location = new System.Drawing.Point(30, 106);
            this.txtNickName.MaxLength = 50;
            this.txtNickName.Name = "txtNickName";
            this.txtNickName.Size = new System.Drawing.Size(250, 20);
            this.txtNickName.TabIndex = 2;
            this.txtNickName.TextChanged += new System.EventHandler(this.txtNickName_TextChanged);
            // 
            // lbGraphichAccount
            // 
            this.lbGraphichAccount.AutoSize = true;
            this.lbGraphichAccount.Location = new System.Drawing.Point(12, 140);
            this.lbGraphichAccount.Name = "lbGraphichAccount";
            this.lbGraphichAccount.Size = new System.Drawing.Size(208, 13);
            this.lbGraphichAccount.TabIndex = 3;
            this.lbGraphichAccount.Text = "Which picture do you want to use?";
            // 
            // rdDefaulAccIcon
            // 
            this.rdDefaulAccIcon.AutoSize = true;
            this.rdDefaulAccIcon.Checked = true;
            this.rdDefaulAccIcon.Location = new System.Drawing.Point(30, 162);
            this.rdDefaulAccIcon.Name = "rdDefaulAccIcon";
            this.rdDefaulAccIcon.Size = new System.Drawing.Size(98, 17);
            this.rdDefaulAccIcon.TabIndex = 4;
            this.rdDefaulAccIcon.Text = "Default icon";
            this.rdDefaulAccIcon.UseVisualStyleBackColor = true;
            this.rdDefaulAccIcon.CheckedChanged += new System.EventHandler(this.rdDefaulAccIcon_CheckedChanged);
            // 
            // rdOtherAccIcon
            // 
            this.rdOtherAccIcon.AutoSize = true;
            this.rdOtherAccIcon.Location = new System.Drawing.Point(150, 162);
            this.rdOtherAccIcon.Name = "rdOtherAccIcon";
            this.rdOtherAccIcon.Size = new System.Drawing.Size(86, 17);
            this.rdOtherAccIcon.TabIndex = 5;
            this.rdOtherAccIcon.Text = "Other icon";
            this.rdOtherAccIcon.UseVisualStyleBackColor = true;
            this.rdOtherAccIcon.CheckedChanged += new System.EventHandler(this.rdOtherAccIcon_CheckedChanged);
            // 
            // rdDoNotAccIcon
            // 
            this.rdDoNotAccIcon.AutoSize = true;
            this.rdDoNotAccIcon.Location = new System.Drawing.Point(270, 162);
            this.rdDoNotAccIcon.Name = "rdDoNotAccIcon";
            this.rdDoNotAccIcon.Size = new System.Drawing.Size(135, 17);
            this.rdDoNotAccIcon.TabIndex = 6;
            this.rdDoNotAccIcon.Text = "Do not use an icon";
            this.rdDoNotAccIcon.UseVisualStyleBackColor = true;
            this.rdDoNotAccIcon.CheckedChanged += new System.EventHandler(this.rdDoNotAccIcon_CheckedChanged);
            // 
            // lvAccountIcon
            // 
            this.lvAccountIcon.HideSelection = false;
            this.lvAccountIcon.LargeImageList = this.ilAccountIcon;
            this.lvAccountIcon.MultiSelect = false;
            this.lvAccountIcon.Location = new System.Drawing.Point(30, 190);
            this.lvAccountIcon.Name = "lvAccountIcon";
            this.lvAccountIcon.Size = new System.Drawing.Size(330, 200);
            this.lvAccountIcon.TabIndex = 7;
            this.lvAccountIcon.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lvAccountIcon_ItemSelectionChanged);
            // 
            // pbAccountIcon
            // 
            this.pbAccountIcon.Location = new System.Drawing.Point(380, 190);
            this.pbAccountIcon.Name = "pbAccountIcon";
            this.pbAccountIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbAccountIcon.Size = new System.Drawing.Size(96, 96);
            this.pbAccountIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.pbAccountIcon.TabIndex = 8;
            this.pbAccountIcon.TabStop = false;
            // 
            // btAddAvatar
            // 
            this.btAddAvatar.Enabled = false;
            this.btAddAvatar.Location = new System.Drawing.Point(380, 300);
            this.btAddAvatar.Name = "btAddAvatar";
            this.btAddAvatar.Size = new System.Drawing.Size(96, 23);
            this.btAddAvatar.TabIndex = 9;
            this.btAddAvatar.Text = "Add";
            this.btAddAvatar.UseVisualStyleBackColor = true;
            this.btAddAvatar.Click += new System.EventHandler(this.btAddAvatar_Click);
            // 
            // btRemoveAvatar
            // 
            this.btRemoveAvatar.Enabled = false;
            this.btRemoveAvatar.Location = new System.Drawing.Point(380, 330);
            this.btRemoveAvatar.Name = "btRemoveAvatar";
            this.btRemoveAvatar.Size = new System.Drawing.Size(96, 23);
            this.btRemoveAvatar.TabIndex = 10;
            this.btRemoveAvatar.Text = "Remove";
            this.btRemoveAvatar.UseVisualStyleBackColor = true;
            this.btRemoveAvatar.Click += new System.EventHandler(this.btRemoveAvatar_Click);
            // 
            // ilAccountIcon
            // 
            this.ilAccountIcon.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.ilAccountIcon.ImageSize = new System.Drawing.Size(48, 48);
            this.ilAccountIcon.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // ofdSettingPreference
            // 
            this.ofdSettingPreference.Title = "Open";
            // 
            // FrmSettingPreference
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(717, 467);
            this.Controls.Add(this.tvSettings);
            this.Controls.Add(this.tabControlSettings);
            this.Controls.Add(this.btNetSave);
            this.Controls.Add(this.btNetCancel);
            this.Controls.Add(this.btNetClose);
            this.Controls.Add(this.btBackFirstTime);
            this.Controls.Add(this.btNextFirstTime);
            this.Controls.Add(this.btCancelFirstTime);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmSettingPreference";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Preference";
            this.Load += new System.EventHandler(this.frmSettingPreference_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmSettingPreference_FormClosing);
            this.Move += new System.EventHandler(this.FrmSettingPreference_Move);
            ((System.ComponentModel.ISupportInitialize)(this.domStartPort)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.domEndPort)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbAccountIcon)).EndInit();
            this.grNorlefen.ResumeLayout(false);
            this.grNorlefen.PerformLayout();
            this.grAccountIcon.ResumeLayout(false);
            this.grAccountIcon.PerformLayout();
            this.grOtherOptionFile.ResumeLayout(false);
            this.grOtherOptionFile.PerformLayout();
            this.grAcceptingFile.ResumeLayout(false);
            this.grAcceptingFile.PerformLayout();
            this.grVirusScanFile.ResumeLayout(false);
            this.grVirusScanFile.PerformLayout();
            this.grSaveFile.ResumeLayout(false);
            this.grSaveFile.PerformLayout();
            this.grFile.ResumeLayout(false);
            this.grShowVideo.ResumeLayout(false);
            this.grShowVideo.PerformLayout();
            this.grAutoVideo.ResumeLayout(false);
            this.grAutoVideo.PerformLayout();
            this.grVideo.ResumeLayout(false);
            this.grVideo.PerformLayout();
            this.grRingstone.ResumeLayout(false);
            this.grRingstone.PerformLayout();
            this.grSpeaker.ResumeLayout(false);
            this.grSpeaker.PerformLayout();
            this.grMicroPhone.ResumeLayout(false);
            this.grMicroPhone.PerformLayout();
            this.grAudio.ResumeLayout(false);
            this.grAudio.PerformLayout();
            this.grAlertWhen.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.grAlert.ResumeLayout(false);
            this.grAlert.PerformLayout();
            this.grTyping.ResumeLayout(false);
            this.grTyping.PerformLayout();
            this.grPOP3.ResumeLayout(false);
            this.grPOP3.PerformLayout();
            this.tabDetails.ResumeLayout(false);
            this.tabDescription.ResumeLayout(false);
            this.tabPlugin.ResumeLayout(false);
            this.grPlugins.ResumeLayout(false);
            this.grArchive.ResumeLayout(false);
            this.grArchive.PerformLayout();
            this.grSkype.ResumeLayout(false);
            this.grSkype.PerformLayout();
            this.grProxyOptionsAIM.ResumeLayout(false);
            this.grProxyOptionsAIM.PerformLayout();
            this.grAIM.ResumeLayout(false);
            this.grAIM.PerformLayout();
            this.grProxyOptionsICQ.ResumeLayout(false);
            this.grProxyOptionsICQ.PerformLayout();
            this.grICQ.ResumeLayout(false);
            this.grICQ.PerformLayout();
            this.grSubGoogle.ResumeLayout(false);
            this.grSubGoogle.PerformLayout();
            this.grGoogle.ResumeLayout(false);
            this.grGoogle.PerformLayout();
            this.grProxyOptionsMSN.ResumeLayout(false);
            this.grProxyOptionsMSN.PerformLayout();
            this.grMSN.ResumeLayout(false);
            this.grMSN.PerformLayout();
            this.grProxyOptionsYahooJapan.ResumeLayout(false);
            this.grProxyOptionsYahooJapan.PerformLayout();
            this.grYahooJapan.ResumeLayout(false);
            this.grYahooJapan.PerformLayout();
            this.grProxyOptionsYahoo.ResumeLayout(false);
            this.grProxyOptionsYahoo.PerformLayout();
            this.grYahoo.ResumeLayout(false);
            this.grYahoo.PerformLayout();
            this.grConnection.ResumeLayout(false);
            this.grConnection.PerformLayout();
            this.tabPage18.ResumeLayout(false);
            this.tabPage17.ResumeLayout(false);
            this.tabPage16.ResumeLayout(false);
            this.tabPage15.ResumeLayout(false);
            this.tabPage14.ResumeLayout(false);
            this.tabPage13.ResumeLayout(false);
            this.tabPage12.ResumeLayout(false);
            this.tabPage11.ResumeLayout(false);
            this.tabPage10.ResumeLayout(false);
            this.tabPage9.ResumeLayout(false);
            this.tabPage8.ResumeLayout(false);
            this.tabPage7.ResumeLayout(false);
            this.tabPage6.ResumeLayout(false);
            this.tabPage5.ResumeLayout(false);
            this.tabPage4.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabControlSettings.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TreeView tvSettings;
        private System.Windows.Forms.TabControl tabControlSettings;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.TabPage tabPage4;
        private System.Windows.Forms.TabPage tabPage5;
        private System.Windows.Forms.TabPage tabPage6;
        private System.Windows.Forms.TabPage tabPage7;
        private System.Windows.Forms.TabPage tabPage8;
        private System.Windows.Forms.TabPage tabPage9;
        private System.Windows.Forms.TabPage tabPage10;
        private System.Windows.Forms.TabPage tabPage11;
        private System.Windows.Forms.TabPage tabPage12;
        private System.Windows.Forms.TabPage tabPage13;
        private System.Windows.Forms.TabPage tabPage14;
        private System.Windows.Forms.TabPage tabPage15;
        private System.Windows.Forms.TabPage tabPage16;
        private System.Windows.Forms.TabPage tabPage17;
        private System.Windows.Forms.TabPage tabPage18;
        private System.Windows.Forms.Button btNetSave;
        private System.Windows.Forms.Button btNetCancel;
        private System.Windows.Forms.Button btNetClose;
        private System.Windows.Forms.Button btBackFirstTime;
        private System.Windows.Forms.Button btNextFirstTime;
        private System.Windows.Forms.Button btCancelFirstTime;
        private System.Windows.Forms.GroupBox grConnection;
        private System.Windows.Forms.Label lbIPAddress;
        private System.Windows.Forms.CheckBox chkAutodetect;
        private System.Windows.Forms.Label lbPublicIP;
        private System.Windows.Forms.TextBox txtPublicIP;
        private System.Windows.Forms.Label lbPortNetwork;
        private System.Windows.Forms.CheckBox chkManual;
        private System.Windows.Forms.Label lbStartPort;
        private System.Windows.Forms.NumericUpDown domStartPort;
        private System.Windows.Forms.Label lbEndPort;
        private System.Windows.Forms.NumericUpDown domEndPort;
        private System.Windows.Forms.Label lbProxyNetwork;
        private System.Windows.Forms.Label lbProxyTypeNetwork;
        private System.Windows.Forms.ComboBox cbNetProxyTpe;
        private System.Windows.Forms.Label lbHostProxyNetwork;
        private System.Windows.Forms.TextBox txtNetHost;
        private System.Windows.Forms.Label lbPortProxyNetwork;
        private System.Windows.Forms.MaskedTextBox maskNetPort;
        private System.Windows.Forms.CheckBox cbNetworkAuthen;
        private System.Windows.Forms.Label lbUserProxyNetwork;
        private System.Windows.Forms.TextBox txtNetUser;
        private System.Windows.Forms.Label lbPassProxyNetwork;
        private System.Windows.Forms.TextBox txtNetPass;
        private System.Windows.Forms.GroupBox grYahoo;
        private System.Windows.Forms.Label lbYahooOptions;
        private System.Windows.Forms.Label lbPagerHostYahoo;
        private System.Windows.Forms.TextBox txtPagerHost;
        private System.Windows.Forms.Label lbPagerPortYahoo;
        private System.Windows.Forms.MaskedTextBox maskPagerPort;
        private System.Windows.Forms.Label lbFileHostYahoo;
        private System.Windows.Forms.TextBox txtFileHost;
        private System.Windows.Forms.Label lbFilePortYahoo;
        private System.Windows.Forms.MaskedTextBox maskFilePort;
        private System.Windows.Forms.Label lbChatRoomYahoo;
        private System.Windows.Forms.TextBox txtChatRoom;
        private System.Windows.Forms.Label lbProxyOptions;
        private System.Windows.Forms.Label lbProxyTypeYahoo;
        private System.Windows.Forms.ComboBox cbYahooProxy;
        private System.Windows.Forms.Label lbHostProxyYahoo;
        private System.Windows.Forms.TextBox txtHostProxyYahoo;
        private System.Windows.Forms.Label lbPortProxyYahoo;
        private System.Windows.Forms.MaskedTextBox maskPortProxyYahoo;
        private System.Windows.Forms.GroupBox grProxyOptionsYahoo;
        private System.Windows.Forms.CheckBox cbYahooAuthentication;
        private System.Windows.Forms.Label lbUserProxyYahoo;
        private System.Windows.Forms.TextBox txtUserProxyYahoo;
        private System.Windows.Forms.Label lbPasswordProxyYahoo;
        private System.Windows.Forms.TextBox txtPasswordProxyYahoo;
        private System.Windows.Forms.Label lbAvailablityOption;
        private System.Windows.Forms.CheckBox chkVoidChat;
        private System.Windows.Forms.CheckBox chkVideoChat;
        private System.Windows.Forms.CheckBox chkFileTransfer;
        private System.Windows.Forms.GroupBox grYahooJapan;
        private System.Windows.Forms.Label lbYahooJapanOptions;
        private System.Windows.Forms.Label lbPageHostYahooJapan;
        private System.Windows.Forms.TextBox txtPagerHostJapan;
        private System.Windows.Forms.Label lbPagePortYahooJapan;
        private System.Windows.Forms.MaskedTextBox maskPagerPortJapan;
        private System.Windows.Forms.Label lbFileHostYahooJapan;
        private System.Windows.Forms.TextBox txtFileHostJapan;
        private System.Windows.Forms.Label lbFilePortYahooJapan;
        private System.Windows.Forms.MaskedTextBox maskFilePortJapan;
        private System.Windows.Forms.Label lbChatRoomYahooJapan;
        private System.Windows.Forms.TextBox txtChatRoomJapan;
        private System.Windows.Forms.Label lbProxyOptionsYahooJapan;
        private System.Windows.Forms.Label lbProxyTypeYahooJapan;
        private System.Windows.Forms.ComboBox cbYahooProxyJapan;
        private System.Windows.Forms.Label lbHostProxyYahooJapan;
        private System.Windows.Forms.TextBox txtHostProxyYahooJapan;
        private System.Windows.Forms.Label lbPortProxyYahooJapan;
        private System.Windows.Forms.MaskedTextBox maskPortProxyYahooJapan;
        private System.Windows.Forms.GroupBox grProxyOptionsYahooJapan;
        private System.Windows.Forms.CheckBox cbYahooJapanAuthentication;
        private System.Windows.Forms.Label lbUserProxyYahooJapan;
        private System.Windows.Forms.TextBox txtUserProxyYahooJapan;
        private System.Windows.Forms.Label lbPasswordProxyYahooJapan;
        private System.Windows.Forms.TextBox txtPasswordProxyYahooJapan;
        private System.Windows.Forms.Label lbAvaiabilityOption;
        private System.Windows.Forms.CheckBox chkVoidChatJapan;
        private System.Windows.Forms.CheckBox chkVideoChatJapan;
        private System.Windows.Forms.CheckBox chkFileTransferJapan;
        private System.Windows.Forms.GroupBox grMSN;
        private System.Windows.Forms.Label lbMSNOption;
        private System.Windows.Forms.Label lbLogServer;
        private System.Windows.Forms.TextBox txtLogServerMSN;
        private System.Windows.Forms.Label lbPortMSN;
        private System.Windows.Forms.MaskedTextBox maskPortMSN;
        private System.Windows.Forms.CheckBox chkUseHTTPMSN;
        private System.Windows.Forms.Label lbConversation;
        private System.Windows.Forms.CheckBox chkConversation;
        private System.Windows.Forms.CheckBox chkTimeOut;
        private System.Windows.Forms.Label lbProxyOptionsMSN;
        private System.Windows.Forms.Label lbProxyTypeMSN;
        private System.Windows.Forms.ComboBox cbProxyTypeMSN;
        private System.Windows.Forms.Label lbHostProxyMSN;
        private System.Windows.Forms.TextBox txtHostProxyMSN;
        private System.Windows.Forms.Label lbPortProxyMSN;
        private System.Windows.Forms.MaskedTextBox maskPortProxyMSN;
        private System.Windows.Forms.GroupBox grProxyOptionsMSN;
        private System.Windows.Forms.CheckBox cbMSNAuthentication;
        private System.Windows.Forms.Label lbUserProxyMSN;
        private System.Windows.Forms.TextBox txtUserProxyMSN;
        private System.Windows.Forms.Label lbPasswordProxyMSN;
        private System.Windows.Forms.TextBox txtPasswordProxyMSN;
        private System.Windows.Forms.Label lbAvOptionMSN;
        private System.Windows.Forms.CheckBox chkVoidChatMSN;
        private System.Windows.Forms.CheckBox chkVieoMSN;
        private System.Windows.Forms.CheckBox chkFileMSN;
        private System.Windows.Forms.GroupBox grGoogle;
        private System.Windows.Forms.RadioButton rdDetectProxyGoogle;
        private System.Windows.Forms.RadioButton rdUsingProxyGoogle;
        private System.Windows.Forms.Label lblProxyTypeGtalk;
        private System.Windows.Forms.ComboBox cbProxyTypeGtalk;
        private System.Windows.Forms.Label lbHostGoogle;
        private System.Windows.Forms.TextBox txtHostGoogle;
        private System.Windows.Forms.Label lbPortGoogle;
        private System.Windows.Forms.MaskedTextBox maskPortGoogle;
        private System.Windows.Forms.GroupBox grSubGoogle;
        private System.Windows.Forms.CheckBox chkProxyAuthenGoogle;
        private System.Windows.Forms.Label lbUserGoogle;
        private System.Windows.Forms.TextBox txtUserGoogle;
        private System.Windows.Forms.Label lbPassGoogle;
        private System.Windows.Forms.TextBox txtPassGoogle;
        private System.Windows.Forms.Label lbAvaOptionGoogle;
        private System.Windows.Forms.CheckBox chkVoidChatGoogle;
        private System.Windows.Forms.GroupBox grICQ;
        private System.Windows.Forms.Label lbICQOptions;
        private System.Windows.Forms.Label lbAuthHostICQ;
        private System.Windows.Forms.TextBox txtAuthHostICQ;
        private System.Windows.Forms.Label lbAuthPortICQ;
        private System.Windows.Forms.MaskedTextBox maskAuthPortICQ;
        private System.Windows.Forms.Label lbEncodingICQ;
        private System.Windows.Forms.TextBox txtEncodingICQ;
        private System.Windows.Forms.Label lbProxyOptionICQ;
        private System.Windows.Forms.Label lbProxyICQ;
        private System.Windows.Forms.ComboBox cbProxyICQ;
        private System.Windows.Forms.Label lbHostProxyICQ;
        private System.Windows.Forms.TextBox txtHostProxyICQ;
        private System.Windows.Forms.Label lbPortProxyICQ;
        private System.Windows.Forms.MaskedTextBox maskPortProxyICQ;
        private System.Windows.Forms.GroupBox grProxyOptionsICQ;
        private System.Windows.Forms.CheckBox chkAuthenticationICQ;
        private System.Windows.Forms.Label lbUserProxyICQ;
        private System.Windows.Forms.TextBox txtUserProxyICQ;
        private System.Windows.Forms.Label lbPasswosrdProxyICQ;
        private System.Windows.Forms.TextBox txtPasswordProxyICQ;
        private System.Windows.Forms.CheckBox chkUseProxyICQ;
        private System.Windows.Forms.CheckBox chkExternalIP;
        private System.Windows.Forms.TextBox txtExternalIP;
        private System.Windows.Forms.Label lbAvaOptionICQ;
        private System.Windows.Forms.CheckBox chkVoidChatICQ;
        private System.Windows.Forms.CheckBox chkVideoChatICQ;
        private System.Windows.Forms.CheckBox chkFileICQ;
        private System.Windows.Forms.GroupBox grAIM;
        private System.Windows.Forms.Label lbAIMOptions;
        private System.Windows.Forms.Label lbAuthHostAIM;
        private System.Windows.Forms.TextBox txtAuthHostAIM;
        private System.Windows.Forms.Label lbAuthPortAIM;
        private System.Windows.Forms.MaskedTextBox maskAuthPortAIM;
        private System.Windows.Forms.Label lbENcodingAIM;
        private System.Windows.Forms.TextBox txtEncodingAIM;
        private System.Windows.Forms.Label lbProxyOptionAIM;
        private System.Windows.Forms.Label lbProxyAIM;
        private System.Windows.Forms.ComboBox cbProxyAIM;
        private System.Windows.Forms.Label lbHostProxyAIM;
        private System.Windows.Forms.TextBox txtHostProxyAIM;
        private System.Windows.Forms.Label lbPortProxyAIM;
        private System.Windows.Forms.MaskedTextBox maskPortProxyAIM;
        private System.Windows.Forms.GroupBox grProxyOptionsAIM;
        private System.Windows.Forms.CheckBox cbAIMAuthentication;
        private System.Windows.Forms.Label lbUserProxyAIM;
        private System.Windows.Forms.TextBox txtUserProxyAIM;
        private System.Windows.Forms.Label lbPasswordProxyAIM;
        private System.Windows.Forms.TextBox txtPasswordProxyAIM;
        private System.Windows.Forms.Label lbAvaOptionAIM;
        private System.Windows.Forms.CheckBox chkVoidChatAIM;
        private System.Windows.Forms.CheckBox chkVideoAIM;
        private System.Windows.Forms.CheckBox chkFileAIM;
        private System.Windows.Forms.GroupBox grSkype;
        private System.Windows.Forms.Label lbProxySkype;
        private System.Windows.Forms.ComboBox cbProxySkype;
        private System.Windows.Forms.Label lbHostSkype;
        private System.Windows.Forms.TextBox txtHostSkype;
        private System.Windows.Forms.Label lbPortSkype;
        private System.Windows.Forms.MaskedTextBox maskPortSkype;
        private System.Windows.Forms.CheckBox chkAuthenSkype;
        private System.Windows.Forms.Label lbUserSkype;
        private System.Windows.Forms.TextBox txtUserSkype;
        private System.Windows.Forms.Label lbPassSkype;
        private System.Windows.Forms.TextBox txtPassSkype;
        private System.Windows.Forms.Label lbAvaSkype;
        private System.Windows.Forms.CheckBox chkVoidChatSkype;
        private System.Windows.Forms.CheckBox chkVideoChatSkype;
        private System.Windows.Forms.GroupBox grArchive;
        private System.Windows.Forms.Label lbMessLog;
        private System.Windows.Forms.Label lbLogFomat;
        private System.Windows.Forms.ComboBox cbLogFormat;
        private System.Windows.Forms.CheckBox chkLogMessage;
        private System.Windows.Forms.CheckBox chkLogChat;
        private System.Windows.Forms.Label lbSystemLog;
        private System.Windows.Forms.CheckBox chkEnable;
        private System.Windows.Forms.CheckBox chkLog_login;
        private System.Windows.Forms.CheckBox chkLogIdle;
        private System.Windows.Forms.CheckBox chkLogAway;
        private System.Windows.Forms.GroupBox grPlugins;
        private System.Windows.Forms.ListView lvPlugins;
        private System.Windows.Forms.ColumnHeader chLoad;
        private System.Windows.Forms.ColumnHeader chName;
        private System.Windows.Forms.ColumnHeader chDescription;
        private System.Windows.Forms.TabControl tabPlugin;
        private System.Windows.Forms.TabPage tabDescription;
        private System.Windows.Forms.TabPage tabDetails;
        private System.Windows.Forms.GroupBox grPOP3;
        private System.Windows.Forms.Label lbServerPOP3;
        private System.Windows.Forms.TextBox txtPOP3Server;
        private System.Windows.Forms.Label lbPortPOP3;
        private System.Windows.Forms.MaskedTextBox maskPOP3Port;
        private System.Windows.Forms.Label lbUserPOP3;
        private System.Windows.Forms.TextBox txtUserNamePOP3;
        private System.Windows.Forms.Label lbPasswordPOP3;
        private System.Windows.Forms.TextBox txtPasswordPOP3;
        private System.Windows.Forms.Label lbEmailProgram;
        private System.Windows.Forms.TextBox txtEmailProgram;
        private System.Windows.Forms.Button btNew;
        private System.Windows.Forms.Button btAddUsername;
        private System.Windows.Forms.Button btReplace;
        private System.Windows.Forms.Button btRemoveUsername;
        private System.Windows.Forms.Label lbAccountList;
        private System.Windows.Forms.ListBox lsAccountListPOP3;
        private System.Windows.Forms.GroupBox grTyping;
        private System.Windows.Forms.Label lbTypingNotify;
        private System.Windows.Forms.TreeView tvTyping;
        private System.Windows.Forms.CheckBox chkShowTypingMessage;
        private System.Windows.Forms.Label lblShowTyping;
        private System.Windows.Forms.CheckBox chkUpdateInactiveTyping;
        private System.Windows.Forms.Label lblUpdateInactiveMessage;
        private System.Windows.Forms.CheckBox chkShowTypingNoMessage;
        private System.Windows.Forms.RadioButton rdFlashTrayTyping;
        private System.Windows.Forms.RadioButton rdShowBalloonTyping;
        private System.Windows.Forms.GroupBox grAlert;
        private System.Windows.Forms.CheckBox chkEnableAlert;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.GroupBox grAlertWhen;
        private System.Windows.Forms.ListBox lsAlertMeWhen;
        private System.Windows.Forms.Label lbAlertMe;
        private System.Windows.Forms.CheckBox chkShowMessageAlert;
        private System.Windows.Forms.CheckBox chkPlayingAlert;
        private System.Windows.Forms.TextBox txtURLSoundAlert;
        private System.Windows.Forms.Button btPlaySoundAlert;
        private System.Windows.Forms.Button btBrowseAlert;
        private System.Windows.Forms.CheckBox chkFlashingAlert;
        private System.Windows.Forms.CheckBox chkShowMessageAlertBottom;
        private System.Windows.Forms.CheckBox chkShowIconAlert;
        private System.Windows.Forms.GroupBox grAudio;
        private System.Windows.Forms.Label lbQuanlity;
        private System.Windows.Forms.GroupBox grMicroPhone;
        private System.Windows.Forms.Label lbVolumeMicro;
        private System.Windows.Forms.Label lbDeviceMicro;
        private System.Windows.Forms.GroupBox grSpeaker;
        private System.Windows.Forms.Label lbVolumeSpeaker;
        private System.Windows.Forms.Label lbDeviceSpeaker;
        private System.Windows.Forms.GroupBox grRingstone;
        private System.Windows.Forms.CheckBox chkPlayRingstone;
        private System.Windows.Forms.Label lbFileRengstone;
        private System.Windows.Forms.TextBox txtFileRingstone;
        private System.Windows.Forms.Button btBrowseRingstone;
        private System.Windows.Forms.GroupBox grVideo;
        private System.Windows.Forms.Label lbQualityVideo;
        private System.Windows.Forms.Label lbWebCamVideo;
        private System.Windows.Forms.GroupBox grAutoVideo;
        private System.Windows.Forms.RadioButton rdNoOneAuto;
        private System.Windows.Forms.RadioButton rdPeopleAuto;
        private System.Windows.Forms.GroupBox grShowVideo;
        private System.Windows.Forms.RadioButton rdNoOneShow;
        private System.Windows.Forms.RadioButton rdPeopleShow;
        private System.Windows.Forms.GroupBox grFile;
        private System.Windows.Forms.GroupBox grSaveFile;
        private System.Windows.Forms.Label lbThisFolder;
        private System.Windows.Forms.TextBox txtThisFolder;
        private System.Windows.Forms.Button btBrowseThisFile;
        private System.Windows.Forms.CheckBox chkCreateFolderOnChat;
        private System.Windows.Forms.CheckBox chkCreateFolderMyChat;
        private System.Windows.Forms.CheckBox chkCreateFolderOnSender;
        private System.Windows.Forms.GroupBox grVirusScanFile;
        private System.Windows.Forms.CheckBox chkVirusScanFile;
        private System.Windows.Forms.TextBox txtVirusScaner;
        private System.Windows.Forms.Button btBrowseVisrusFile;
        private System.Windows.Forms.GroupBox grAcceptingFile;
        private System.Windows.Forms.Label lbUserContactList;
        private System.Windows.Forms.ComboBox cbUserOnContactFile;
        private System.Windows.Forms.Label lbUserNotContactList;
        private System.Windows.Forms.ComboBox cbUserNotOnContactFile;
        private System.Windows.Forms.GroupBox grOtherOptionFile;
        private System.Windows.Forms.CheckBox chkMinFileTransfer;
        private System.Windows.Forms.CheckBox chkCloseFileTransfer;
        private System.Windows.Forms.GroupBox grAccountIcon;
        private System.Windows.Forms.GroupBox grNorlefen;
        private System.Windows.Forms.Label lbWelcome;
        private System.Windows.Forms.Label lbNickNameAccount;
        private System.Windows.Forms.TextBox txtNickName;
        private System.Windows.Forms.Label lbGraphichAccount;
        private System.Windows.Forms.RadioButton rdDefaulAccIcon;
        private System.Windows.Forms.RadioButton rdOtherAccIcon;
        private System.Windows.Forms.RadioButton rdDoNotAccIcon;
        private System.Windows.Forms.ListView lvAccountIcon;
        public System.Windows.Forms.PictureBox pbAccountIcon;
        private System.Windows.Forms.Button btAddAvatar;
        private System.Windows.Forms.Button btRemoveAvatar;
        private System.Windows.Forms.ToolTip ttValidData;
        private System.Windows.Forms.ImageList ilAccountIcon;
        private System.Windows.Forms.OpenFileDialog ofdSettingPreference;
        private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
    }
}
