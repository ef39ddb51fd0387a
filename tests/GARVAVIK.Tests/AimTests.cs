using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AccCoreLib;
using GARVAVIK.Controls;
using GARVAVIK.Services;
using StandIn;
using Xunit;

namespace GARVAVIK.Tests
{
    // The AIM jobs of account alice in FrmMain (ConnectService, ServiceAIM, TabPageAIM, the menus), against the stand-in
    // server; the other side (bob, carol) is a plain line-protocol client. Dialogs FrmMain opens are answered by a timer.
    public class AimTests : IDisposable
    {
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        static FrmMain main;
        static readonly List<string> shown = new List<string>();
        static Func<Form, bool> answer;

        readonly string dir = Path.Combine(Path.GetTempPath(), "aimtests" + Guid.NewGuid().ToString("N"));
        readonly Server server;
        readonly List<Peer> peers = new List<Peer>();
        AccountInfo alice;

        static object Field(object o, string name) => o.GetType().GetField(name, Any).GetValue(o);
        static object Call(object o, string name, params object[] args) => o.GetType().GetMethod(name, Any).Invoke(o, args);
        static Account Accounts => (Account)Prog.GetField("account").GetValue(null);
        static ContactStore Contacts => (ContactStore)Prog.GetField("contact").GetValue(null);
        static ConfigInfo Config => (ConfigInfo)Prog.GetField("configInfo").GetValue(null);

        class Peer
        {
            public readonly LineClient Client = new LineClient();
            readonly List<string> lines = new List<string>();
            public Peer(int port, string id, string password)
            {
                Client.Received += (cmd, f) => { lock (lines) lines.Add(cmd + " " + string.Join(" ", f)); };
                Client.Connect("127.0.0.1", port);
                Assert.True(Client.SignIn("aim", id, password));
            }
            public bool Got(string start, string part = "") { lock (lines) return lines.Any(l => l.StartsWith(start) && l.Contains(part)); }
            public string Last(string start) { lock (lines) return lines.LastOrDefault(l => l.StartsWith(start)); }
        }

        public AimTests()
        {
            Directory.CreateDirectory(Path.Combine(dir, "language"));
            File.WriteAllText(Path.Combine(dir, "accounts.txt"), "user aim alice apass Alice\nuser aim bob bpass Bob\nuser aim carol cpass Carol\n" +
                "contact aim alice Buddies bob\ncontact aim bob Buddies alice\ncontact aim carol Friends alice\n");
            server = Server.Start(Path.Combine(dir, "accounts.txt"), 0, 0, 0, 0, 0);
            if (main == null)
                StartUi(dir);
            OnUi(() =>
            {
                Config.PageAIM.AuHost = "127.0.0.1";
                Config.PageAIM.AuPort = server.Ports[2].ToString();
                ((ToolStripMenuItem)Field(main, "miByService")).PerformClick();
            });
            lock (shown)
                shown.Clear();
        }

