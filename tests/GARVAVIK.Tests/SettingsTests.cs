/*
 * Runs the settings tests against one main window built by SettingsFixture. The fixture loads,
 * fills and saves a configuration on its own STA thread, then shows FrmMain and keeps a message
 * loop running there. xUnit shares the fixture across all facts of SettingsTests. Ui calls go
 * through Main.Invoke. Clicks that open modal windows are posted with BeginInvoke, and those
 * windows are then found with Until and App.Shown. Persistence is checked by calling Program's
 * loadConfig or loadAccounts again and reading the result. Facts that change fields they do not
 * mean to keep disable btNetSave before closing, so nothing is written.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    /// <summary>
    /// The main window made as the program makes it, on its own UI thread, over a folder holding a
    /// saved configuration (not the first run, nickname Neo) and a second language file, "Testish".
    /// </summary>
    public class SettingsFixture : IDisposable
    {
        public readonly string Dir = App.NewFolder("SettingsTests");
        public FrmMain Main;

        public SettingsFixture()
        {
            // The language folder gets one extra file, Testish, with only three keys.
            Directory.CreateDirectory(Path.Combine(Dir, "language"));
            File.WriteAllText(Path.Combine(Dir, "language", "Testish.xml"),
                "<Language language=\"Testish\"><File>Fichier</File><Preference>Préférences</Preference><Save>Enregistrer</Save></Language>");
            App.Set("account", new Account());
            // ready holds the constructor back until Main is shown on the UI thread.
            ManualResetEvent ready = new ManualResetEvent(false);
            // Configuration work and window creation happen on the thread that later runs the
            // loop. The window therefore reads a configuration already saved with Count 1 and the
            // nickname. Application.Run with no form keeps the loop alive until ExitThread.
            Thread ui = new Thread(() =>
            {
                Call(App.Program, "loadConfig");
                new FrmSettingPreference().InitializeConfig();
                App.Config.Count = 1;
                App.Config.PageAccount.NickName = "Neo";
                Call(App.Program, "saveConfig");
                Main = new FrmMain();
                Main.Show();
                ready.Set();
                Application.Run();
            });
            // Windows Forms needs a single-threaded apartment.
            ui.SetApartmentState(ApartmentState.STA);
            // A background thread does not keep the test process alive if the loop never ends.
            ui.IsBackground = true;
            ui.Start();
            ready.WaitOne(30000);
        }

        public void Dispose()
        {
            // ExitThread must run on the loop's own thread, so it is invoked through Main.
            Main.Invoke((MethodInvoker)Application.ExitThread);
        }
    }

    public class SettingsTests : IClassFixture<SettingsFixture>
    {
        private readonly SettingsFixture f;

        public SettingsTests(SettingsFixture fixture)
        {
            f = fixture;
            // PathApp is static and other test classes change it, so each fact sets it back to the
            // fixture folder.
            App.Set("PathApp", f.Dir);
        }

        private void Ui(Action action) { f.Main.Invoke(action); }
        /// <summary>
        /// Invoke returns object, so the result is cast back to T.
        /// </summary>
        private T Ui<T>(Func<T> func) { return (T)f.Main.Invoke(func); }

        /// <summary>Opens Preferences from the menu (a modal dialog) and returns it once its Load has filled it.</summary>
        private FrmSettingPreference OpenPreferences()
        {
            // The same preferences instance is reused across openings.
            FrmSettingPreference pref = f.Main.formSettingPreference;
            ManualResetEvent loaded = new ManualResetEvent(false);
            EventHandler done = (sender, e) => loaded.Set();
            // The Load handler is attached before the click, so the load cannot be missed. The
            // click is posted with BeginInvoke because the modal dialog would hold a synchronous
            // Invoke until it closed.
            Ui(() => pref.Load += done);
            f.Main.BeginInvoke((MethodInvoker)(() => Get<ToolStripMenuItem>(f.Main, "miPreference").PerformClick()));
            Assert.True(loaded.WaitOne(20000), "Preferences opened");
            // The handler is detached, so later openings do not keep adding handlers.
            Ui(() => pref.Load -= done);
            return pref;
        }

        private void ClosePreferences(FrmSettingPreference pref)
        {
            Ui(() => Get<Button>(pref, "btNetClose").PerformClick());
            // Until gets pref back only once its handle is gone; null means keep waiting.
            Until(() => pref.IsHandleCreated ? null : pref, "Preferences to close");
        }

        /// <summary>
        /// Values typed on several pages are saved, then read back both from disk and from the
        /// reopened dialog. chkVoidChat belongs to Yahoo and chkVoidChatMSN to MSN.
        /// </summary>
        [Fact]
        public void Preferences_SavedByOk_AreThereWhenTheConfigurationIsReadAgain()
        {
            FrmSettingPreference pref = OpenPreferences();
            Ui(() =>
            {
                Get<TextBox>(pref, "txtPagerHost").Text = "127.0.0.1";
                Get<MaskedTextBox>(pref, "maskPortMSN").Text = "21863";
                Get<CheckBox>(pref, "chkVoidChat").Checked = false;
                Get<CheckBox>(pref, "chkVoidChatMSN").Checked = true;
                Get<TextBox>(pref, "txtNickName").Text = "Trinity";
                Get<TextBox>(pref, "txtPOP3Server").Text = "pop.example.com";
                Get<TextBox>(pref, "txtUserNamePOP3").Text = "alice";
                Get<Button>(pref, "btNetSave").PerformClick();
            });
            ClosePreferences(pref);

            Call(App.Program, "loadConfig");
            Assert.Equal("127.0.0.1", App.Config.PageYahoo.HostPage);
            Assert.Equal("21863", App.Config.PageMSN.Port);
            Assert.True(App.Config.PageMSN.VoidChat);
            Assert.False(App.Config.PageYahoo.VoidChat);
            Assert.Equal("Trinity", App.Config.PageAccount.NickName);
            Assert.Equal("pop.example.com alice", App.Config.PagePOP3.Server + " " + App.Config.PagePOP3.UserName);
            // The main window's user label shows the new nickname right after the save.
            Assert.Equal("Trinity", Ui(() => f.Main.lbUser.Text));

            pref = OpenPreferences();
            Assert.Equal("127.0.0.1", Ui(() => Get<TextBox>(pref, "txtPagerHost").Text));
            Assert.True(Ui(() => Get<CheckBox>(pref, "chkVoidChatMSN").Checked));
            Assert.False(Ui(() => Get<CheckBox>(pref, "chkVoidChat").Checked));
            ClosePreferences(pref);
        }

        [Fact]
        public void Check_RefusesAnEmptyPort_AndNothingIsSaved()
        {
            // The configuration is read again first, so the saved port can serve as the baseline.
            Call(App.Program, "loadConfig");
            string port = App.Config.PageMSN.Port;
            FrmSettingPreference pref = OpenPreferences();
            Ui(() =>
            {
                TreeView tree = Get<TreeView>(pref, "tvSettings");
                // The tree path [0][0][1] selects the page that holds the MSN server and port
                // fields.
                tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[1];
                Get<TextBox>(pref, "txtLogServerMSN").Text = "msn.example.com";
                Get<MaskedTextBox>(pref, "maskPortMSN").Text = "";
                Get<Button>(pref, "btNetSave").PerformClick();
                // A refused save leaves Save enabled and puts the focus on the empty port box.
                Assert.True(Get<Button>(pref, "btNetSave").Enabled);
                Assert.Same(Get<MaskedTextBox>(pref, "maskPortMSN"), pref.ActiveControl);
            });
            // Yes to saving on Close: the save fails again, and the form stays open with the edit.
            f.Main.BeginInvoke((MethodInvoker)(() => Get<Button>(pref, "btNetClose").PerformClick()));
            OMMessageBox box = Until(() => App.Shown<OMMessageBox>(), "the save-changes question");
            Ui(() => box.DialogResult = DialogResult.Yes);
            // The pause lets Close finish its second save attempt before the form is checked.
            Thread.Sleep(500);
            Assert.True(Ui(() => pref.IsHandleCreated && Get<Button>(pref, "btNetSave").Enabled));
            Ui(() => Get<Button>(pref, "btNetSave").Enabled = false);   // leave without saving
            ClosePreferences(pref);
            Call(App.Program, "loadConfig");
            // Neither the port nor the login server reached the saved file.
            Assert.Equal(port, App.Config.PageMSN.Port);
            Assert.NotEqual("msn.example.com", App.Config.PageMSN.LoginServer);
        }

        [Fact]
        public void Pop3Replace_WithAnotherAccountsServerAndUser_KeepsTheSelectedAccount()
        {
            App.Config.AccountPOP3.Clear();
            // Both accounts share a server, so setting the first one's user name to bob makes it
            // match the second one.
            App.Config.AccountPOP3.Add(new PagePOP3("alice@example.com", "pop.example.com", "110", "alice", "apple", "mail"));
            App.Config.AccountPOP3.Add(new PagePOP3("bob@example.com", "pop.example.com", "110", "bob", "banana", "mail"));
            Call(App.Program, "saveConfig");   // Preferences reads the saved configuration
            FrmSettingPreference pref = OpenPreferences();
            Ui(() =>
            {
                TreeView tree = Get<TreeView>(pref, "tvSettings");
                tree.SelectedNode = tree.Nodes[0].Nodes[3];   // the POP3 page
                Get<ListBox>(pref, "lsAccountListPOP3").SelectedIndex = 0;
                Get<TextBox>(pref, "txtUserNamePOP3").Text = "bob";
            });
            f.Main.BeginInvoke((MethodInvoker)(() => Get<Button>(pref, "btReplace").PerformClick()));
            OMMessageBox box = Until(() => App.Shown<OMMessageBox>(), "the account-exists message");
            Ui(() => box.DialogResult = DialogResult.OK);
            // Replace is refused, and both user names stay in the configuration and in the list
            // box.
            Assert.Equal(new[] { "alice", "bob" }, App.Config.AccountPOP3.Cast<PagePOP3>().Select(a => a.UserName).OrderBy(u => u));
            Assert.Equal(2, Ui(() => Get<ListBox>(pref, "lsAccountListPOP3").Items.Count));
            Ui(() => Get<Button>(pref, "btNetSave").Enabled = false);   // leave without saving
            ClosePreferences(pref);
        }

        /// <summary>Adds an account through the account manager's Add button; an OMMessageBox that opens is answered OK and its text returned.</summary>
        private string AddAccount(FrmAccountManager manager, string service, string id, string password, bool autoLogin)
        {
            // The click is posted so this thread can go on while the add window is open.
            f.Main.BeginInvoke((MethodInvoker)(() => Get<Button>(manager, "btAdd").PerformClick()));
            FrmAddAccount add = Until(() => App.Shown<FrmAddAccount>(), "the add account window");
            // Filled again until the values stay: Mono can run this while Load still sets the form up.
            Until(() => Ui(() =>
            {
                ComboBox services = Get<ComboBox>(add, "icbServices");
                bool kept = services.Text == service && Get<TextBox>(add, "tbUserID").Text == id;
                // The service is chosen by matching item text, which gives -1 when no item
                // matches.
                services.SelectedIndex = services.Items.Cast<object>().Select(i => i.ToString()).ToList().IndexOf(service);
                Get<TextBox>(add, "tbUserID").Text = id;
                Get<TextBox>(add, "tbPassword").Text = password;
                Get<CheckBox>(add, "chbAutoLogin").Checked = autoLogin;
                // kept holds the values from before this pass, so add is returned only on a pass
                // that finds the previous pass's values still in place.
                return kept ? add : null;
            }), "the account typed in");
            f.Main.BeginInvoke((MethodInvoker)(() => Get<Button>(add, "btSave").PerformClick()));
            string message = null;
            // The loop polls every 100 ms for up to 10 seconds and stops when the window closes or
            // a message has been read and answered.
            for (DateTime end = DateTime.Now.AddSeconds(10); add.IsHandleCreated && message == null && DateTime.Now < end; Thread.Sleep(100))
            {
                OMMessageBox box = App.Shown<OMMessageBox>();
                if (box != null)
                    Ui(() => { message = Get<Label>(box, "lblMessage").Text; box.DialogResult = DialogResult.OK; });
            }
            // A refused save leaves the window open, so it is closed here.
            if (add.IsHandleCreated)
                Ui(() => add.Close());
            return message;
        }

        [Fact]
        public void AddAccount_RefusesAnEmptyOrWrongFormId()
        {
            FrmAccountManager manager = f.Main.formAccountManager;
            Ui(() => manager.Show());
            f.Main.BeginInvoke((MethodInvoker)(() => Get<Button>(manager, "btAdd").PerformClick()));
            FrmAddAccount add = Until(() => App.Shown<FrmAddAccount>(), "the add account window");
            Ui(() =>
            {
                // Save is disabled while the form is empty, PerformClick on a disabled button does
                // nothing, and the window stays up.
                Assert.False(Get<Button>(add, "btSave").Enabled);
                Get<Button>(add, "btSave").PerformClick();
                Assert.True(add.Visible);
                add.Close();
            });
            // An id that is not an e-mail address is refused. The mixed-case address is accepted
            // and stored in lower case, so the same address typed in lower case counts as
            // existing.
            Assert.Equal(Program_Language("MSNEmaiIsWrong"), AddAccount(manager, "MSN", "bob", "pw", false));
            Assert.Null(AddAccount(manager, "MSN", "Bob@Hotmail.com", "pw", false));
            Assert.Equal(Program_Language("ThisAccountAlreadyExisted"), AddAccount(manager, "MSN", "bob@hotmail.com", "pw2", false));
            Account accounts = (Account)App.Get("account");
            Assert.Equal(new[] { "bob@hotmail.com" }, accounts.Cast<AccountInfo>().Where(a => a.Service == Service.MSN).Select(a => a.UserID));
            Ui(() => manager.Close());
        }

        /// <summary>
        /// The text is looked up in Program's Language dictionary by key.
        /// </summary>
        private static string Program_Language(string key) => ((System.Collections.Specialized.StringDictionary)App.Get("Language"))[key];

        [Fact]
        public void AccountList_IsSavedEncryptedOnClose_AndReadBackAtStart()
        {
            FrmAccountManager manager = f.Main.formAccountManager;
            Ui(() => manager.Show());
            Assert.Null(AddAccount(manager, "Yahoo", "Alice_Y", "ypw", true));
            Assert.Null(AddAccount(manager, "GTalk", "gina@gmail.com", "gpw", false));
            Ui(() => manager.Close());

            // Closing the account manager writes accounts.acm only, and the stored text must not
            // hold the GTalk id in plain form.
            Assert.True(File.Exists(Path.Combine(f.Dir, "accounts.acm")));
            Assert.False(File.Exists(Path.Combine(f.Dir, "accountsConfig.xml")));
            Assert.False(File.Exists(Path.Combine(f.Dir, "accounts.xml")));
            Assert.DoesNotContain("gina", File.ReadAllText(Path.Combine(f.Dir, "accounts.acm")));

            App.Set("account", new Account());
            Call(App.Program, "loadAccounts");
            Account accounts = (Account)App.Get("account");
            // The Yahoo id typed with capitals is found under its lower-case form, together with
            // its password and auto-login flag.
            AccountInfo yahoo = accounts["alice_y", Service.Yahoo];
            Assert.Equal("ypw", yahoo.Password);
            Assert.True(yahoo.AutoLogin);
            Assert.Equal("gpw", accounts["gina@gmail.com", Service.GTalk].Password);

            // A folder where a file is to be written: reading and saving stop there without an exception.
            string xml = Path.Combine(f.Dir, "accounts.xml"), acm = Path.Combine(f.Dir, "accounts.acm");
            // A folder stands where each file should be, and loadAccounts, then saveAccounts, must
            // return without throwing.
            File.Delete(xml);
            Directory.CreateDirectory(xml);
            Call(App.Program, "loadAccounts");
            Directory.Delete(xml);
            File.Delete(acm);
            Directory.CreateDirectory(acm);
            Call(App.Program, "saveAccounts");
            Directory.Delete(acm);
        }

        [Fact]
        public void Language_ChosenFromTheMenu_ChangesMainWindowAndPreferences()
        {
            // The Testish item is found by its text in the Language menu.
            ToolStripMenuItem testish = Ui(() => Get<ToolStripMenuItem>(f.Main, "miLanguage").DropDownItems.Cast<ToolStripMenuItem>().First(i => i.Text == "Testish"));
            try
            {
                Ui(() => testish.PerformClick());
                Assert.Equal("Fichier", Ui(() => Get<ToolStripMenuItem>(f.Main, "miFile").Text));
                Assert.Equal("Préférences", Ui(() => f.Main.formSettingPreference.Text));
                Assert.Equal("Enregistrer", Ui(() => Get<Button>(f.Main.formSettingPreference, "btNetSave").Text));
                // UsingLanguage keeps the chosen item's MergeIndex as a short; the default
                // language is 0.
                Assert.Equal((short)testish.MergeIndex, App.Settings["UsingLanguage"]);
            }
            finally
            {
                // The default language is restored in finally, so later facts see the English
                // texts even if an assert fails.
                Ui(() => Get<ToolStripMenuItem>(f.Main, "miDefaultLanguage").PerformClick());
            }
            Assert.Equal("File", Ui(() => Get<ToolStripMenuItem>(f.Main, "miFile").Text));
            Assert.Equal((short)0, App.Settings["UsingLanguage"]);
        }
    }
}
