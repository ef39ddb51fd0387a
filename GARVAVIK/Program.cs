using System;
using System.Collections.Specialized;
using System.Drawing;
using System.IO;
using System.Runtime.Serialization.Formatters.Soap;
using System.Windows.Forms;
using GARVAVIK.BaseModule;
using GARVAVIK.Properties;

namespace GARVAVIK
{
    /// <summary>
    /// Start of the program and the data every form shares. The settings, accounts and contacts
    /// are kept beside the program (Soap formatter); the accounts file is encrypted with
    /// EncryptDecrypt when a key can be made.
    /// </summary>
    static class Program
    {
        //プログラムのフォルダ
        public static string PathApp = Application.StartupPath;
        //使用中の言語
        public static StringDictionary Language = new StringDictionary();
        //アカウントリスト
        public static Account account = new Account();
        //コンタクトリスト
        public static ContactStore contact = new ContactStore();
        //グループリスト
        public static StringCollection GroupList = new StringCollection();
        //設定
        public static ConfigInfo configInfo;
        public static Manva.Web.SkinCrafter.SkinCrafter skinCrafter = new Manva.Web.SkinCrafter.SkinCrafter();
        //現在のアバター
        public static Image imgCurrentAvatar;

        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            //言語ファイルのフォルダ (FrmMain lists it before it loads the default language)
            Directory.CreateDirectory(PathApp + "\\language");
            loadConfig();
            loadAccounts();
            loadContacts();
            if (Settings.Default.GroupList != null)
                foreach (string group in Settings.Default.GroupList)
                    GroupList.Add(group);
            Application.Run(new FrmMain());
        }

        //エラーをログに書く
        public static void SaveExceptionError(string method, string form, string text)
        {
            try
            {
                File.AppendAllText(PathApp + "\\error.log", DateTime.Now.ToString() + " " + form + "." + method + ": " + text + Environment.NewLine);
            }
            catch (Exception)
            {
            }
        }

        //音を鳴らす (a relative file is taken from the program folder)
        public static void PlaySound(string file)
        {
            try
            {
                if (!File.Exists(file))
                    file = PathApp + "\\" + file;
                System.Media.SoundPlayer player = new System.Media.SoundPlayer(file);
                // Loaded here, so a bad file is caught below (Mono's Play loads on a pool thread).
                player.Load();
                player.Play();
            }
            catch (Exception ex)
            {
                SaveExceptionError("PlaySound", "Program", ex.ToString());
            }
        }

        private static object loadFile(string file)
        {
            if (!File.Exists(file))
                return null;
            try
            {
                using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read))
                    return new SoapFormatter().Deserialize(fs);
            }
            catch (Exception ex)
            {
                SaveExceptionError("loadFile", "Program", ex.ToString());
                return null;
            }
        }

        private static void saveFile(string file, object obj)
        {
            try
            {
                using (FileStream fs = new FileStream(file, FileMode.Create, FileAccess.Write))
                    new SoapFormatter().Serialize(fs, obj);
            }
            catch (Exception ex)
            {
                SaveExceptionError("saveFile", "Program", ex.ToString());
            }
        }

        //設定を読み込む (a new object each time; an empty one on the first run)
        public static void loadConfig()
        {
            configInfo = loadFile(PathApp + "\\config.xml") as ConfigInfo;
            if (configInfo == null)
                configInfo = new ConfigInfo();
        }

        public static void saveConfig()
        {
            saveFile(PathApp + "\\config.xml", configInfo);
        }

        //アカウントを読み込む: accounts.acm is decrypted to accounts.xml; without a key the plain accountsConfig.xml stays
        private static void loadAccounts()
        {
            new EncryptDecrypt().DecryptFile();
            Account loaded = loadFile(PathApp + "\\accounts.xml") as Account;
            if (loaded == null)
                loaded = loadFile(PathApp + "\\accountsConfig.xml") as Account;
            if (loaded != null)
                account = loaded;
        }

        public static void saveAccounts()
        {
            EncryptDecrypt ed = new EncryptDecrypt();
            // A key is made only when none is stored: a new one would make every other copy's
            // accounts.acm on this machine unreadable (and DecryptFile then deletes it).
            if (!File.Exists(PathApp + "\\accounts.acm") && Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Install\KeyEncrypt") == null)
                ed.GenerateKey();
            saveFile(PathApp + "\\accountsConfig.xml", account);
            ed.EncryptFile();
        }

        private static void loadContacts()
        {
            ContactStore loaded = loadFile(PathApp + "\\contacts.xml") as ContactStore;
            if (loaded != null)
                contact = loaded;
        }

        public static void saveContacts()
        {
            saveFile(PathApp + "\\contacts.xml", contact);
        }
    }
}
