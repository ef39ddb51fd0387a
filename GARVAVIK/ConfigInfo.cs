/*
 * Collects the preference settings into one serializable object, with one field per settings page,
 * a POP3 account list, an avatar path and a run counter. Every property is a plain get and set
 * over its field, with no checks or copying. The object is serialized whole, so the type of each
 * field must itself be serializable. With the runtime formatters, the private field names form the
 * stored layout, so renaming a field can keep older saved files from loading.
 */
using System;

namespace GARVAVIK
{
    /// <summary>
    /// All settings of the preferences window, one object per page; Program.saveConfig writes it
    /// whole. Every page starts null until FrmSettingPreference.InitializeConfig fills it.
    /// </summary>
    [Serializable]
    public class ConfigInfo
    {
        private ImageName imageName;
        private NetworkInfo networkInfo;
        private PageAccount pageAccount;
        private PageYahoo pageYahoo;
        private PageYahooJapan pageYahooJapan;
        private PageAlert pageAlert;
        /// <summary>
        /// The online and offline contact alerts are separate objects of separate types, so each is
        /// set and saved on its own even where their fields match.
        /// </summary>
        private AlertContactOnline alertContactOnline;
        private AlertContactOffline alertContactOffline;
        private AlertReceiveMessange alertReceiveMessange;
        private AlertReceiveEmail alertReceiveEmail;
        private PageSkype pageSkype;
        private PageFile pageFile;
        private PageGoggle pageGoggle;
        private TypingNotify typingNotify;
        private PageArchive pageArchive;
        private PageAIM pageAIM;
        private PageICQ pageICQ;
        private PageMSN pageMSN;
        /// <summary>
        /// PagePOP3 holds a single page object, while AccountPOP3 below holds the list of PagePOP3
        /// entries in the order of the account list box.
        /// </summary>
        private PagePOP3 pagePOP3;
        private AccountPOP3 accountPOP3;
        /// <summary>
        /// Unlike the page fields, the path starts as an empty string rather than null, so reading
        /// it needs no null check until a caller assigns null.
        /// </summary>
        private string pathAvatar = "";
        //number of runs; 0 until the first-run window has been closed
        private int count;

        /// <summary>
        /// None of the setters check their value, so a page can be set back to null, and every
        /// reader has to allow for that.
        /// </summary>
        public ImageName ImageName
        {
            get { return imageName; }
            set { imageName = value; }
        }
        public NetworkInfo NetworkInfo
        {
            get { return networkInfo; }
            set { networkInfo = value; }
        }
        public PageAccount PageAccount
        {
            get { return pageAccount; }
            set { pageAccount = value; }
        }
        public PageYahoo PageYahoo
        {
            get { return pageYahoo; }
            set { pageYahoo = value; }
        }
        public PageYahooJapan PageYahooJapan
        {
            get { return pageYahooJapan; }
            set { pageYahooJapan = value; }
        }
        public PageAlert PageAlert
        {
            get { return pageAlert; }
            set { pageAlert = value; }
        }
        public AlertContactOnline AlertContactOnline
        {
            get { return alertContactOnline; }
            set { alertContactOnline = value; }
        }
        public AlertContactOffline AlertContactOffline
        {
            get { return alertContactOffline; }
            set { alertContactOffline = value; }
        }
        public AlertReceiveMessange AlertReceiveMessange
        {
            get { return alertReceiveMessange; }
            set { alertReceiveMessange = value; }
        }
        public AlertReceiveEmail AlertReceiveEmail
        {
            get { return alertReceiveEmail; }
            set { alertReceiveEmail = value; }
        }
        public PageSkype PageSkype
        {
            get { return pageSkype; }
            set { pageSkype = value; }
        }
        public PageFile PageFile
        {
            get { return pageFile; }
            set { pageFile = value; }
        }
        public PageGoggle PageGoggle
        {
            get { return pageGoggle; }
            set { pageGoggle = value; }
        }
        public TypingNotify TypingNotify
        {
            get { return typingNotify; }
            set { typingNotify = value; }
        }
        public PageArchive PageArchive
        {
            get { return pageArchive; }
            set { pageArchive = value; }
        }
        public PageAIM PageAIM
        {
            get { return pageAIM; }
            set { pageAIM = value; }
        }
        public PageICQ PageICQ
        {
            get { return pageICQ; }
            set { pageICQ = value; }
        }
        public PageMSN PageMSN
        {
            get { return pageMSN; }
            set { pageMSN = value; }
        }
        public PagePOP3 PagePOP3
        {
            get { return pagePOP3; }
            set { pagePOP3 = value; }
        }
        public AccountPOP3 AccountPOP3
        {
            get { return accountPOP3; }
            set { accountPOP3 = value; }
        }
        public string PathAvatar
        {
            get { return pathAvatar; }
            set { pathAvatar = value; }
        }
        /// <summary>
        /// Nothing here limits or increments the value; callers read it and set it back.
        /// </summary>
        public int Count
        {
            get { return count; }
            set { count = value; }
        }
    }
}