        public void Dispose()
        {
            answer = null;
            OnUi(() =>
            {
                if (alice != null && main.chattingAIMAccount.ContainsKey(alice.UserID))
                    main.DisconnectService(alice);
                if (alice != null)
                {
                    Accounts.Remove(alice);
                    foreach (ContactInfo ci in Contacts.Cast<ContactInfo>().Where(c => c.AccountInfo == alice).ToList())
                        Contacts.Remove(ci);
                }
                foreach (FarsiLibrary.Win.FATabStripItem item in main.formConversation.tabConversation.Items)
                    main.formConversation.tabConversation.Items.Remove(item);
                foreach (FarsiLibrary.Win.FATabStripItem item in main.formConversation.tabItemCollection.Items)
                    main.formConversation.tabItemCollection.Items.Remove(item);
            });
            foreach (Peer p in peers)
                p.Client.Close();
            server.Stop();
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        static void StartUi(string dir)
        {
            ManualResetEvent ready = new ManualResetEvent(false);
            Thread ui = new Thread(() =>
            {
                Prog.GetField("PathApp").SetValue(null, dir);
                Prog.GetField("configInfo").SetValue(null, new ConfigInfo());
                System.Collections.Specialized.StringCollection groups = (System.Collections.Specialized.StringCollection)Prog.GetField("GroupList").GetValue(null);
                if (!groups.Contains("Others"))
                    groups.Add("Others");
                System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 10 };
                timer.Tick += delegate { Answer(); };
                timer.Start();
                main = new FrmMain();
                IntPtr handle = main.Handle;
                main.formSettingPreference.InitializeConfig();
                ready.Set();
                Application.Run();
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.IsBackground = true;
            ui.Start();
            Assert.True(ready.WaitOne(60000));
        }

        // Message boxes are noted and closed; other dialogs go to the test's answer (only this class's UI thread's forms).
        static void Answer()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(x => x.Visible && !x.InvokeRequired).ToList())
            {
                if (answer != null && answer(f))
                    continue;
                if (f.GetType().Name == "MessageBoxForm")
                {
                    lock (shown)
                        shown.Add((string)f.GetType().GetField("msgbox_text", Any).GetValue(f));
                    f.Close();
                }
            }
        }

        static void OnUi(Action a) => main.Invoke(a);

        static T OnUi<T>(Func<T> f) => (T)main.Invoke(f);

        static void WaitFor(Func<bool> done, string what)
        {
            for (int i = 0; i < 200; i++, Thread.Sleep(50))
                if (OnUi(done))
                    return;
            Assert.True(false, "timed out waiting for " + what);
        }

        static void WaitFor(Peer p, string start, string part = "") =>
            Assert.True(SpinWait.SpinUntil(() => p.Got(start, part), 5000), "timed out waiting for " + start + " " + part);

        Peer SignInPeer(string id, string password)
        {
            Peer p = new Peer(server.Ports[2], id, password);
            peers.Add(p);
            return p;
        }

        static TreeNode Node(string name) => main.tvContacts.Nodes.Find(name, true).FirstOrDefault();

        static bool Shown(string text) { lock (shown) return shown.Contains(text); }

        static TabPageAIM Tab(string key) => main.formConversation.tabConversation.Items[key] as TabPageAIM;

        // The item of account alice in the AIM menu: [0] sign in, [1] sign out, [2] status: [0] available, [1] away, [3] invisible.
        static ToolStripMenuItem AimMenu()
        {
            ToolStripMenuItem[] items = (ToolStripMenuItem[])Call(main, "addMenuStatusAIM");
            new ContextMenuStrip().Items.AddRange(items);
            return items.First(i => i.Text == "alice");
        }

        static void AimStatus(int index) => OnUi(() => ((ToolStripMenuItem)AimMenu().DropDownItems[2]).DropDownItems[index].PerformClick());

        void SignIn(string password = "apass")
        {
            OnUi(() =>
            {
                alice = new AccountInfo(Service.AIM, "alice", password, true, false, false);
                Accounts.Add(alice);
                main.ConnectService(alice);
            });
        }

        Peer SignInWithBobOnline()
        {
            Peer bob = SignInPeer("bob", "bpass");
            SignIn();
            WaitFor(() => alice.ConnectionState == ConnectionState.Connected && Node("bob@alice.AIM")?.ImageKey == "AIM_online", "Bob online");
            return bob;
        }

        [Fact]
        public void SignIn_ShowsBuddyListWithPresence()
        {
            Peer bob = SignInWithBobOnline();
            OnUi(() =>
            {
                Assert.IsType<ServiceAIM>(main.chattingAIMAccount["alice"]);
                Assert.Equal(AIMAccountStatus.Available, ((ServiceAIM)main.chattingAIMAccount["alice"]).Status);
                Assert.Equal(ContactStatus.Online, Contacts["bob", alice].Status);
                Assert.Equal("bob", ((IAccUser)Contacts["bob", alice].Tag).Name);
            });
            bob.Client.SetStatus("away", "at lunch");
            WaitFor(() => Node("bob@alice.AIM").ImageKey == "AIM_busy" && Node("bob@alice.AIM").Text == "bob ( at lunch )", "Bob away with his message");
            bob.Client.SignOut();
            WaitFor(() => (Node("bob@alice.AIM")?.ImageKey ?? "AIM_offline") == "AIM_offline" && Contacts["bob", alice].Status == ContactStatus.Offline, "Bob offline");
        }

