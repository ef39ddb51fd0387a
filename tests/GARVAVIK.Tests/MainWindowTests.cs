// Main-window jobs that are not one network's (contact list, privacy, chat logs, profiles, mail, alerts, tray, exit) through FrmMain, with Yahoo on the stand-in server started here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using GARVAVIK.BaseModule;
using Microsoft.Win32;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    /// <summary>
    /// xUnit builds a new instance for each test, so the constructor gives every test its own
    /// folder, server and application state, and Dispose tears them down afterwards.
    /// </summary>
    public class MainWindowTests : IDisposable
    {
        /// <summary>
        /// Covers public and non-public, instance and static members, so one flag set reaches
        /// private event handlers on forms and the static fields of Program alike.
        /// </summary>
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        /// <summary>
        /// Program is looked up by name in the assembly that holds FrmMain; its static fields
        /// PathApp, configInfo, account, contact and GroupList are read and set through this type.
        /// </summary>
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        /// <summary>
        /// The application's settings object from its static Default property, indexed by setting
        /// name; Reload re-reads what was saved, which is how the tests see what exit persisted.
        /// </summary>
        static readonly System.Configuration.ApplicationSettingsBase Settings = (System.Configuration.ApplicationSettingsBase)Prog.Assembly
            .GetType("GARVAVIK.Properties.Settings").GetProperty("Default").GetValue(null);

        /// <summary>
        /// Started per test from the accounts file; Ports[0] is used for the Yahoo page and
        /// Ports[3] for the POP3 accounts.
        /// </summary>
        readonly StandIn.Server server;
        /// <summary>
        /// oldDir is captured when the instance is built, before the constructor changes the
        /// working directory, so Dispose can put it back.
        /// </summary>
        readonly string dir, oldDir = Environment.CurrentDirectory;
        /// <summary>
        /// Their IDs and passwords match the user lines written to the accounts file; carol has a
        /// user line too but is never added to the application's accounts, so she stays offline
        /// throughout.
        /// </summary>
        readonly AccountInfo alice = new AccountInfo(Service.Yahoo, "alice", "apple", true, false, true);
        readonly AccountInfo bob = new AccountInfo(Service.Yahoo, "bob", "banana", true, false, true);
        /// <summary>
        /// Null until Start runs; a test may already have exited it, which is why Dispose checks
        /// both null and IsDisposed.
        /// </summary>
        FrmMain main;
        /// <summary>
        /// Every Yahoo connection opened by a test is recorded here so Unhook can redirect its
        /// socket events.
        /// </summary>
        readonly List<LibYahoo.YahooClient> clients = new List<LibYahoo.YahooClient>();

        public MainWindowTests()
        {
            StartUi(false);   // the tests answer their own dialogs
            // The GUID in format "N" has no dashes, so each instance gets a fresh folder name.
            dir = Path.Combine(Path.GetTempPath(), "mainwindowtests" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "accounts.txt");
            // Each line names a record kind and a service, then its fields; alice has three POP3
            // mails, which the mail test expects to see counted as "(3)".
            File.WriteAllLines(file, new[] {
                "user yahoo alice apple", "user yahoo bob banana", "user yahoo carol cherry",
                "contact yahoo alice Friends bob", "contact yahoo alice Friends carol", "contact yahoo bob Friends alice", "contact yahoo carol Friends alice",
                "mail yahoo alice bob@example.com Lunch",
                "user pop3 alice apple", "mail pop3 alice bob@example.com Hi", "mail pop3 alice carol@example.com Meeting at noon",
                "mail pop3 alice bob@example.com Ho" });   // the same size as "Hi"
            // The ports the server actually listens on are read back later from server.Ports.
            server = StandIn.Server.Start(file, 0, 0, 0, 0, 0);
            Environment.CurrentDirectory = dir;   // where the chat logs are written and read
            // All application state is set on the UI thread, where the forms that read it live.
            Ui(() =>
            {
                // With PathApp set to the temp folder, the files written on exit (config.xml,
                // contacts.xml, the accounts file) land where the tray test looks for them.
                Prog.GetField("PathApp", Any).SetValue(null, dir);
                Registry.CurrentUser.CreateSubKey(@"Software\Skype\Phone").Close();   // no Skype notice at start
                // A fresh ConfigInfo is installed first so the preferences form's InitializeConfig
                // runs against it; the Yahoo host and port set after it override what that left
                // for the Yahoo page.
                Prog.GetField("configInfo", Any).SetValue(null, new ConfigInfo());
                using (FrmSettingPreference prefs = new FrmSettingPreference())
                    prefs.InitializeConfig();
                Config.Count = 1;
                // The port is stored as text, as the page holds it.
                Config.PageYahoo.HostPage = "127.0.0.1";
                Config.PageYahoo.PortPage = server.Ports[0].ToString();
                // Only alice and bob are added; tests sign them in by these same objects and watch
                // their ConnectionState.
                Account accounts = new Account();
                accounts.Add(alice);
                accounts.Add(bob);
                Prog.GetField("account", Any).SetValue(null, accounts);
                // Starts empty; contacts arrive from the server at sign-in.
                Prog.GetField("contact", Any).SetValue(null, new ContactStore());
                // The group list holds only "Others", so tests can assert the exact list after
                // adding or renaming a group.
                Groups.Clear();
                Groups.Add("Others");
                // These two settings are persisted; resetting them keeps one test's sort or
                // offline choice from reaching the next, and the sort test expects the service
                // view ("Yahoo") that MenuCheck 0 gives.
                Settings["MenuCheck"] = 0;
                Settings["MiShowOffline"] = 0;
            });
        }

        public void Dispose()
        {
            // Runs before any form is disposed, so late socket events land on the pump form rather
            // than a disposed window.
            Unhook();
            Ui(() =>
            {
                // Only accounts still connected are signed off, and only while the main window can
                // still do it, so sessions end before the server stops.
                foreach (AccountInfo ai in new[] { alice, bob })
                    if (ai.ConnectionState != ConnectionState.Disconnected && main != null && !main.IsDisposed)
                        main.DisconnectService(ai);
                // ToArray copies the list because disposing forms changes Application.OpenForms
                // while it is walked; the pump form is kept because it carries the UI thread for
                // later tests.
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Pump).ToArray())
                    f.Dispose();
                // Reset and saved again so the persisted values do not carry this test's choices
                // into the next.
                Settings["MenuCheck"] = 0;
                Settings["MiShowOffline"] = 0;
                Settings.Save();
            });
            server.Stop();
            Environment.CurrentDirectory = oldDir;
            // Best effort: an IOException, such as a file still held open, leaves the folder
            // behind rather than failing the test.
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        /// <summary>
        /// Each getter reads the field anew, so it sees whatever object the field holds now,
        /// including the ones installed by the constructor.
        /// </summary>
        static ConfigInfo Config { get { return (ConfigInfo)Prog.GetField("configInfo", Any).GetValue(null); } }
        static ContactStore Contacts { get { return (ContactStore)Prog.GetField("contact", Any).GetValue(null); } }
        static System.Collections.Specialized.StringCollection Groups { get { return (System.Collections.Specialized.StringCollection)Prog.GetField("GroupList", Any).GetValue(null); } }

        /// <summary>
        /// Invokes the named private handler on main with main as sender and empty event args, on
        /// the UI thread, as if the menu item were clicked.
        /// </summary>
        void Click(string handler) { Ui(() => Call(main, handler, main, EventArgs.Empty)); }

        /// <summary>
        /// Runs a handler on the UI thread and answers, in turn, the modal forms it opens as soon as each is up
        /// (so no other class's box closer gets them first); returns each form's caption and texts.
        /// </summary>
        static List<string> Modal(Action handler, params Action<Form>[] answers)
        {
            // The count of texts also counts the answers given, so the nth modal form gets the nth
            // answer.
            List<string> texts = new List<string>();
            // Forms already answered are skipped, so one that is still closing is not answered
            // twice.
            HashSet<Form> done = new HashSet<Form>();
            // After fifteen seconds the hooks come off and the assertion below fails with whatever
            // texts were collected.
            DateTime end = DateTime.Now.AddSeconds(15);
            // A WinForms timer ticks on the thread that pumps messages, and Idle fires there too;
            // with both hooked, check runs inside a dialog's own modal loop while the handler is
            // blocked in ShowDialog.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 10 };
            EventHandler check = null;
            check = (sender, e) =>
            {
                // OpenForms and form properties are touched only on the pump thread; calls from
                // any other thread do nothing.
                if (Thread.CurrentThread != PumpThread)
                    return;
                // The first visible modal form not yet answered; its caption and texts are
                // recorded before it is answered, since answering may close it.
                Form f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Modal && x.Visible && !done.Contains(x));
                if (f != null)
                {
                    done.Add(f);
                    texts.Add(Texts(f));
                    answers[texts.Count - 1](f);
                }
                // Once every answer is used no more forms are taken, so the answers array is never
                // indexed past its end.
                if (texts.Count == answers.Length || DateTime.Now > end)
                {
                    Application.Idle -= check;
                    timer.Dispose();
                }
            };
            // The hooks go in before the handler runs, in the same call, so the first dialog it
            // opens is already being watched.
            Ui(() => { timer.Tick += check; timer.Start(); Application.Idle += check; handler(); });
            // The message lists the texts seen, which shows which dialogs came when fewer than
            // expected did.
            Assert.True(Wait(() => texts.Count == answers.Length), "dialogs: " + string.Join(" | ", texts));
            return texts;
        }

        /// <summary>
        /// Used as an answer that dismisses a box without choosing anything.
        /// </summary>
        static void Close(Form f) { f.Close(); }
        static Action<Form> Type(string text)
        {
            // Finds whichever of the two text-box fields the dialog has (group name or display
            // name), fills it and presses the form's AcceptButton; First throws when the form has
            // neither.
            return f => { ((TextBox)f.GetType().GetFields(Any).First(x => x.Name == "txtGroupName" || x.Name == "tbDisplayName").GetValue(f)).Text = text; ((Button)f.AcceptButton).PerformClick(); };
        }

        void Start()
        {
            // The window is built and shown on the UI thread, and the instance is handed back to
            // the test.
            main = Ui(() => { FrmMain m = new FrmMain(); m.Show(); return m; });
        }

        void SignIn(params AccountInfo[] ais)
        {
            foreach (AccountInfo ai in ais)
            {
                // Accounts are connected one at a time; each client is recorded for Unhook right
                // after the connect call puts it in chattingYahooAccount, keyed by user ID.
                Ui(() => main.ConnectService(ai));
                Ui(() => clients.Add(((Services.ServiceYahoo)main.chattingYahooAccount[ai.UserID]).YahooConnection));
                Assert.True(Wait(() => ai.ConnectionState == ConnectionState.Connected), ai.UserID + " signs in");
            }
            // Only the first account's list is checked: it must show bob or alice before the test
            // goes on.
            Assert.True(Wait(() => Node(ais[0], "bob") != null || Node(ais[0], "alice") != null), "contacts listed");
        }

        /// <summary>
        /// The clients' last socket events go to the pump form, not to a main window that is closed (an event already on
        /// its way to the window gets there while it is still open).
        /// </summary>
        void Unhook()
        {
            // Every recorded client's _syncObject is pointed at the pump form; the half-second
            // pause lets events already queued to the window run before the test closes it.
            Ui(() => clients.ForEach(c => typeof(LibYahoo.YahooClient).GetField("_syncObject", Any).SetValue(c, Pump)));
            Thread.Sleep(500);
        }

        TreeNode Node(AccountInfo of, string id) { return main.tvContacts.Nodes.Find(id + "@" + of.UserID + "." + of.Service, true).FirstOrDefault(); }
        /// <summary>
        /// Root node names joined by commas, e.g. "Online,Offline" in the status view.
        /// </summary>
        string Roots() { return Ui(() => string.Join(",", main.tvContacts.Nodes.Cast<TreeNode>().Select(n => n.Name))); }
        void Select(TreeNode n) { Ui(() => main.tvContacts.SelectedNode = n); }
        /// <summary>
        /// Each visible notifier as "title: content", joined by " | "; an empty string means no
        /// pop-up is up.
        /// </summary>
        string Popups() { return Ui(() => string.Join(" | ", Application.OpenForms.OfType<TaskbarNotifier>().Where(t => t.Visible).Select(t => t.TitleText + ": " + t.ContentText))); }
        /// <summary>
        /// The alert test looks here for the names of its sound files, which do not exist in the
        /// folder.
        /// </summary>
        static string ErrorLog(string dir) { string f = Path.Combine(dir, "error.log"); return File.Exists(f) ? File.ReadAllText(f) : ""; }

        [Fact]
        public void SortsByServiceStatusGroupAndName_KeepsTheSortAfterExit_HidesOfflineContacts()
        {
            Start();
            SignIn(alice);
            // With MenuCheck 0 the tree opens grouped by service.
            Assert.Equal("Yahoo", Roots());
            Click("miByStatus_Click");
            // bob is under Offline here because only alice is signed in.
            Assert.Equal("Online,Offline", Roots());
            Assert.Equal("Offline", Ui(() => Node(alice, "bob").Parent.Name));
            Click("miByName_Click");
            // Sorted by name, contacts sit at the root with no headers.
            Assert.Equal("bob@alice.Yahoo,carol@alice.Yahoo", Roots());
            Click("miByGroup_Click");
            Assert.Equal("Others", Roots());
            // Unchecking hides the offline contacts; checking again brings them back, carol
            // included.
            Ui(() => main.miShowOfflineContacts.Checked = false);
            Assert.Null(Ui(() => Node(alice, "bob")));
            Ui(() => main.miShowOfflineContacts.Checked = true);
            Assert.NotNull(Ui(() => Node(alice, "carol")));

            // signed in again with offline contacts hidden, a group that is not in the group list gets its header
            Ui(() => main.DisconnectService(alice));
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected));
            // The group is changed in the store only, to a name the group list lacks, while alice
            // is signed off.
            Contacts["bob", alice].Group = "Work";
            Ui(() => main.miShowOfflineContacts.Checked = false);
            Ui(() => main.ConnectService(alice));
            Ui(() => clients.Add(((Services.ServiceYahoo)main.chattingYahooAccount[alice.UserID]).YahooConnection));
            Assert.True(Wait(() => Roots().Contains("Work")), Roots());
            Ui(() => main.miShowOfflineContacts.Checked = true);

            // Everyone is signed off and unhooked before exit, so no socket event reaches the
            // disposed window.
            Click("miAllSignOff_Click");
            Unhook();
            Click("miExit_Click");
            Settings.Reload();
            // The group sort chosen above is saved as MenuCheck 2; the new window reads it back
            // and turns on miByGroup with SortType 3.
            Assert.Equal(2, Settings["MenuCheck"]);
            Start();
            Assert.True(Ui(() => Get<ToolStripMenuItem>(main, "miByGroup").Checked && main.SortType == 3));
        }

        [Fact]
        public void AddsAndRenamesAGroup_DragsAContactIntoIt_RefusesEmptyAndReservedNames()
        {
            Start();
            SignIn(alice);
            Click("miByGroup_Click");
            // Each Modal call answers the name dialog with Type and then closes the error box that
            // follows; item [1] is that box's text.
            Assert.Contains("can not be empty", Modal(() => Click("miAddGroup_Click"), Type(""), Close)[1]);
            // The spaces around the service name do not get it past the check.
            Assert.Contains("Please enter another", Modal(() => Click("miAddGroup_Click"), Type(" Yahoo "), Close)[1]);
            Modal(() => Click("miAddGroup_Click"), Type("Family"));
            // New groups are appended after "Others" in the list, but the tree shows its headers
            // in name order.
            Assert.Equal("Family,Others", Roots());
            Assert.Equal(new[] { "Others", "Family" }, Groups.Cast<string>());

            // Rename acts on the selected node, so the group header is selected first each time.
            Select(Ui(() => main.tvContacts.Nodes["Family"]));
            Assert.Contains("can not be empty", Modal(() => Click("miRename_Click"), Type(" "), Close)[1]);
            Select(Ui(() => main.tvContacts.Nodes["Family"]));
            Modal(() => Click("miRename_Click"), Type("Home"));
            Assert.Equal("Home,Others", Roots());
            Assert.Equal(new[] { "Others", "Home" }, Groups.Cast<string>());

            Ui(() =>
            {
                TreeNode home = main.tvContacts.Nodes["Home"];
                // The drop point is a couple of pixels inside Home's header, turned into screen
                // coordinates because DragEventArgs carries screen positions.
                System.Drawing.Point p = main.tvContacts.PointToScreen(new System.Drawing.Point(home.Bounds.X + 2, home.Bounds.Y + 2));
                Call(main, "tvContacts_DragDrop", main.tvContacts, new DragEventArgs(new DataObject(Node(alice, "bob")), 0, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move));
            });
            // The move shows both in the tree and in the contact store.
            Assert.Equal("Home", Ui(() => Node(alice, "bob").Parent.Name));
            Assert.Equal("Home", Contacts["bob", alice].Group);

            Select(Ui(() => main.tvContacts.Nodes["Home"]));
            Modal(() => Click("miRename_Click"), Type("Café"));
            Assert.Equal("Café,Others", Roots());   // not "Caf?": the code page 51932 round trip keeps what it can't hold
        }

        [Fact]
        public void ShowsTheProfileCardAndViewProfile_AboutAndMyProfile()
        {
            Start();
            SignIn(alice);
            // The hover card is the form held in the window's formProfile field.
            FrmProfile card = Get<FrmProfile>(main, "formProfile");
            // Hovering carol fills the card with her ID and the account she belongs to.
            Ui(() => Call(main, "tvContacts_NodeMouseHover", main.tvContacts, new TreeNodeMouseHoverEventArgs(Node(alice, "carol"))));
            Assert.True(Ui(() => card.Visible && card.lbContactID.Text == "carol" && card.lbAccountID.Text == "alice"));
            Assert.True(Wait(() => !card.Visible), "the card goes by itself");

            string rows = null;
            Select(Ui(() => Node(alice, "bob")));
            Modal(() => Click("miViewProfile_Click"), f =>
            {
                // The second column of each info row, joined by ";", so both the contact and its
                // owning account can be looked for.
                rows = string.Join(";", ((ListView)Get<ListView>(f, "lvInfor")).Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text));
                f.Close();
            });
            Assert.Contains("bob;", rows);
            Assert.Contains("alice (Yahoo)", rows);

            Form about = null, myProfile = null;
            Modal(() => Click("miAboutUs_Click"), f => { about = f; f.Close(); });
            Modal(() => Click("miMyProfile_Click"), f => { myProfile = f; f.Close(); });
            Assert.IsType<FrmAboutUs>(about);
            Assert.IsType<FrmSettingPreference>(myProfile);   // File > My profile: the account page of the preferences
        }

        [Fact]
        public void BlocksUnblocksAndRemovesAContactOnTheServer()
        {
            Start();
            SignIn(alice);
            Select(Ui(() => Node(alice, "bob")));
            // The same handler toggles: the first click blocks bob, the second unblocks him, and
            // his icon follows.
            Click("miBock_Click");
            Assert.Equal("Yahoo_block", Ui(() => Node(alice, "bob").ImageKey));
            Assert.Equal(ContactStatus.Block, Contacts["bob", alice].Status);
            Click("miBock_Click");
            Assert.Equal("Yahoo_offline", Ui(() => Node(alice, "bob").ImageKey));

            Select(Ui(() => Node(alice, "carol")));
            // Removing asks for confirmation, answered with the Yes button.
            Modal(() => Click("miRemove_Click"), f => Get<Button>(f, "btYes").PerformClick());
            Assert.Null(Ui(() => Node(alice, "carol")));
            Assert.False(Contacts.Contains("carol", alice));
            Ui(() => main.DisconnectService(alice));
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected));
            // After signing in again, the pause lets the whole list arrive, so carol's absence
            // shows the removal reached the server.
            SignIn(alice);
            Thread.Sleep(500);
            Assert.Null(Ui(() => Node(alice, "carol")));
        }

        [Fact]
        public void PrivacyFromTheContactMenuBlocksAndAllowsTheAccountsContacts()
        {
            Start();
            SignIn(alice);
            // Opens the privacy dialog from bob's node, runs the named option handler and OK, then
            // reports bob's and carol's icons.
            Func<string, string> privacy = option =>
            {
                Select(Ui(() => Node(alice, "bob")));
                Modal(() => Click("miPrivacy_Click"), f =>
                {
                    Call(f, option, f, EventArgs.Empty);
                    Call(f, "btOK_Click", f, EventArgs.Empty);
                    f.Close();
                });
                return Ui(() => Node(alice, "bob").ImageKey + "," + Node(alice, "carol").ImageKey);
            };
            // Blocking everyone blocks both contacts; allowing everyone clears both.
            Assert.Equal("Yahoo_block,Yahoo_block", privacy("miBlockAllUsers_Click"));
            Assert.Equal("Yahoo_offline,Yahoo_offline", privacy("miAllowAll_Click"));
            Assert.Equal("Yahoo_offline,Yahoo_block", privacy("miAllowBelow_Click"));   // only bob
            Assert.Equal("Yahoo_block,Yahoo_offline", privacy("miblockBelow_Click"));   // all but bob

            // The dialog made with the service alone acts through the main window too.
            Ui(() =>
            {
                // Made with the service name alone, the dialog selects its first account through
                // its account menu before the option and OK.
                using (FrmPrivacy f = new FrmPrivacy("Yahoo"))
                {
                    Call(f, "mi_click", Get<ContextMenuStrip>(f, "ctmUser").Items[0], EventArgs.Empty);
                    Call(f, "miAllowAll_Click", f, EventArgs.Empty);
                    Call(f, "btOK_Click", f, EventArgs.Empty);
                }
            });
            Assert.Equal("Yahoo_offline,Yahoo_offline", Ui(() => Node(alice, "bob").ImageKey + "," + Node(alice, "carol").ImageKey));
        }

        [Fact]
        public void PrivacyBlockBelow_IsNotCarriedToAnAccountWithoutTheContact()
        {
            Start();
            // Both accounts are signed in, so the dialog's account menu lists alice and bob.
            SignIn(alice, bob);
            Select(Ui(() => Node(alice, "carol")));
            Modal(() => Click("miPrivacy_Click"), f =>
            {
                ToolStripItem[] accounts = Get<ContextMenuStrip>(f, "ctmUser").Items.Cast<ToolStripItem>().ToArray();
                // Block-below is chosen while alice is selected, then bob (whose list has no
                // carol) is selected before OK; carol under alice must not end up blocked.
                Call(f, "mi_click", accounts.First(i => i.Text.StartsWith("alice(")), EventArgs.Empty);
                Call(f, "miblockBelow_Click", f, EventArgs.Empty);
                Call(f, "mi_click", accounts.First(i => i.Text.StartsWith("bob(")), EventArgs.Empty);
                Call(f, "btOK_Click", f, EventArgs.Empty);
                f.Close();
            });
            Assert.NotEqual(ContactStatus.Block, Contacts["carol", alice].Status);
        }

        [Fact]
        public void ChatLogsAreWrittenAndViewLogShowsSelectsAndDeletesThem()
        {
            Start();
            SignIn(alice, bob);
            // Opens a conversation tab with bob from alice's side, keyed "alicebob" in the
            // conversation window.
            Ui(() => Call(main, "Chat", Contacts["bob", alice]));
            Ui(() =>
            {
                TabPageYahoo tab = (TabPageYahoo)main.formConversation.tabConversation.Items["alicebob"];
                tab.tabpageYahoo.rtbInput.Text = "Hello & welcome";
                // Enter in the input box sends the text.
                tab.rtbInput_KeyDown(tab.tabpageYahoo.rtbInput, new KeyEventArgs(Keys.Enter));
            });
            // Each side logs under Messages/service/own ID/other ID, so bob receiving writes a
            // separate folder.
            string sent = Path.Combine(dir, "Messages", "Yahoo", "alice", "bob"), received = Path.Combine(dir, "Messages", "Yahoo", "bob", "alice");
            Assert.True(Wait(() => Directory.Exists(received)), "bob's tab logs the message");
            // The log is HTML, so the ampersand is stored escaped.
            Assert.Contains("Hello &amp; welcome", File.ReadAllText(Directory.GetFiles(sent).Single()));
            Assert.Contains("Hello", File.ReadAllText(Directory.GetFiles(received).Single()));
            // A second, older log for the same contact; its earlier write time puts it after the
            // new one in the viewer.
            File.WriteAllText(Path.Combine(sent, "old.html"), "Old talk<br>");
            File.SetLastWriteTime(Path.Combine(sent, "old.html"), new DateTime(2020, 1, 1));

            // GTalk tabs are made with "Google": their logs go where the viewer looks for GTalk.
            Ui(() => new UsCtrTabpage("Google", "me@gmail.com", "you").SaveLogFile("Hi<br>", "me", "you"));
            // The account is added already connected so the viewer lists its GTalk folder.
            Ui(() => ((Account)Prog.GetField("account", Any).GetValue(null)).Add(new AccountInfo(Service.GTalk, "me", "x", true, false, false) { ConnectionState = ConnectionState.Connected }));

            Click("miViewLog_Click");
            FrmViewChat viewer = Ui(() => Application.OpenForms.OfType<FrmViewChat>().Single());
            TreeView tree = Get<TreeView>(viewer, "tvAccountChat");
            ListView list = Get<ListView>(viewer, "lvContact");
            RichTextBox text = Get<RichTextBox>(viewer, "rtbChat");
            // The tree under the root goes service, then account, then contact; each contact node
            // is given as service/account/contact.
            Assert.Equal("Yahoo/alice/bob,Yahoo/bob/alice,GTalk/me/you", Ui(() => string.Join(",", tree.Nodes[0].Nodes.Cast<TreeNode>()
                .SelectMany(s => s.Nodes.Cast<TreeNode>()).SelectMany(a => a.Nodes.Cast<TreeNode>()).Select(n => n.Parent.Parent.Text + "/" + n.Parent.Text + "/" + n.Text))));
            Ui(() => tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[0].Nodes[0]);
            // Two logs for alice/bob: the one just written and the older one.
            Assert.Equal(2, Ui(() => list.Items.Count));
            Assert.Contains("Hello & welcome", Ui(() => text.Text));   // the newest, as text: Mono's WebBrowser has no document
            Ui(() => { Call(viewer, "lvContact_Click", list, EventArgs.Empty); list.Items[1].Selected = true; });
            // Picking the second row shows the older log, whose "<br>" becomes a line break that
            // Trim removes.
            Assert.Equal("Old talk", Ui(() => text.Text.Trim()));
            // Delete with a log row selected removes only that file.
            Ui(() => Call(viewer, "tsDelete_Click", viewer, EventArgs.Empty));
            Assert.False(File.Exists(Path.Combine(sent, "old.html")));
            // With the contact node selected, delete removes the whole folder; bob's received
            // folder stays.
            Ui(() => { tree.SelectedNode = tree.Nodes[0].Nodes[0].Nodes[0].Nodes[0]; Call(viewer, "tvAccountChat_Click", tree, EventArgs.Empty); Call(viewer, "tsDelete_Click", viewer, EventArgs.Empty); });
            Assert.False(Directory.Exists(sent));
            Assert.True(Directory.Exists(received));
        }

        [Fact]
        public void Pop3MailIsCountedInTheMailMenu_AWrongUserIsReported_CheckMailOpensTheWebMail()
        {
            Config.AccountPOP3.Add(new PagePOP3("alice@0.0.1", "127.0.0.1", server.Ports[3].ToString(), "alice", "apple", "mail"));
            Config.AccountPOP3.Add(new PagePOP3("bob@0.0.1", "127.0.0.1", server.Ports[3].ToString(), "bob", "banana", "mail"));
            // Start opens a modal box at once, answered with Close; its first text names bob.
            Assert.Contains("bob", Modal(Start, Close)[0]);   // -ERR for bob's USER: the invalid-user box at start

            ToolStripMenuItem pop3 = Ui(() => ((ToolStripItem[])Call(main, "MailMenuItem")).OfType<ToolStripMenuItem>().Single(i => i.Text == "POP3"));
            // alice's entry carries her three mails as "(3)"; bob, refused by the server, gets no
            // count.
            Assert.Equal("alice@0.0.1 (3),bob@0.0.1", Ui(() => string.Join(",", pop3.DropDownItems.Cast<ToolStripItem>().Select(i => i.Text))));
            // Building the menu a second time does not add the count again.
            Assert.Equal("alice@0.0.1", Ui(() => string.Join(",", ((ToolStripItem[])Call(main, "MailMenuItem")).OfType<ToolStripMenuItem>()
                .Single(i => i.Text == "POP3").DropDownItems.Cast<ToolStripItem>().First().Text)));   // counted once

            // Under Mono an address is opened with the desktop's opener: a stand-in on the PATH notes it.
            string bin = Path.Combine(dir, "bin"), opened = Path.Combine(dir, "opened.txt"), path = Environment.GetEnvironmentVariable("PATH");
            Directory.CreateDirectory(bin);
            // A shell script on the front of the PATH appends each address it is handed to
            // opened.txt; PATH is restored in the finally block even when the assertion fails.
            File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" >> " + opened + "\n");
            System.Diagnostics.Process.Start("chmod", "+x " + Path.Combine(bin, "xdg-open")).WaitForExit();
            Environment.SetEnvironmentVariable("PATH", bin + ":" + path);
            try
            {
                Ui(() => pop3.DropDownItems[0].PerformClick());
                Assert.True(SpinWait.SpinUntil(() => File.Exists(opened) && File.ReadAllText(opened).Contains("http://www.0.0.1"), 5000));
            }
            finally { Environment.SetEnvironmentVariable("PATH", path); }
        }

        [Fact]
        public void AlertsPopUpWhenTheirSettingIsOn_NotWhenOff_WithSoundsThroughPlaySound()
        {
            // Sound and message are on for online contacts and mail; the sound files named do not
            // exist in the folder.
            Config.PageAlert.AlertSound = Config.AlertContactOnline.ChkPlaySound = Config.AlertReceiveEmail.ChkPlaySound = true;
            Config.AlertContactOnline.AlertMess = Config.AlertContactOffline.AlertMess = Config.AlertReceiveEmail.AlertMess = true;
            Config.AlertContactOnline.PlaySound = "no-online.wav";
            Config.AlertReceiveEmail.PlaySound = "no-mail.wav";
            Start();
            Assert.Equal("Loading...", Ui(() => main.frmLoginAlert.lbLoad.Text));
            SignIn(alice);
            // alice's sign-in shows a mail alert for the Yahoo mail in the accounts file.
            Assert.True(Wait(() => Popups().Contains("alice: You have")), "mail alert");
            SignIn(bob);
            // bob signing in shows an online alert on alice's side.
            Assert.True(Wait(() => Popups().Contains("bob: is online")), Popups());
            Assert.True(SpinWait.SpinUntil(() => ErrorLog(dir).Contains("no-online.wav") && ErrorLog(dir).Contains("no-mail.wav"), 5000), "both sounds asked for");
            Assert.True(Wait(() => Popups() == ""), "the pop-ups go by themselves");

            // With offline and mail messages off, signing bob off and alice back in must show no
            // pop-up; Wait is expected to time out.
            Config.AlertContactOffline.AlertMess = Config.AlertReceiveEmail.AlertMess = false;
            Ui(() => main.DisconnectService(bob));
            Ui(() => main.DisconnectService(alice));
            SignIn(alice);
            Assert.False(Wait(() => Popups() != "", 3), Popups());
        }

        [Fact]
        public void TrayHidesAndShows_SignsInAndOffAll_ExitSavesSettingsContactsAndAccounts()
        {
            Start();
            SignIn(alice);
            NotifyIcon tray = Get<NotifyIcon>(main, "OMSystemTray");
            Ui(() => main.Close());
            // Closing hides the window to the tray; it is neither visible nor disposed.
            Assert.False(Ui(() => main.Visible || main.IsDisposed), "the close box hides to the tray");
            Func<string, ToolStripItem> item = text => Ui(() =>
            {
                // The right-button handler builds the tray menu, so each call finds items in their
                // current state, e.g. miOut_ disabled once nothing is connected.
                Call(main, "OMSystemTray_MouseDown", tray, new MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0));
                return tray.ContextMenuStrip.Items.Cast<ToolStripItem>().Single(i => i.Name == text);
            });
            Ui(() => item("miShow_").PerformClick());
            Assert.True(Ui(() => main.Visible));
            Ui(() => item("miOut_").PerformClick());
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && main.tvContacts.Nodes.Count == 0));
            Assert.True(Ui(() => item("miOut_").Enabled) == false);
            Click("miAllSignIn_Click");
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Connected && bob.ConnectionState == ConnectionState.Connected));
            // All-sign-in opens new connections, which are recorded here so Unhook redirects them
            // too.
            Ui(() => clients.AddRange(main.chattingYahooAccount.Values.Cast<Services.ServiceYahoo>().Select(y => y.YahooConnection)));
            Click("miAllSignOff_Click");
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && bob.ConnectionState == ConnectionState.Disconnected));

            Unhook();
            // The location set just before exit is what Settings reports after Reload.
            Ui(() => { main.Location = new System.Drawing.Point(44, 55); item("miExit_").PerformClick(); });
            Assert.True(Ui(() => main.IsDisposed));
            foreach (string saved in new[] { "config.xml", "contacts.xml" })
                Assert.True(File.Exists(Path.Combine(dir, saved)), saved);
            // The accounts may be saved under either of two file names, so one of them has to
            // exist.
            Assert.True(File.Exists(Path.Combine(dir, "accounts.acm")) || File.Exists(Path.Combine(dir, "accountsConfig.xml")));
            Settings.Reload();
            Assert.Equal(new System.Drawing.Point(44, 55), Settings["FormLocation"]);
        }
    }
}
