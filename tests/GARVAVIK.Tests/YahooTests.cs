// Yahoo and Yahoo Japan jobs through ServiceYahoo, ServiceYahooJP and TabPageYahoo as FrmMain joins them, against the stand-in server started here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using GARVAVIK.Services;
using Microsoft.Win32;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    /// <summary>
    /// xUnit creates a new instance for each test, so every test gets its own server, folder and
    /// FrmMain from the constructor, and Dispose tears them down.
    /// </summary>
    public class YahooTests : IDisposable
    {
        /// <summary>
        /// Includes non-public and static members, so the private fields of Program and LibYahoo
        /// can be reached.
        /// </summary>
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        /// <summary>Text typed into the status message dialog before OK.</summary>
        static string statusText;

        readonly StandIn.Server server;
        readonly string dir;
        readonly FrmMain main;
        /// <summary>
        /// eve's password "wrong" does not match "elm" in the accounts file, so her sign-in is
        /// refused.
        /// </summary>
        readonly AccountInfo alice, bob, carol, dave, eve, hanako, taro;
        /// <summary>
        /// Collected at each sign-in so that Dispose can repoint every connection's sync object.
        /// </summary>
        readonly List<LibYahoo.YahooClient> clients = new List<LibYahoo.YahooClient>();

        public YahooTests()
        {
            // The status message gets its text and OK; add requests wait for the test; other boxes are closed.
            UiThread.Answer = f =>
            {
                if (f is FrmAvailableMessage)
                {
                    ((FrmAvailableMessage)f).txtAvaMess.Text = statusText;
                    // Setting DialogResult closes the modal status dialog with OK after its text
                    // is filled in.
                    f.DialogResult = DialogResult.OK;
                }
                // Returning true leaves a form open: add requests wait until Answer(asker, yes)
                // clicks one of their buttons.
                return f is FrmAvailableMessage || f is FrmAddRequest;
            };
            StartUi();
            dir = Path.Combine(Path.GetTempPath(), "yahootests" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, "accounts.txt");
            // The two mail lines for alice give the (2) count checked in
            // MailCountAvatarsAndRoomList, and the two room lines give that test's room names.
            File.WriteAllLines(file, new[] {
                "user yahoo alice apple", "user yahoo bob banana", "user yahoo carol cherry", "user yahoo dave date", "user yahoo eve elm",
                "contact yahoo alice Friends bob", "contact yahoo alice Friends carol", "contact yahoo bob Friends alice", "contact yahoo carol Friends alice",
                "profile yahoo dave First name: Dave", "profile yahoo dave Last name: Davis",
                "mail yahoo alice bob@example.com Lunch", "mail yahoo alice carol@example.com Tickets",
                "user yahoojp hanako sakura", "user yahoojp taro momiji", "contact yahoojp hanako Friends taro", "contact yahoojp taro Friends hanako",
                "room 1600004725 1600326587 Linux", "room 1600004725 1600326588 Programming" });
            // As used below, Ports[0] serves Yahoo, Ports[1] serves Yahoo Japan, and Ports[4]
            // serves the profile, room list and avatar pages.
            server = StandIn.Server.Start(file, 0, 0, 0, 0, 0);
            alice = new AccountInfo(Service.Yahoo, "alice", "apple", true, false, true);
            bob = new AccountInfo(Service.Yahoo, "bob", "banana", true, false, true);
            carol = new AccountInfo(Service.Yahoo, "carol", "cherry", true, false, true);
            dave = new AccountInfo(Service.Yahoo, "dave", "date", true, false, true);
            eve = new AccountInfo(Service.Yahoo, "eve", "wrong", true, false, true);
            hanako = new AccountInfo(Service.YahooJapan, "hanako", "sakura", true, false, true);
            taro = new AccountInfo(Service.YahooJapan, "taro", "momiji", true, false, true);
            main = Ui(() =>
            {
                // All setup runs on the pump thread, where FrmMain and its forms must be created.
                Prog.GetField("PathApp", Any).SetValue(null, dir);
                Registry.CurrentUser.CreateSubKey(@"Software\Skype\Phone").Close();   // no Skype notice at start
                Prog.GetField("configInfo", Any).SetValue(null, new ConfigInfo());
                using (FrmSettingPreference prefs = new FrmSettingPreference())
                    prefs.InitializeConfig();
                Config.Count = 1;
                // Both networks point at the local server, each on its own port.
                Config.PageYahoo.HostPage = Config.PageYahooJapan.HostPage = "127.0.0.1";
                Config.PageYahoo.PortPage = server.Ports[0].ToString();
                Config.PageYahooJapan.PortPage = server.Ports[1].ToString();
                System.Configuration.ApplicationSettingsBase settings = (System.Configuration.ApplicationSettingsBase)Prog.Assembly
                    .GetType("GARVAVIK.Properties.Settings").GetProperty("Default").GetValue(null);
                settings["YahooProfileHost"] = settings["YahooJapanProfileHost"] = settings["YahooRoomListHost"] = "127.0.0.1";
                settings["YahooProfilePort"] = settings["YahooRoomListPort"] = server.Ports[4];
                Account accounts = new Account();
                // All seven accounts go into Program.account, so that ConnectService and the
                // per-account Yahoo menus can find each one.
                foreach (AccountInfo ai in new[] { alice, bob, carol, dave, eve, hanako, taro })
                    accounts.Add(ai);
                Prog.GetField("account", Any).SetValue(null, accounts);
                Prog.GetField("contact", Any).SetValue(null, new ContactStore());
                System.Collections.Specialized.StringCollection groups = (System.Collections.Specialized.StringCollection)Prog.GetField("GroupList", Any).GetValue(null);
                // GroupList is a static field that is kept across tests, so "Others" is added only
                // when the list is empty.
                if (groups.Count == 0)
                    groups.Add("Others");
                FrmMain m = new FrmMain();
                // Unlike the Skype fixture, the main form is shown here.
                m.Show();
                return m;
            });
        }

        public void Dispose()
        {
            // The clients' last socket events go to the pump form, not to the main form disposed below.
            Ui(() => clients.ForEach(c => typeof(LibYahoo.YahooClient).GetField("_syncObject", Any).SetValue(c, Pump)));
            // Every account still connected is signed out before the forms are disposed; ToArray
            // copies OpenForms because disposing changes it.
            Ui(() =>
            {
                foreach (AccountInfo ai in new[] { alice, bob, carol, dave, eve, hanako, taro })
                    if (ai.ConnectionState != ConnectionState.Disconnected)
                        main.DisconnectService(ai);
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Pump).ToArray())
                    f.Dispose();
            });
            server.Stop();
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        static ConfigInfo Config { get { return (ConfigInfo)Prog.GetField("configInfo", Any).GetValue(null); } }
        static ContactStore Contacts { get { return (ContactStore)Prog.GetField("contact", Any).GetValue(null); } }

        /// <summary>
        /// Polls until the text of some closed box contains text. Tests clear Boxes first, so an
        /// older box cannot match.
        /// </summary>
        static bool Box(string text)
        {
            return Wait(() => { lock (Boxes) return Boxes.Any(b => b.Contains(text)); });
        }

        void SignIn(params AccountInfo[] ais)
        {
            foreach (AccountInfo ai in ais)
            {
                // The connection object is fetched through the chattingYahooAccount entry for the
                // user id, cast to the Yahoo or Yahoo Japan service type.
                Ui(() => main.ConnectService(ai));
                Ui(() => clients.Add(ai.Service == Service.Yahoo ? ((ServiceYahoo)main.chattingYahooAccount[ai.UserID]).YahooConnection
                    : ((ServiceYahooJP)main.chattingYahooAccount[ai.UserID]).YahooConnection));
                // Sign-in completes asynchronously, so each account is waited for before the next
                // one starts.
                Assert.True(Wait(() => ai.ConnectionState == ConnectionState.Connected), ai.UserID + " signs in");
            }
        }

        /// <summary>
        /// Checks Contains before using the indexer, and returns null for a contact that is not in
        /// the store.
        /// </summary>
        ContactInfo Contact(AccountInfo of, string id) { return Contacts.Contains(id, of) ? Contacts[id, of] : null; }

        TreeNode Node(AccountInfo of, string id) { return main.tvContacts.Nodes.Find(id + "@" + of.UserID + "." + of.Service, true).FirstOrDefault(); }

        /// <summary>"text/status" of the contact's node as the account sees it.</summary>
        string Seen(AccountInfo of, string id) { return Node(of, id) == null ? "" : Node(of, id).Text + "/" + Contact(of, id).Status; }

        /// <summary>Clicks an entry of the account's Yahoo menu (0 Sign in, 1 Sign out, 3/n Status entries).</summary>
        void YahooMenu(AccountInfo ai, params int[] path)
        {
            Ui(() =>
            {
                // One menu item per account, named by user id; each index in path then steps one
                // drop-down deeper. For example, (3, 10) opens Status and then Custom.
                ToolStripMenuItem item = ((ToolStripItem[])Call(main, "getMenuYahoo")).OfType<ToolStripMenuItem>().First(i => i.Name == ai.UserID);
                foreach (int i in path)
                    item = (ToolStripMenuItem)item.DropDownItems[i];
                item.PerformClick();
            });
        }

        /// <summary>
        /// The tab key is the account id followed by the contact id, for example "alice" + "bob" =
        /// "alicebob".
        /// </summary>
        TabPageYahoo Tab(AccountInfo of, string id) { return (TabPageYahoo)main.formConversation.tabConversation.Items[of.UserID + id]; }

        static string History(TabPageYahoo t) { return ((RichTextBox)Get(t.tabpageYahoo, "rtbHistory")).Text; }

        static void Send(TabPageYahoo t, string text)
        {
            t.tabpageYahoo.rtbInput.Text = text;
            // Calling the KeyDown handler with Enter takes the same path as the user pressing
            // Enter in the input box.
            t.rtbInput_KeyDown(t.tabpageYahoo.rtbInput, new KeyEventArgs(Keys.Enter));
        }

        /// <summary>Find / add contacts: the account looks the id up on the profile pages and adds the result.</summary>
        void FindAndAdd(AccountInfo ai, string id)
        {
            FrmFindAddContacts find = Ui(() =>
            {
                FrmFindAddContacts f = new FrmFindAddContacts();
                f.Show(main);
                ComboBox services = (ComboBox)Get(f, "icbServices");
                // Steps through the indexes until the combo box text equals the service name, such
                // as "Yahoo" or "YahooJapan".
                for (int i = 0; services.Text != ai.Service.ToString(); i++)
                    services.SelectedIndex = i;
                ((ComboBox)Get(f, "cbAccount")).SelectedItem = ai.UserID;
                ((TextBox)Get(f, "tbUserID")).Text = id;
                Call(f, "btSearch_Click", null, EventArgs.Empty);
                return f;
            });
            ListView result = (ListView)Get(find, "lvResult");
            // The profile lookup is asynchronous, so the test waits for a single row with the
            // searched id.
            Assert.True(Wait(() => result.Items.Count == 1 && result.Items[0].Text == id), "profile of " + id + " found");
            // Not waited for: the "added" box may still be open when the add request (same program) comes.
            Pump.BeginInvoke((Action)(() =>
            {
                result.Items[0].Selected = true;
                Call(find, "btAddFromList_Click", null, EventArgs.Empty);
                find.Close();
            }));
        }

        /// <summary>Answers the add request whose text names the asker.</summary>
        void Answer(string asker, bool yes)
        {
            // The request's message starts with the asker's id followed by a space, which tells
            // one asker's request apart from another's.
            Func<FrmAddRequest> request = () => Application.OpenForms.OfType<FrmAddRequest>()
                .FirstOrDefault(f => ((Label)Get(f, "lbMessage")).Text.StartsWith(asker + " "));
            Assert.True(Wait(() => request() != null), asker + " asks");
            Ui(() => Call(request(), yes ? "btYes_Click" : "btNo_Click", null, EventArgs.Empty));
        }

        [Fact]
        public void SignInListsContactsWithStatusAndSignOffEndsIt()
        {
            SignIn(alice);
            // bob is listed, but as Offline, until he signs in himself.
            Assert.True(Wait(() => Seen(alice, "bob") == "bob/Offline"), "bob listed offline");
            SignIn(bob);
            Assert.True(Wait(() => Seen(alice, "bob") == "bob/Online" && Node(alice, "bob").ImageKey == "Yahoo_online"));
            YahooMenu(alice, 1);
            // Signing out through the menu also removes alice's entry from chattingYahooAccount.
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingYahooAccount.ContainsKey("alice")));
            Assert.True(Wait(() => Contact(bob, "alice").Status == ContactStatus.Offline), "bob sees alice leave");

            SignIn(alice, hanako);
            Ui(() => Call(main, "miAllSignOff_Click", null, EventArgs.Empty));
            // Signing everyone off must empty the service table and bring the program's
            // connected-account count to 0.
            Assert.True(Wait(() => main.chattingYahooAccount.Count == 0 && Program_Connected() == 0));
        }

        /// <summary>
        /// Number of accounts that Program counts as connected.
        /// </summary>
        int Program_Connected() { return ((Account)Prog.GetField("account", Any).GetValue(null)).NumberAccountOnConnect; }

        [Fact]
        public void WrongPasswordShowsIncorrectScreenNameOrPassword()
        {
            // Clears earlier boxes, so the refusal text found must come from this attempt.
            lock (Boxes) Boxes.Clear();
            Ui(() => main.ConnectService(eve));
            Assert.True(Box("Incorrect screen name or password"));
            Assert.True(Wait(() => eve.ConnectionState == ConnectionState.Disconnected && !main.chattingYahooAccount.ContainsKey("eve")));
        }

        [Fact]
        public void ChatBothWaysWithTypingAndOfflineMessagesAtSignIn()
        {
            SignIn(alice, bob);
            Assert.True(Wait(() => Seen(alice, "bob") == "bob/Online"));
            Ui(() => Call(main, "Chat", Contact(alice, "bob")));   // what a double-click on bob does
            TabPageYahoo mine = Ui(() => Tab(alice, "bob"));
            Ui(() => Send(mine, "Hello Bob"));
            Assert.True(Wait(() => Tab(bob, "alice") != null && History(Tab(bob, "alice")).Contains("Hello Bob")), "bob's tab shows the text");
            TabPageYahoo theirs = Ui(() => Tab(bob, "alice"));
            // A key other than Enter sends only a typing notice, which appears on alice's status
            // label and is cleared once bob's text arrives.
            Ui(() => theirs.rtbInput_KeyDown(theirs.tabpageYahoo.rtbInput, new KeyEventArgs(Keys.H)));
            Assert.True(Wait(() => ((Label)Get(mine.tabpageYahoo, "lblStatus")).Text == "bob is typing a message..."), "typing notice");
            Ui(() => Send(theirs, "Hi Alice"));
            Assert.True(Wait(() => History(mine).Contains("Hi Alice") && ((Label)Get(mine.tabpageYahoo, "lblStatus")).Text == ""));

            // Carol is away: the two texts wait on the server and open her tab when she signs in.
            Ui(() => Call(main, "Chat", Contact(alice, "carol")));
            // carol is not signed in, so both texts are held by the server until she connects.
            Ui(() => { Send(Tab(alice, "carol"), "Are you there"); Send(Tab(alice, "carol"), "Call me"); });
            SignIn(carol);
            Assert.True(Wait(() => Tab(carol, "alice") != null && History(Tab(carol, "alice")).Contains("Call me")));
            string text = Ui(() => History(Tab(carol, "alice")));
            // The held texts must arrive in the order sent and be marked as offline messages.
            Assert.True(text.IndexOf("Are you there") < text.IndexOf("Call me") && text.Contains("Messages offline"), text);
        }

        [Fact]
        public void YahooJapanChatsAndSetsItsStatusInJapanese()
        {
            SignIn(hanako, taro);
            Assert.True(Wait(() => Seen(taro, "hanako") == "hanako/Online"));
            Ui(() => Call(main, "Chat", Contact(hanako, "taro")));
            Ui(() => Send(Tab(hanako, "taro"), "こんにちは"));
            Assert.True(Wait(() => Tab(taro, "hanako") != null && History(Tab(taro, "hanako")).Contains("こんにちは")), "cp932 text arrives");

            // The custom-status dialog is filled with this text by the Answer handler set in the
            // constructor.
            statusText = "昼ごはん中";
            YahooMenu(hanako, 3, 10);   // Status, Custom
            Assert.True(Wait(() => Seen(taro, "hanako").StartsWith("hanako (昼ごはん中)")), Ui(() => Seen(taro, "hanako")));
            YahooMenu(hanako, 3, 2);    // Be right back
            // Be Right Back shows on the other side as NotAvailable, with the label in the node
            // text.
            Assert.True(Wait(() => Seen(taro, "hanako") == "hanako (Be Right Back)/NotAvailable"), Ui(() => Seen(taro, "hanako")));
        }

        [Fact]
        public void MyStatusFromTheYahooMenuAndTheStatusButtonIsSeenByTheOtherSide()
        {
            SignIn(alice, bob);
            Assert.True(Wait(() => Seen(bob, "alice") == "alice/Online"));
            YahooMenu(alice, 3, 3);     // Busy
            // Busy is seen as DoNotDisturb and Stepped Out as Away, each with its label in
            // parentheses.
            Assert.True(Wait(() => Seen(bob, "alice") == "alice (Busy)/DoNotDisturb"), Ui(() => Seen(bob, "alice")));
            YahooMenu(alice, 3, 6);     // Stepped out
            Assert.True(Wait(() => Seen(bob, "alice") == "alice (Stepped Out)/Away"), Ui(() => Seen(bob, "alice")));
            // Invisible makes alice look offline to bob.
            Ui(() => Call(main, "miStatusInvisible_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => Seen(bob, "alice") == "alice/Offline"), Ui(() => Seen(bob, "alice")));
            statusText = "At lunch";
            Ui(() => Call(main, "miStatusAvailableWithMessenge_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => Seen(bob, "alice").StartsWith("alice (At lunch)/")), Ui(() => Seen(bob, "alice")));
            Ui(() => Call(main, "miStatusAvailable_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => Seen(bob, "alice").StartsWith("alice/") && Node(bob, "alice").ImageKey == "Yahoo_online"), Ui(() => Seen(bob, "alice")));
        }

        [Fact]
        public void FoundContactIsAddedWhenAcceptedAndRemovedWhenDenied()
        {
            SignIn(alice, bob, dave);
            FindAndAdd(alice, "dave");
            // While the request is pending, dave's entry has the nickname "waiting for
            // authentication".
            Assert.True(Wait(() => Contact(alice, "dave") != null && Contact(alice, "dave").NickName == "waiting for authentication"));
            // dave accepts alice's request; his own request back is answered two lines below.
            Answer("alice", true);
            Assert.True(Wait(() => Contact(alice, "dave").NickName == "Online" && Node(alice, "dave").ImageKey == "Yahoo_online"), "alice sees dave");
            Answer("dave", true);   // dave asks back when he accepts
            Assert.True(Wait(() => Node(dave, "alice") != null && Node(dave, "alice").ImageKey == "Yahoo_online"), "dave sees alice");

            lock (Boxes) Boxes.Clear();
            FindAndAdd(bob, "dave");
            Assert.True(Wait(() => Node(bob, "dave") != null));
            Answer("bob", false);
            // A refusal raises a box naming dave, and bob's pending entry for him is removed.
            Assert.True(Box("dave Denied request"));
            Assert.True(Wait(() => Node(bob, "dave") == null && Contact(bob, "dave") == null), "the denied contact leaves the list");
        }

        [Fact]
        public void BlockAndRemoveOnYahooAndYahooJapan()
        {
            SignIn(alice, bob, hanako, taro);
            Assert.True(Wait(() => Seen(bob, "alice") == "alice/Online" && Node(hanako, "taro") != null));
            // Passing false toggles the block: the first call hides alice from bob, and the second
            // shows her again.
            Ui(() => main.RemoveBlockContact(Contact(alice, "bob"), false));
            Assert.True(Wait(() => Seen(bob, "alice") == "alice/Offline"), "bob no longer sees alice");
            Ui(() => main.RemoveBlockContact(Contact(alice, "bob"), false));
            Assert.True(Wait(() => Seen(bob, "alice") == "alice/Online" && Node(alice, "bob").ImageKey == "Yahoo_online"), "unblocked");

            // Passing true removes the contact. Signing out and back in then shows that the
            // server's stored lists no longer contain carol or taro.
            Ui(() => { main.RemoveBlockContact(Contact(alice, "carol"), true); main.RemoveBlockContact(Contact(hanako, "taro"), true); });
            Ui(() => { main.DisconnectService(alice); main.DisconnectService(hanako); });
            SignIn(alice, hanako);
            Assert.True(Wait(() => Node(alice, "bob") != null));
            Assert.True(Ui(() => Contact(alice, "carol") == null && Contact(hanako, "taro") == null), "the server list lost them");
        }

        [Fact]
        public void MailCountAvatarsAndRoomList()
        {
            SignIn(alice);
            // The mail entry's count, (2), comes from the two mail lines for alice in the accounts
            // file.
            Assert.True(Wait(() => ((ToolStripItem[])Call(main, "MailMenuItem")).OfType<ToolStripMenuItem>()
                .SelectMany(m => m.DropDownItems.Cast<ToolStripItem>()).Any(i => i.Text == "alice@yahoo.com (2)")));

            SignIn(bob);
            string file = Path.Combine(dir, "Image", "YahooAvatar", "bob.png");
            // The avatar is saved under Image/YahooAvatar in the program folder once bob's profile
            // is fetched.
            Assert.True(Wait(() => File.Exists(file) && Contact(alice, "bob").Avatar.Tag as string != "0"), "bob's avatar fetched");
            byte[] png;
            using (System.Net.WebClient web = new System.Net.WebClient())
                png = web.DownloadData("http://127.0.0.1:" + server.Ports[4] + "/avatar/bob");
            Assert.Equal(png, File.ReadAllBytes(file));
            Assert.Equal(new System.Drawing.Bitmap(new MemoryStream(png)).GetPixel(1, 1), Ui(() => ((System.Drawing.Bitmap)Contact(alice, "bob").Avatar).GetPixel(1, 1)));
            Ui(() => Call(main, "Chat", Contact(alice, "bob")));
            // The chat tab's picture box must show the same Image object as the contact's avatar,
            // not a copy.
            Assert.Same(Ui(() => Contact(alice, "bob").Avatar), Ui(() => ((PictureBox)Get(Tab(alice, "bob").tabpageYahoo, "pbFriend")).Image));

            ServiceYahoo service = Ui(() => (ServiceYahoo)main.chattingYahooAccount["alice"]);
            // The room list loads asynchronously from the room-list page on Ports[4].
            Ui(() => service.YahooConnection_InitRoomList());
            LibYahoo.YRoomList rooms = (LibYahoo.YRoomList)Get(service, "yaRoomList");
            Assert.True(Wait(() => rooms.RoomListCount == 2));
            Assert.Equal(new[] { "Linux", "Programming" }, new[] { rooms[0].Name, rooms[1].Name });
        }
    }
}
