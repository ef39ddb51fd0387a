// MSN jobs through ServiceMSN and TabPageMSN as FrmMain joins them, against the stand-in server started here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    /// <summary>
    /// Each fact gets its own temp folder, a local server fed from accounts.txt, three MSN accounts
    /// and a shown FrmMain. Program's private static fields are set through reflection, since xUnit
    /// makes a new instance per fact but those statics outlive it. Dispose undoes this in reverse
    /// order: it signs out, closes forms, stops the server and restores the directory and PathApp.
    /// </summary>
    public class MsnTests : IDisposable
    {
        /// <summary>
        /// Instance and static, public and non-public together, so one flag set reaches Program's
        /// private static fields as well as private members of the forms.
        /// </summary>
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        /// <summary>
        /// Program is looked up by name in FrmMain's assembly, so its static fields can be read and
        /// replaced without referring to the type directly.
        /// </summary>
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");

        readonly StandIn.Server server;
        /// <summary>
        /// oldDir and oldPathApp keep the process-wide current directory and Program.PathApp, so
        /// Dispose can put them back for the next fact.
        /// </summary>
        readonly string dir, oldDir, oldPathApp;
        readonly FrmMain main;
        /// <summary>
        /// carol's password here differs from the one in accounts.txt, which
        /// WrongPasswordShowsItsMessage depends on.
        /// </summary>
        readonly AccountInfo alice, bob, carol;

        public MsnTests()
        {
            StartUi();
            // The "N" format gives 32 hex digits with no hyphens, so each run gets a folder name
            // of its own.
            dir = Path.Combine(Path.GetTempPath(), "msntests" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "accounts.txt");
            // User lines carry password and display name, and the contact lines make the first two
            // users friends in Friends. The two mail lines that name alice's account first back
            // the "(2)" count checked at the end of AddRequestRemoveBlockAndMail.
            File.WriteAllLines(file, new[] {
                "user msn alice@hotmail.com apple Alice", "user msn bob@hotmail.com banana Bob", "user msn carol@hotmail.com cherry Carol",
                "contact msn alice@hotmail.com Friends bob@hotmail.com", "contact msn bob@hotmail.com Friends alice@hotmail.com",
                "mail msn alice@hotmail.com bob@hotmail.com Photos", "mail msn alice@hotmail.com carol@hotmail.com Hello" });
            // PageMSN's port is read as a short, so the line port is taken below 32768.
            Random r = new Random();
            // The loop runs until Start succeeds, each time on a random port from 20000 to 31999,
            // since Next's upper bound is exclusive. The filter swallows SocketException only
            // while i is below 20, so the 21st failure escapes and fails the constructor.
            for (int i = 0; server == null; i++)
                try { server = StandIn.Server.Start(file, 0, 0, r.Next(20000, 32000), 0, 0); }
                catch (SocketException) when (i < 20) { }
            // The current directory moves into the temp folder, so files the program writes
            // relative to it land where Dispose deletes them.
            oldDir = Environment.CurrentDirectory;
            Environment.CurrentDirectory = dir;
            alice = new AccountInfo(Service.MSN, "alice@hotmail.com", "apple", true, false, true);
            bob = new AccountInfo(Service.MSN, "bob@hotmail.com", "banana", true, false, true);
            carol = new AccountInfo(Service.MSN, "carol@hotmail.com", "wrong", true, false, true);
            oldPathApp = (string)Prog.GetField("PathApp", Any).GetValue(null);
            // All configuration and form work runs through Ui, and the shown FrmMain comes back as
            // its result.
            main = Ui(() =>
            {
                Prog.GetField("PathApp", Any).SetValue(null, dir);
                // A fresh ConfigInfo replaces any left by an earlier fact before InitializeConfig
                // fills it; the preferences form is only needed for that call and is disposed at
                // once.
                Prog.GetField("configInfo", Any).SetValue(null, new ConfigInfo());
                using (FrmSettingPreference prefs = new FrmSettingPreference())
                    prefs.InitializeConfig();
                Config.Count = 1;   // not the first run: no Preferences at Load
                PageMSN page = Config.PageMSN;
                // MSN is pointed at loopback and at the server's port, and Port is held as a
                // string.
                page.LoginServer = "127.0.0.1";
                page.Port = server.Ports[2].ToString();
                Account accounts = new Account();
                accounts.Add(alice);
                accounts.Add(bob);
                accounts.Add(carol);
                // New account and contact stores are set, so each fact starts with just these
                // three accounts and no contacts.
                Prog.GetField("account", Any).SetValue(null, accounts);
                Prog.GetField("contact", Any).SetValue(null, new ContactStore());
                // The groups, as Program.Main reads them from the settings.
                System.Collections.Specialized.StringCollection groups = (System.Collections.Specialized.StringCollection)Prog.GetField("GroupList", Any).GetValue(null);
                // GroupList is static and outlives a fact, so it is filled only when empty;
                // filling it every time would repeat each group.
                if (groups.Count == 0)
                {
                    // Properties.Settings.Default.GroupList is read through reflection.
                    Type settings = Prog.Assembly.GetType("GARVAVIK.Properties.Settings");
                    foreach (string g in (System.Collections.Specialized.StringCollection)settings.GetProperty("GroupList").GetValue(settings.GetProperty("Default").GetValue(null)))
                        groups.Add(g);
                }
                // FrmMain is built only after every static above is in place.
                FrmMain m = new FrmMain();
                m.Show();
                return m;
            });
        }

        /// <summary>
        /// Clients are signed out before the server stops, and the folder is removed only after the
        /// forms holding files are disposed.
        /// </summary>
        public void Dispose()
        {
            Ui(() =>
            {
                // Only accounts not already Disconnected are signed out, which covers one still
                // connecting.
                foreach (AccountInfo ai in new[] { alice, bob, carol })
                    if (ai.ConnectionState != ConnectionState.Disconnected)
                        main.DisconnectService(ai);
                // ToArray copies OpenForms first, because disposing a form removes it from that
                // collection while it is being enumerated; Pump is kept.
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Pump).ToArray())
                    f.Dispose();
            });
            server.Stop();
            Environment.CurrentDirectory = oldDir;
            Prog.GetField("PathApp", Any).SetValue(null, oldPathApp);
            // The folder is deleted recursively, and an IOException, such as a file still in use,
            // does not fail the fact.
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        /// <summary>
        /// Both properties read the static field each time instead of caching it, because the
        /// constructor replaces the objects.
        /// </summary>
        static ConfigInfo Config { get { return (ConfigInfo)Prog.GetField("configInfo", Any).GetValue(null); } }
        static ContactStore Contacts { get { return (ContactStore)Prog.GetField("contact", Any).GetValue(null); } }

        /// <summary>
        /// The connect runs on the UI thread and the sign-in is asserted to reach Connected. The
        /// ServiceMSN is then taken from chattingMSNAccount under the account's UserID.
        /// </summary>
        ServiceMSN SignIn(AccountInfo ai)
        {
            Ui(() => main.ConnectService(ai));
            Assert.True(Wait(() => ai.ConnectionState == ConnectionState.Connected), ai.UserID + " signs in");
            return Ui(() => (ServiceMSN)main.chattingMSNAccount[ai.UserID]);
        }

        /// <summary>The contact of the account, or null.</summary>
        ContactInfo Contact(AccountInfo of, string id)
        {
            // Contains is checked first, so a contact that is missing gives null instead of
            // reaching the indexer.
            return Contacts.Contains(id, of) ? Contacts[id, of] : null;
        }

        TreeNode Node(AccountInfo of, string id)
        {
            return main.tvContacts.Nodes.Find(id + "@" + of.UserID + ".MSN", true).FirstOrDefault();
        }

        /// <summary>
        /// getMenuMSN is called through reflection, and the top item is picked by Name equal to the
        /// account id. Each path index then walks down DropDownItems, so (3, 2) takes the fourth
        /// item's third sub-item; any item on the path that is not a ToolStripMenuItem makes the
        /// cast throw.
        /// </summary>
        ToolStripMenuItem MsnMenu(string account, params int[] path)
        {
            ToolStripItem[] items = (ToolStripItem[])Call(main, "getMenuMSN");
            ToolStripMenuItem item = (ToolStripMenuItem)items.First(i => i.Name == account);
            foreach (int i in path)
                item = (ToolStripMenuItem)item.DropDownItems[i];
            return item;
        }

        /// <summary>
        /// Presence is checked on both sides, first while bob is offline, then online, then after
        /// alice signs out through her menu and signs in again.
        /// </summary>
        [Fact]
        public void SignInShowsContactsWithPresenceAndSignOffHidesIt()
        {
            SignIn(alice);
            Assert.True(Wait(() => Node(alice, "bob@hotmail.com") != null), "bob listed");
            Assert.Equal(ContactStatus.Offline, Ui(() => Contact(alice, "bob@hotmail.com").Status));
            SignIn(bob);
            Assert.True(Wait(() => Contact(alice, "bob@hotmail.com").Status == ContactStatus.Online && Node(alice, "bob@hotmail.com").ImageKey == "msn_online"));
            Assert.True(Wait(() => Contact(bob, "alice@hotmail.com").Status == ContactStatus.Online));

            Ui(() => MsnMenu(alice.UserID, 1).PerformClick());   // Sign out
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingMSNAccount.ContainsKey(alice.UserID)));
            Assert.True(Wait(() => Contact(bob, "alice@hotmail.com").Status == ContactStatus.Offline), "bob sees alice leave");
            // Signing in again does not list a contact twice.
            SignIn(alice);
            Assert.True(Wait(() => Contact(alice, "bob@hotmail.com").Status == ContactStatus.Online));
            // alice has bob as her only contact, so exactly one entry shows the second sign-in did
            // not add him again.
            Assert.Single(Ui(() => Contacts.ContactOfAccount(alice)));
        }

        [Fact]
        public void WrongPasswordShowsItsMessage()
        {
            // Boxes is cleared under its own lock, so only messages from this sign-in are matched.
            lock (Boxes) Boxes.Clear();
            Ui(() => main.ConnectService(carol));
            // The message must name both the error and the account, so a box from another account
            // does not pass.
            Assert.True(Wait(() => { lock (Boxes) return Boxes.Any(b => b.Contains("Wrong user or password") && b.Contains("carol@hotmail.com")); }));
            // A refused sign-in also leaves no entry in chattingMSNAccount.
            Assert.True(Wait(() => carol.ConnectionState == ConnectionState.Disconnected && !main.chattingMSNAccount.ContainsKey(carol.UserID)));
        }

        [Fact]
        public void ChatBothWaysWithTypingIsLoggedAndListed()
        {
            SignIn(bob);
            FrmConversation conv = main.formConversation;
            // A tab key is the owning account's id followed at once by the contact's id, so this
            // is bob's tab for alice.
            Func<TabPageMSN> theirs = () => (TabPageMSN)conv.tabConversation.Items["bob@hotmail.comalice@hotmail.com"];
            // rtbHistory is private and is read through reflection.
            Func<TabPageMSN, string> history = t => ((RichTextBox)Get(t.tabPageMSN, "rtbHistory")).Text;
            // Alice, on another machine, writes first: bob's conversation window opens with her text and its input box.
            Peer other = new Peer(server.Ports[2], "msn", "alice@hotmail.com", "apple");
            other.Client.Message("bob@hotmail.com", "Good morning");
            Assert.True(Wait(() => theirs() != null && history(theirs()).Contains("Good morning")), "bob's tab shows the text");
            // The input box's screen rectangle must lie wholly inside the window's client area.
            Assert.True(Wait(() => conv.Visible && conv.RectangleToScreen(conv.ClientRectangle).Contains(theirs().tabPageMSN.rtbInput.RectangleToScreen(theirs().tabPageMSN.rtbInput.ClientRectangle))), "input box inside the window");
            Ui(() => { theirs().tabPageMSN.rtbInput.Text = "Hi there"; Call(theirs(), "sendMessage"); });
            // Peer stores each line as the command, a space and the fields joined by spaces, so
            // the reply comes back as "MSG", the sender and the text.
            Assert.True(Wait(() => other.Got("MSG bob@hotmail.com Hi there")), "alice gets the answer");
            // The peer signs alice out before the program signs her in, so the account is not
            // online twice.
            other.Client.SignOut();
            SignIn(alice);
            Assert.True(Wait(() => Node(alice, "bob@hotmail.com") != null && Contact(alice, "bob@hotmail.com").Status == ContactStatus.Online));
            // A tab opened from the contact list sends before it has received anything.
            Ui(() => Call(main, "Chat", Contact(alice, "bob@hotmail.com")));
            TabPageMSN mine = Ui(() => (TabPageMSN)conv.tabConversation.Items["alice@hotmail.combob@hotmail.com"]);
            Ui(() => { mine.tabPageMSN.rtbInput.Text = "Hello Bob"; Call(mine, "sendMessage"); });
            Assert.True(Wait(() => history(theirs()).Contains("Hello Bob")), "bob's tab shows alice's text");

            // A key press in bob's input box makes his side send a typing notice, which alice's
            // tab shows in lblStatus.
            Ui(() => Call(theirs(), "rtbInput_KeyDown", theirs().tabPageMSN.rtbInput, new KeyEventArgs(Keys.A)));
            Assert.True(Wait(() => ((Label)Get(mine.tabPageMSN, "lblStatus")).Text.Contains("typing")), "typing notice");
            Ui(() => { theirs().tabPageMSN.rtbInput.Text = "Hi Alice"; Call(theirs(), "sendMessage"); });
            Assert.True(Wait(() => history(mine).Contains("Hi Alice")), "alice's tab shows the reply");
            // Bob's idle switchboard drops: the next texts come in a new conversation, which his open tab takes over.
            lock (Boxes) Boxes.Clear();
            // The switchboard behind bob's tab is reached through its private "conversation"
            // field.
            Ui(() => ((MSNLibrary.Conversation)Get(theirs(), "conversation")).SwitchboardProcessor.Disconnect());
            Ui(() => { mine.tabPageMSN.rtbInput.Text = "Again"; Call(mine, "sendMessage"); });
            Assert.True(Wait(() => history(theirs()).Contains("Again")));
            Ui(() => { mine.tabPageMSN.rtbInput.Text = "Once more"; Call(mine, "sendMessage"); });
            Assert.True(Wait(() => history(theirs()).Contains("Once more")));
            // Taking over the new conversation must not raise any message box.
            lock (Boxes) Assert.Empty(Boxes);

            // Logs lie under Messages/MSN, then a folder for the account's name before the @, then
            // one for the contact's. Single checks that texts sent before and after the dropped
            // switchboard went into one file.
            string[] log = Directory.GetFiles(Path.Combine(dir, "Messages", "MSN", "alice", "bob"));
            Assert.Single(log);
            string text = File.ReadAllText(log[0]);
            Assert.Contains("Hello Bob", text);
            Assert.Contains("Hi Alice", text);
            Assert.Contains("Hi Alice", File.ReadAllText(Directory.GetFiles(Path.Combine(dir, "Messages", "MSN", "bob", "alice"))[0]));

            // View log lists the contact's log.
            Ui(() =>
            {
                // The log viewer must be the only FrmViewChat open; the contact's node sits four
                // levels deep, at Level 3.
                Call(main, "miViewLog_Click", null, EventArgs.Empty);
                FrmViewChat view = Application.OpenForms.OfType<FrmViewChat>().Single();
                Assert.Contains(Flat(((TreeView)Get(view, "tvAccountChat")).Nodes), n => n.Level == 3 && n.Text.EndsWith("bob"));
                view.Close();
            });
        }

        /// <summary>
        /// Depth-first pre-order: each node is yielded before its descendants, through nested
        /// iterators.
        /// </summary>
        static IEnumerable<TreeNode> Flat(TreeNodeCollection nodes)
        {
            foreach (TreeNode n in nodes)
            {
                yield return n;
                foreach (TreeNode c in Flat(n.Nodes))
                    yield return c;
            }
        }

        [Fact]
        public void MyStatusFromTheMsnMenuAndTheStatusButtonIsSeenByTheOtherSide()
        {
            ServiceMSN me = SignIn(alice);
            SignIn(bob);
            // seen gives the node text and the contact status joined by "/", or "" while bob has
            // no node for alice; Busy and Away show only in the text, and invisible shows as
            // Offline.
            Func<string> seen = () => Node(bob, "alice@hotmail.com") == null ? "" : Node(bob, "alice@hotmail.com").Text + "/" + Contact(bob, "alice@hotmail.com").Status;
            Assert.True(Wait(() => seen() == "Alice/Online"));

            Ui(() => MsnMenu(alice.UserID, 3, 2).PerformClick());       // Status, Busy
            Assert.True(Wait(() => seen() == "Alice (Busy)/Online"), seen());
            Assert.True(Ui(() => MsnMenu(alice.UserID, 3, 2).Checked));

            Ui(() => Call(main, "miStatusAway_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => seen() == "Alice (Away)/Online"), seen());
            Ui(() => Call(main, "miStatusInvisible_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => seen() == "Alice/Offline"), seen());
            Assert.True(Ui(() => MsnMenu(alice.UserID, 3, 8).Checked), "Appear offline ticked");
            Ui(() => Call(main, "miStatusAvailable_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => seen() == "Alice/Online"), seen());
            // The library's own owner status is checked on the ServiceMSN that SignIn returned.
            Assert.Equal(MSNLibrary.PresenceStatus.Online, me.Messenger.Owner.Status);
        }

        [Fact]
        public void AddRequestRemoveBlockAndMail()
        {
            SignIn(alice);
            SignIn(bob);
            Assert.True(Wait(() => Node(alice, "bob@hotmail.com") != null && Node(bob, "alice@hotmail.com") != null));
            // Both remove each other.
            Ui(() => main.RemoveBlockContact(Contact(bob, "alice@hotmail.com"), true));
            Ui(() => main.RemoveBlockContact(Contact(alice, "bob@hotmail.com"), true));
            // Both removals are asserted at once, without waiting for the server.
            Assert.True(Ui(() => Node(alice, "bob@hotmail.com") == null && Contact(bob, "alice@hotmail.com") == null));

            // Alice adds Bob again (Find/Add contacts, MSN); Bob is asked and accepts.
            Ui(() =>
            {
                FrmFindAddContacts find = new FrmFindAddContacts();
                find.Show(main);
                ComboBox services = (ComboBox)Get(find, "icbServices");
                // SelectedIndex is stepped from 0 until the text reads "MSN"; without such an item
                // the index runs past the end and throws.
                for (int i = 0; services.Text != "MSN"; i++)
                    services.SelectedIndex = i;
                ((ComboBox)Get(find, "cbAccount")).SelectedItem = alice.UserID;
                ((TextBox)Get(find, "tbEmailAddress")).Text = "bob@hotmail.com";
                Call(find, "btAdd_Click", null, EventArgs.Empty);
                find.Close();
            });
            // alice sees bob online before bob has answered the request.
            Assert.True(Wait(() => Node(alice, "bob@hotmail.com") != null && Contact(alice, "bob@hotmail.com").Status == ContactStatus.Online));
            Func<FrmAddRequest> request = () => Application.OpenForms.OfType<FrmAddRequest>().FirstOrDefault();
            // The request form is found among the open forms, and its message must name alice's
            // account.
            Assert.True(Wait(() => request() != null && ((Label)Get(request(), "lbMessage")).Text.Contains("alice@hotmail.com")), "bob is asked");
            Ui(() => Call(request(), "btYes_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => Node(bob, "alice@hotmail.com") != null && Contact(bob, "alice@hotmail.com").Status == ContactStatus.Online));

            // Block from the contact list, unblock from Privacy (allow all).
            Ui(() => main.RemoveBlockContact(Contact(alice, "bob@hotmail.com"), false));
            // A blocked contact's image key contains "block", and bob then sees alice as offline.
            Assert.True(Wait(() => Node(alice, "bob@hotmail.com").ImageKey.Contains("block")));
            Assert.True(Wait(() => Contact(bob, "alice@hotmail.com").Status == ContactStatus.Offline), "bob no longer sees alice");
            Ui(() =>
            {
                // FrmPrivacy gets alice through its private Ai field before OK is pressed with the
                // form's settings unchanged.
                using (FrmPrivacy privacy = new FrmPrivacy("MSN", main, null))
                {
                    typeof(FrmPrivacy).GetField("Ai", Any).SetValue(privacy, alice);
                    Call(privacy, "btOK_Click", null, EventArgs.Empty);
                }
            });
            Assert.True(Wait(() => Node(alice, "bob@hotmail.com").ImageKey == "msn_online"));
            Assert.True(Wait(() => Contact(bob, "alice@hotmail.com").Status == ContactStatus.Online), "bob sees alice again");

            // Mail count in the Mail menu.
            Assert.True(Wait(() => ((ToolStripItem[])Call(main, "MailMenuItem")).OfType<ToolStripMenuItem>()
                .SelectMany(m => m.DropDownItems.Cast<ToolStripItem>()).Any(i => i.Text == "alice@hotmail.com (2)")));
        }
    }
}