        [Fact]
        public void WrongPassword_ShowsErrorAndClosesService()
        {
            SignIn("wrong");
            WaitFor(() => Shown("Password invalid"), "the password message");
            WaitFor(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingAIMAccount.ContainsKey("alice"), "closed service");
        }

        [Fact]
        public void SignOff_OtherSideSeesOffline()
        {
            Peer bob = SignInWithBobOnline();
            OnUi(() => AimMenu().DropDownItems[1].PerformClick());
            WaitFor(bob, "PRESENCE alice offline");
            WaitFor(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingAIMAccount.ContainsKey("alice") && Node("bob@alice.AIM") == null, "signed off");
        }

        [Fact]
        public void Chat_BothWaysInTabPageAIM()
        {
            Peer bob = SignInWithBobOnline();
            bob.Client.Message("alice", "hello alice");
            WaitFor(() => Tab("alicebob") != null && main.formConversation.Visible && ((Control)Field(Tab("alicebob").tabPageAIM, "rtbHistory")).Text.Contains("hello alice"), "message in the tab");
            OnUi(() =>
            {
                Tab("alicebob").tabPageAIM.rtbInput.Text = "hi bob";
                Tab("alicebob").tabPageAIM.btSend.PerformClick();
            });
            WaitFor(bob, "MSG alice", "hi bob");
        }

        [Fact]
        public void Typing_NoticeShownAndSent()
        {
            Peer bob = SignInWithBobOnline();
            bob.Client.Message("alice", "hello");
            WaitFor(() => Tab("alicebob") != null, "the tab");
            bob.Client.Typing("alice", true);
            WaitFor(() => ((Label)Field(Tab("alicebob").tabPageAIM, "lblStatus")).Text.Contains("typing"), "typing notice");
            bob.Client.Typing("alice", false);
            WaitFor(() => ((Label)Field(Tab("alicebob").tabPageAIM, "lblStatus")).Text == "", "typing notice gone");
            OnUi(() => Call(Tab("alicebob").tabPageAIM.rtbInput, "OnKeyDown", new KeyEventArgs(Keys.A)));
            WaitFor(bob, "TYPING alice 1");
        }

        [Fact]
        public void Status_AimMenuAndStatusButton_SeenByOtherSide()
        {
            Peer bob = SignInWithBobOnline();
            AimStatus(1);
            WaitFor(bob, "PRESENCE alice away I'm away.");
            answer = f =>
            {
                if (!(f is FrmAvailableMessage))
                    return false;
                ((FrmAvailableMessage)f).txtAvaMess.Text = "at lunch";
                ((Button)Field(f, "btOKAvaMess")).PerformClick();
                return true;
            };
            OnUi(() => ((ToolStripMenuItem)Field(main, "miStatusAwayWithMessage")).PerformClick());
            WaitFor(bob, "PRESENCE alice away at lunch");
            AimStatus(3);
            WaitFor(bob, "PRESENCE alice offline");
            OnUi(() => Assert.Equal(AIMAccountStatus.Invisible, ((ServiceAIM)main.chattingAIMAccount["alice"]).Status));
            OnUi(() => ((ToolStripMenuItem)Field(main, "miStatusAvailable")).PerformClick());
            WaitFor(bob, "PRESENCE alice online");
        }

        static byte[] Png(int width, int height)
        {
            using (Bitmap b = new Bitmap(width, height))
            using (MemoryStream m = new MemoryStream())
            {
                b.Save(m, ImageFormat.Png);
                return m.ToArray();
            }
        }

