// Google Talk jobs and the Gmail count through ServiceGTalk and TabPageGTalk as FrmMain joins them, against the stand-in server started here.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using GARVAVIK.BaseModule;
using XMPP.protocol.client;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    /// <summary>
    /// Builds Program's static state by hand before creating FrmMain: PathApp, a fresh ConfigInfo,
    /// an Account holding alice, bob and carol, and an empty ContactStore. All three accounts are
    /// therefore local and sign in through FrmMain itself.
    /// </summary>
    public class GTalkTests : IDisposable
    {
        /// <summary>
        /// Lets GetField find Program's fields whether public or not, static or instance.
        /// </summary>
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");

        readonly StandIn.Server server;
        readonly string dir;
        readonly FrmMain main;
        readonly AccountInfo alice, bob, carol;

        public GTalkTests()
        {
            StartUi();
            dir = Path.Combine(Path.GetTempPath(), "gtalktests" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // The current directory is process-wide. The chat test reads its logs under
            // Messages/GTalk through relative paths from here.
            Environment.CurrentDirectory = dir;   // where the chat logs are written
            // bob.png is solid blue and alice.png solid red, so the avatar test can tell the
            // pictures apart by one pixel.
            Picture(Color.Blue).Save(Path.Combine(dir, "bob.png"), ImageFormat.Png);
            Picture(Color.Red).Save(Path.Combine(dir, "alice.png"), ImageFormat.Png);
            string file = Path.Combine(dir, "accounts.txt");
            // The avatar line gives bob a server-side picture, and the two mail lines give alice
            // the count of 2 that the Gmail test expects.
            File.WriteAllLines(file, new[] {
                "user gtalk alice@gmail.com apple Alice", "user gtalk bob@gmail.com banana Bob", "user gtalk carol@gmail.com cherry Carol",
                "contact gtalk alice@gmail.com Friends bob@gmail.com", "contact gtalk bob@gmail.com Friends alice@gmail.com",
                "avatar gtalk bob@gmail.com bob.png",
                "mail gtalk alice@gmail.com bob@gmail.com Notes", "mail gtalk alice@gmail.com dave@example.com Tickets" });
            server = StandIn.Server.Start(file, 0, 0, 0, 0, 0);
            // The server, port and Gmail feed address come from Settings.Default, reached by
            // reflection and overwritten for this run. Ports[4] serves the Atom feed over HTTP.
            ApplicationSettingsBase settings = (ApplicationSettingsBase)typeof(FrmMain).Assembly.GetType("GARVAVIK.Properties.Settings")
                .GetProperty("Default").GetValue(null, null);
            settings["GTalkServer"] = "127.0.0.1";
            settings["GTalkPort"] = server.Ports[2];
            settings["GmailFeed"] = "http://127.0.0.1:" + server.Ports[4] + "/mail/feed/atom";
            alice = new AccountInfo(Service.GTalk, "alice", "apple", true, false, true);
            bob = new AccountInfo(Service.GTalk, "bob", "banana", true, false, true);
            carol = new AccountInfo(Service.GTalk, "carol", "cherry", true, false, true);
            main = Ui(() =>
            {
                // PathApp and a fresh ConfigInfo are set first, then InitializeConfig runs with
                // them in place.
                Prog.GetField("PathApp", Any).SetValue(null, dir);
                Prog.GetField("configInfo", Any).SetValue(null, new ConfigInfo());
                using (FrmSettingPreference prefs = new FrmSettingPreference())
                    prefs.InitializeConfig();
                // Alice's own picture is the red one. AlertMess makes a new-mail count raise the
                // TaskbarNotifier the Gmail test looks for.
                Config.PathAvatar = Path.Combine(dir, "alice.png");
                Config.AlertReceiveEmail.AlertMess = true;
                Account accounts = new Account();
                accounts.Add(alice);
                accounts.Add(bob);
                accounts.Add(carol);
                Prog.GetField("account", Any).SetValue(null, accounts);
                Prog.GetField("contact", Any).SetValue(null, new ContactStore());
                FrmMain m = new FrmMain();
                m.CreateControl();
                return m;
            });
        }

        public void Dispose()
        {
            Ui(() =>
            {
                // Any account not in the Disconnected state is signed out, including one that is
                // still connecting.
                foreach (AccountInfo ai in new[] { alice, bob, carol })
                    if (ai.ConnectionState != ConnectionState.Disconnected)
                        main.DisconnectService(ai);
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Pump).ToArray())
                    f.Dispose();
            });
            server.Stop();
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        /// <summary>
        /// Returns an 8x8 bitmap cleared to one colour. The caller saves it to disk.
        /// </summary>
        static Bitmap Picture(Color c)
        {
            Bitmap b = new Bitmap(8, 8);
            using (Graphics g = Graphics.FromImage(b))
                g.Clear(c);
            return b;
        }

        static ConfigInfo Config { get { return (ConfigInfo)Prog.GetField("configInfo", Any).GetValue(null); } }
        static ContactStore Contacts { get { return (ContactStore)Prog.GetField("contact", Any).GetValue(null); } }

        ServiceGTalk SignIn(AccountInfo ai)
        {
            Ui(() => main.ConnectService(ai));
            // Waits for Connected before reading the service from chattingGTalkAccount, which is
            // keyed by UserID. The failure message names the account.
            Assert.True(Wait(() => ai.ConnectionState == ConnectionState.Connected), ai.UserID + " signs in");
            return Ui(() => (ServiceGTalk)main.chattingGTalkAccount[ai.UserID]);
        }

        /// <summary>
        /// Gives null instead of using the indexer when the contact is not stored.
        /// </summary>
        ContactInfo Contact(AccountInfo of, string id) { return Contacts.Contains(id, of) ? Contacts[id, of] : null; }

        TreeNode Node(AccountInfo of, string id) { return main.tvContacts.Nodes.Find(id + "@" + of.UserID + ".GTalk", true).FirstOrDefault(); }

        /// <summary>
        /// Online needs the stored contact to show Online and its tree node to exist.
        /// </summary>
        bool Online(AccountInfo of, string id)
        {
            return Contact(of, id) != null && Contact(of, id).Status == ContactStatus.Online && Node(of, id) != null;
        }

        /// <summary>
        /// Reads pixel (1,1), which on a solid picture is the fill colour. Color.Empty, returned
        /// for no avatar, has ARGB 0 and so matches neither Blue nor Red.
        /// </summary>
        static Color Pixel(Image image) { return image == null ? Color.Empty : ((Bitmap)image).GetPixel(1, 1); }

        [Fact]
        public void SignInListsRosterWithPresenceAndSignOffShowsOffline()
        {
            SignIn(alice);
            Assert.True(Wait(() => Contact(alice, "bob") != null), "bob listed");
            // Before bob signs in, alice's roster already lists him as offline with the nickname
            // Bob.
            Assert.Equal(ContactStatus.Offline, Ui(() => Contact(alice, "bob").Status));
            Assert.Equal("Bob", Ui(() => Contact(alice, "bob").NickName));
            SignIn(bob);
            Assert.True(Wait(() => Online(alice, "bob") && Node(alice, "bob").ImageKey == "GTalk_online"), "alice sees bob come online");
            Assert.True(Wait(() => Online(bob, "alice")), "bob sees alice online");

            // Signing bob out turns him offline at alice and removes bob's entry from
            // chattingGTalkAccount.
            Ui(() => main.DisconnectService(bob));
            Assert.True(Wait(() => Contact(alice, "bob").Status == ContactStatus.Offline), "alice sees bob leave");
            Assert.False(Ui(() => main.chattingGTalkAccount.ContainsKey("bob")));
        }

        [Fact]
        public void WrongPasswordShowsItsMessageAndLeavesTheAccountSignedOff()
        {
            // Clears older texts first. The message must both contain the error and name the
            // account in quotes, as "carol".
            lock (Boxes) Boxes.Clear();
            carol.Password = "wrong";
            Ui(() => main.ConnectService(carol));
            Assert.True(Wait(() => { lock (Boxes) return Boxes.Any(b => b.Contains("Wrong user or password") && b.Contains("\"carol\"")); }));
            Assert.True(Wait(() => carol.ConnectionState == ConnectionState.Disconnected && !main.chattingGTalkAccount.ContainsKey("carol")));
        }

        [Fact]
        public void ChatBothWaysFromTheContactList()
        {
            SignIn(alice);
            SignIn(bob);
            Assert.True(Wait(() => Online(alice, "bob") && Online(bob, "alice")));
            FrmConversation conv = main.formConversation;
            Ui(() => Call(main, "Chat", Contact(alice, "bob")));
            TabPageGTalk mine = Ui(() => (TabPageGTalk)conv.tabConversation.Items["alice@gmail.combob@gmail.com"]);
            Ui(() => { mine.tabPageGTalk.rtbInput.Text = "Hello Bob"; Call(mine, "sendMessage"); });
            // bob's tab is looked up again on each call, since it appears only when the message
            // arrives. Both accounts share the one formConversation.
            Func<TabPageGTalk> theirs = () => (TabPageGTalk)conv.tabConversation.Items["bob@gmail.comalice@gmail.com"];
            Func<TabPageGTalk, string> history = t => ((RichTextBox)Get(t.tabPageGTalk, "rtbHistory")).Text;
            Assert.True(Wait(() => conv.tabConversation.Items.ContainsKey("bob@gmail.comalice@gmail.com") && history(theirs()).Contains("Hello Bob")));

            Ui(() => { theirs().tabPageGTalk.rtbInput.Text = "Hi"; Call(theirs(), "sendMessage"); });
            Assert.True(Wait(() => history(mine).Contains("Hi")));
            // alice's history holds her own sent line as well as bob's reply.
            Assert.Contains("Hello Bob", Ui(() => history(mine)));
            // Both sides log the chat where View log reads it.
            foreach (string log in new[] { Path.Combine("Messages", "GTalk", "alice", "bob"), Path.Combine("Messages", "GTalk", "bob", "alice") })
                Assert.Contains("Hello Bob", File.ReadAllText(Directory.GetFiles(log).Single()));
        }

        [Fact]
        public void StatusWithMessageFromTheMenuAndGlobalStatusIsSeenByTheOtherSide()
        {
            ServiceGTalk a = SignIn(alice);
            SignIn(bob);
            Assert.True(Wait(() => Online(bob, "alice")));
            // dnd shows at bob as the image key gtalk_busy, with the nickname and message: Alice
            // (In a meeting).
            Ui(() => a.SetStatus(ShowType.dnd, "In a meeting"));   // GTalk menu: busy with custom message
            Assert.True(Wait(() => Node(bob, "alice").Text == "Alice (In a meeting)" && Node(bob, "alice").ImageKey == "gtalk_busy"));
            // The global available message reaches the GTalk account too: bob sees GTalk_online
            // with Back soon, and the connection keeps Back soon as its Status.
            Ui(() => Call(main, "setAvailableMess", "Back soon"));   // global status: available with message
            Assert.True(Wait(() => Node(bob, "alice").Text == "Alice (Back soon)" && Node(bob, "alice").ImageKey == "GTalk_online"));
            Assert.Equal("Back soon", Ui(() => a.GtalkConnection.Status));
        }

        [Fact]
        public void ContactsAvatarsComeFromTheirVcardAndTheOwnAvatarIsSent()
        {
            SignIn(alice);
            // alice signed in before this was set, so she still sends her picture.
            Ui(() => Config.PageAccount.NotIcon = true);   // bob sends no picture of his own
            SignIn(bob);
            // Blue can only come from the server's avatar record for bob. Red is alice.png, which
            // alice sent herself.
            Assert.True(Wait(() => Pixel(Contact(alice, "bob").Avatar).ToArgb() == Color.Blue.ToArgb()), "bob's picture at alice");
            Assert.True(Wait(() => Pixel(Contact(bob, "alice").Avatar).ToArgb() == Color.Red.ToArgb()), "alice's own picture sent");
        }

        [Fact]
        public void AddContactAsksTheOtherSideAndRemoveDropsIt()
        {
            SignIn(alice);
            SignIn(carol);
            // AddContact only asks carol. alice stores no carol contact until the request is
            // answered.
            Ui(() => ((ServiceGTalk)main.chattingGTalkAccount["alice"]).AddContact("carol"));   // FrmFindAddContacts' GTalk Add
            Func<FrmAddRequest> request = () => Application.OpenForms.OfType<FrmAddRequest>().FirstOrDefault();
            Assert.True(Wait(() => request() != null), "carol is asked");
            Assert.Null(Ui(() => Contact(alice, "carol")));
            // Yes on carol's FrmAddRequest must make each list the other online and close the
            // dialog.
            Ui(() => ((Button)Get(request(), "btYes")).PerformClick());
            Assert.True(Wait(() => Online(alice, "carol") && Online(carol, "alice")), "both list each other");
            Assert.Null(Ui(() => request()));

            // The tree node goes at once, checked without waiting.
            Ui(() => main.RemoveBlockContact(Contact(alice, "carol"), true));
            Assert.Null(Ui(() => Node(alice, "carol")));
            // The server's list of alice no longer holds carol.
            List<string> listed = new List<string>();
            // A separate line client signs in as alice and gathers CONTACT records until LISTEND,
            // or for at most 5000 ms. The lock guards listed against the Received callback.
            ManualResetEvent ended = new ManualResetEvent(false);
            StandIn.LineClient check = new StandIn.LineClient();
            check.Received += (cmd, f) => { if (cmd == "CONTACT") lock (listed) listed.Add(f[0]); if (cmd == "LISTEND") ended.Set(); };
            check.Connect("127.0.0.1", server.Ports[2]);
            Assert.True(check.SignIn("gtalk", "alice@gmail.com", "apple") && ended.WaitOne(5000));
            check.Close();
            // Only bob, from the accounts file, must remain.
            lock (listed) Assert.Equal(new[] { "bob@gmail.com" }, listed);
        }

        [Fact]
        public void GmailCountShowsInTheMailMenuAndAlert()
        {
            ServiceGTalk a = SignIn(alice);
            // newMail must reach 2, one for each mail line for alice in the accounts file.
            Assert.True(Wait(() => a.newMail == 2));
            ToolStripItem[] menu = Ui(() => (ToolStripItem[])Call(main, "MailMenuItem"));
            Assert.Contains(menu.OfType<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.Cast<ToolStripItem>()), i => i.Text == "alice@gmail.com (2)");
            // With AlertMess set in the constructor, a TaskbarNotifier must show the count in its
            // ContentText.
            Assert.True(Wait(() => Application.OpenForms.OfType<TaskbarNotifier>().Any(t => t.ContentText == "You have 2 unread mails.")));
        }
    }
}