        [Fact]
        public void BuddyIcon_OwnSeenByOtherSide_ContactsShown()
        {
            Peer bob = SignInWithBobOnline();
            string file = Path.Combine(dir, "me.png");
            File.WriteAllBytes(file, Png(40, 30));
            OnUi(() =>
            {
                Config.PathAvatar = file;
                main.SetAvartaForConversation(Image.FromFile(file));
            });
            WaitFor(bob, "AVATAR alice " + Convert.ToBase64String(File.ReadAllBytes(file)));
            bob.Client.SetAvatar(Png(20, 10));
            WaitFor(() => Contacts["bob", alice].Avatar?.Size == new Size(20, 10), "Bob's icon");
        }

        [Fact]
        public void AddAndRemove_KeptOnServer()
        {
            SignInWithBobOnline();
            Peer carol = SignInPeer("carol", "cpass");
            OnUi(() =>
            {
                FrmFindAddContacts find = new FrmFindAddContacts(main);
                find.Show(main);
                ComboBox services = (ComboBox)Field(find, "icbServices");
                services.SelectedIndex = services.FindStringExact("AIM");
                ((ComboBox)Field(find, "cbAccount")).SelectedIndex = 0;
                ((TextBox)Field(find, "tbScreenName")).Text = "carol";
                Call(find, "btAdd_Click", null, EventArgs.Empty);
                find.Close();
            });
            WaitFor(() => Node("carol@alice.AIM")?.ImageKey == "AIM_online" && Contacts["carol", alice].Tag is IAccUser, "Carol in the list, online");
            OnUi(() => Assert.Equal(ContactStatus.Online, Contacts["bob", alice].Status));
            answer = f =>
            {
                if (!(f is OMMessageBox))
                    return false;
                ((Button)Field(f, "btYes")).PerformClick();
                return true;
            };
            OnUi(() =>
            {
                main.tvContacts.SelectedNode = Node("carol@alice.AIM");
                ((ToolStripMenuItem)Field(main, "miRemove")).PerformClick();
            });
            WaitFor(() => Node("carol@alice.AIM") == null && !Contacts.Contains("carol", alice), "Carol removed");
            OnUi(() => AimMenu().DropDownItems[1].PerformClick());
            WaitFor(() => alice.ConnectionState == ConnectionState.Disconnected, "signed off");
            OnUi(() => AimMenu().DropDownItems[0].PerformClick());
            WaitFor(() => Node("bob@alice.AIM")?.ImageKey == "AIM_online", "signed in again");
            OnUi(() => Assert.Null(Node("carol@alice.AIM")));
        }

        [Fact]
        public void BlockAndPrivacyUnblock_SeenByOtherSide()
        {
            Peer bob = SignInWithBobOnline();
            WaitFor(bob, "PRESENCE alice online");
            OnUi(() =>
            {
                main.tvContacts.SelectedNode = Node("bob@alice.AIM");
                ((ToolStripMenuItem)Field(main, "miBock")).PerformClick();
            });
            WaitFor(bob, "PRESENCE alice offline");
            WaitFor(() => Node("bob@alice.AIM").ImageKey == "AIM_block" && (bool)((IAccUser)Contacts["bob", alice].Tag).get_Property(AccUserProp.ACCUSER_PROP_BLOCKED), "Bob blocked");
            answer = f =>
            {
                if (!(f is FrmPrivacy))
                    return false;
                ((Button)Field(f, "btOK")).PerformClick();
                f.Close();
                return true;
            };
            OnUi(() => Call(main, "miPrivacy_Click", null, EventArgs.Empty));
            WaitFor(() => Node("bob@alice.AIM").ImageKey == "AIM_online", "Bob unblocked");
            Assert.True(SpinWait.SpinUntil(() => bob.Last("PRESENCE alice").StartsWith("PRESENCE alice online"), 5000));
        }
    }
}
