using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using GARVAVIK.Controls;
using GARVAVIK.Services;
using optlynxntc.OscarLib;
using StandIn;
using Xunit;

namespace GARVAVIK.Tests
{
    // The ICQ jobs of account 111111 in FrmMain (ConnectService, ServiceICQ, TabPageICQ, the menus), against the stand-in
    // server; the other side (222222, 333333) is a plain line-protocol client. Dialogs FrmMain opens are answered by a timer.
    public class IcqTests : IDisposable, IClassFixture<IcqTests.Ui>
    {
        // FrmMain on its own STA thread for the class; at the end its forms are disposed and the thread ends.
        public class Ui : IDisposable
        {
            Thread thread;
            readonly string dir;

            public Ui()
            {
                dir = Path.Combine(Path.GetTempPath(), "icqtests" + Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(Path.Combine(dir, "language"));
                ManualResetEvent ready = new ManualResetEvent(false);
                thread = new Thread(() =>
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
                    timer.Dispose();
                });
                thread.SetApartmentState(ApartmentState.STA);
                thread.IsBackground = true;
                thread.Start();
                Assert.True(ready.WaitOne(60000));
                // Message box texts are noted at once, whoever closes the box (other test classes' threads close modal forms too).
                new Thread(() =>
                {
                    HashSet<Form> seen = new HashSet<Form>();
                    while (thread.IsAlive)
                    {
                        try
                        {
                            foreach (Form f in Application.OpenForms.Cast<Form>().Where(x => x.GetType().Name == "MessageBoxForm").ToList())
                                if (seen.Add(f))
                                    Note(f);
                        }
                        catch (InvalidOperationException) { }
                        Thread.Sleep(2);
                    }
                }) { IsBackground = true }.Start();
            }

            public void Dispose()
            {
                OnUi(() =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(x => !x.InvokeRequired).ToList())
                        f.Dispose();
                    main.Dispose();
                    Application.ExitThread();
                });
                thread.Join(10000);
                GC.Collect();
                GC.WaitForPendingFinalizers();
                Directory.Delete(dir, true);
            }
        }

        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        static FrmMain main;
        static readonly List<string> shown = new List<string>();
        static Func<Form, bool> answer;

        readonly Server server;
        readonly string dir;
        readonly List<Peer> peers = new List<Peer>();
        AccountInfo alice;

        static object Field(object o, string name) => o.GetType().GetField(name, Any).GetValue(o);
        static object Call(object o, string name, params object[] args) => o.GetType().GetMethod(name, Any).Invoke(o, args);
        static Account Accounts => (Account)Prog.GetField("account").GetValue(null);
        static ContactStore Contacts => (ContactStore)Prog.GetField("contact").GetValue(null);

        class Peer
        {
            public readonly LineClient Client = new LineClient();
            readonly List<string> lines = new List<string>();
            public Peer(int port, string id, string password)
            {
                Client.Received += (cmd, f) => { lock (lines) lines.Add(cmd + " " + string.Join(" ", f)); };
                Client.Connect("127.0.0.1", port);
                Assert.True(Client.SignIn("icq", id, password));
            }
            public bool Got(string line) { lock (lines) return lines.Any(l => l.StartsWith(line)); }
        }

        public IcqTests(Ui ui)
        {
            dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "icqtests" + Guid.NewGuid().ToString("N"))).FullName;
            File.WriteAllText(Path.Combine(dir, "accounts.txt"), "user icq 111111 apple Alice\nuser icq 222222 banana Bob\n" +
                "user icq 333333 cherry Carol\ncontact icq 111111 General 222222\ncontact icq 222222 General 111111\n");
            server = Server.Start(Path.Combine(dir, "accounts.txt"), 0, 0, 0, 0, 0);
            OnUi(() =>
            {
                PageICQ page = ((ConfigInfo)Prog.GetField("configInfo").GetValue(null)).PageICQ;
                page.AuHost = "127.0.0.1";
                page.AuPort = server.Ports[2].ToString();
                page.ProxyType = "No Proxy";
            });
            lock (shown)
                shown.Clear();
        }

        public void Dispose()
        {
            answer = null;
            OnUi(() =>
            {
                if (alice != null && main.chattingICQAccount.ContainsKey(alice.UserID))
                    main.DisconnectService(alice);
                if (alice != null)
                {
                    Accounts.Remove(alice);
                    foreach (ContactInfo ci in Contacts.Cast<ContactInfo>().Where(c => c.AccountInfo == alice).ToList())
                        Contacts.Remove(ci);
                }
                foreach (FarsiLibrary.Win.FATabStripItem item in main.formConversation.tabConversation.Items.ToList())
                {
                    main.formConversation.tabConversation.Items.Remove(item);
                    item.Dispose();
                }
                main.formConversation.tabItemCollection.Items.Clear();
                ((ToolStripMenuItem)Field(main, "miByService")).PerformClick();
            });
            foreach (Peer p in peers)
                p.Client.Close();
            server.Stop();
            Directory.Delete(dir, true);
        }

        // Message boxes of this UI thread are closed; other dialogs go to the test's answer.
        static void Answer()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(x => x.Visible && !x.InvokeRequired).ToList())
            {
                if (answer != null && answer(f))
                    continue;
                if (f.GetType().Name == "MessageBoxForm")
                {
                    Note(f);
                    f.Close();
                }
            }
        }

        static void Note(Form box)
        {
            lock (shown)
                shown.Add((string)box.GetType().GetField("msgbox_text", Any).GetValue(box));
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

        Peer SignInPeer(string id, string password)
        {
            Peer p = new Peer(server.Ports[2], id, password);
            peers.Add(p);
            return p;
        }

        static TreeNode Node(string name) => main.tvContacts.Nodes.Find(name, true).FirstOrDefault();

        void SignIn(string password = "apple")
        {
            OnUi(() =>
            {
                alice = new AccountInfo(Service.ICQ, "111111", password, true, false, false);
                Accounts.Add(alice);
                main.ConnectService(alice);
            });
        }

        void SignInWithBobOnline()
        {
            SignIn();
            WaitFor(() => alice.ConnectionState == ConnectionState.Connected && Node("222222@111111.ICQ")?.ImageKey == "ICQ_online", "Bob online");
        }

        // The item of account 111111 in the ICQ menu: [0] sign in, [1] sign out, [3] status: online, away, n/a, invisible.
        static ToolStripMenuItem IcqMenu()
        {
            ToolStripMenuItem[] items = (ToolStripMenuItem[])Call(main, "addMenuStatusICQ");
            new ContextMenuStrip().Items.AddRange(items);
            return items.First(i => i.Text == "111111");
        }

        static bool Shown(string text) { lock (shown) return shown.Contains(text); }

        static TabPageICQ Tab(string key) => main.formConversation.tabConversation.Items[key] as TabPageICQ;

        [Fact]
        public void SignIn_ShowsServerListAndContactsOnline()
        {
            SignInPeer("222222", "banana");
            SignInWithBobOnline();
            OnUi(() =>
            {
                Assert.IsType<ServiceICQ>(main.chattingICQAccount["111111"]);
                ContactInfo bob = Contacts["222222", alice];
                Assert.Equal(ContactStatus.Online, bob.Status);
                Assert.Equal("Bob", bob.ScreenName);
                Assert.IsType<SSIBuddy>(bob.Tag);
                Assert.Equal("Bob", Node("222222@111111.ICQ").Text);
            });
        }

        [Fact]
        public void WrongPassword_ShowsLoginFailedMessageAndClosesService()
        {
            SignIn("wrong");
            WaitFor(() => Shown("Incorrect screen name or password"), "the LoginFailed message");
            WaitFor(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingICQAccount.ContainsKey("111111"), "closed service");
        }

        [Fact]
        public void SignOff_OtherSideSeesOffline()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 online"), 5000));
            OnUi(() => main.DisconnectService(alice));
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 offline"), 5000));
            WaitFor(() => alice.ConnectionState == ConnectionState.Disconnected && Node("222222@111111.ICQ") == null, "signed off");
        }

        [Fact]
        public void Chat_BothWaysInTabPageICQ()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            bob.Client.Message("111111", "hello alice");
            WaitFor(() => Tab("111111222222") != null && ((Control)Field(Tab("111111222222").tabPageICQ, "rtbHistory")).Text.Contains("hello alice"), "message in the tab");
            OnUi(() =>
            {
                Tab("111111222222").tabPageICQ.rtbInput.Text = "hi bob";
                Tab("111111222222").tabPageICQ.btSend.PerformClick();
            });
            Assert.True(SpinWait.SpinUntil(() => bob.Got("MSG 111111 hi bob"), 5000));
        }

        [Fact]
        public void Typing_NoticeShownAndSent()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            bob.Client.Message("111111", "hello");
            WaitFor(() => Tab("111111222222") != null, "the tab");
            bob.Client.Typing("111111", true);
            WaitFor(() => ((Label)Field(Tab("111111222222").tabPageICQ, "lblStatus")).Text.Contains("typing"), "typing notice");
            OnUi(() => Call(Tab("111111222222").tabPageICQ.rtbInput, "OnKeyDown", new KeyEventArgs(Keys.A)));
            Assert.True(SpinWait.SpinUntil(() => bob.Got("TYPING 111111 1"), 5000));
        }

        [Fact]
        public void Status_IcqMenuAndStatusButton_SeenByOtherSide()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            OnUi(() => ((ToolStripMenuItem)IcqMenu().DropDownItems[3]).DropDownItems[1].PerformClick());
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 away"), 5000));
            answer = f =>
            {
                if (!(f is FrmAvailableMessage))
                    return false;
                ((FrmAvailableMessage)f).txtAvaMess.Text = "at lunch";
                ((Button)Field(f, "btOKAvaMess")).PerformClick();
                return true;
            };
            OnUi(() => ((ToolStripMenuItem)Field(main, "miStatusAwayWithMessage")).PerformClick());
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 away at lunch"), 5000));
            OnUi(() => ((ToolStripMenuItem)IcqMenu().DropDownItems[3]).DropDownItems[3].PerformClick());
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 offline"), 5000));
        }

        void AddCarol()
        {
            OnUi(() =>
            {
                FrmFindAddContacts find = new FrmFindAddContacts(main);
                find.Show(main);
                ComboBox services = (ComboBox)Field(find, "icbServices");
                services.SelectedIndex = services.FindStringExact("ICQ");
                ((ComboBox)Field(find, "cbAccount")).SelectedIndex = 0;
                ((TextBox)Field(find, "tbICQNumber")).Text = "333333";
                Call(find, "btAdd_Click", null, EventArgs.Empty);
                find.Close();
            });
        }

        [Fact]
        public void AddContact_OtherSideAsked_GrantComesBack()
        {
            SignIn();
            WaitFor(() => alice.ConnectionState == ConnectionState.Connected, "signed in");
            Peer carol = SignInPeer("333333", "cherry");
            AddCarol();
            Assert.True(SpinWait.SpinUntil(() => carol.Got("ADDREQ 111111"), 5000));
            carol.Client.Answer("111111", true, null);
            WaitFor(() => Shown("333333 Granted request"), "the granted message");
            OnUi(() =>
            {
                Assert.False(((SSIBuddy)Contacts["333333", alice].Tag).AwaitingAuthorization);
                Assert.NotNull(Node("333333@111111.ICQ"));
            });
        }

        [Fact]
        public void AddContact_Denied_LeavesListSortedByName()
        {
            SignIn();
            WaitFor(() => alice.ConnectionState == ConnectionState.Connected, "signed in");
            OnUi(() => ((ToolStripMenuItem)Field(main, "miByName")).PerformClick());
            Peer carol = SignInPeer("333333", "cherry");
            AddCarol();
            Assert.True(SpinWait.SpinUntil(() => carol.Got("ADDREQ 111111"), 5000));
            WaitFor(() => Node("333333@111111.ICQ") != null, "Carol in the list");
            carol.Client.Answer("111111", false, "no");
            WaitFor(() => Node("333333@111111.ICQ") == null && !Contacts.Contains("333333", alice), "Carol gone");
        }

        [Fact]
        public void AuthorizationRequest_Granted_OtherSideAccepted()
        {
            SignIn();
            WaitFor(() => alice.ConnectionState == ConnectionState.Connected, "signed in");
            Peer carol = SignInPeer("333333", "cherry");
            answer = f =>
            {
                if (!(f is FrmAddRequest))
                    return false;
                ((Button)Field(f, "btYes")).PerformClick();
                return true;
            };
            carol.Client.Add("111111", "General", "please");
            Assert.True(SpinWait.SpinUntil(() => carol.Got("ACCEPTED 111111"), 5000));
        }

        void SignOutAndIn()
        {
            OnUi(() => IcqMenu().DropDownItems[1].PerformClick());
            WaitFor(() => alice.ConnectionState == ConnectionState.Disconnected, "signed off");
            OnUi(() => IcqMenu().DropDownItems[0].PerformClick());
            WaitFor(() => alice.ConnectionState == ConnectionState.Connected, "signed in");
        }

        [Fact]
        public void Rename_KeptOnServer()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            answer = f =>
            {
                if (!(f is FrmRenameContact))
                    return false;
                ((FrmRenameContact)f).tbDisplayName.Text = "Bobby";
                ((Button)Field(f, "btOK")).PerformClick();
                return true;
            };
            OnUi(() =>
            {
                main.tvContacts.SelectedNode = Node("222222@111111.ICQ");
                ((ToolStripMenuItem)Field(main, "miRename")).PerformClick();
            });
            WaitFor(() => Node("222222@111111.ICQ").Text == "Bobby", "new name in the list");
            SignOutAndIn();
            WaitFor(() => Node("222222@111111.ICQ")?.Text == "Bobby", "new name after signing in again");
        }

        [Fact]
        public void Remove_GoneFromServerList()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            answer = f =>
            {
                if (!(f is OMMessageBox))
                    return false;
                ((Button)Field(f, "btYes")).PerformClick();
                return true;
            };
            OnUi(() =>
            {
                main.tvContacts.SelectedNode = Node("222222@111111.ICQ");
                ((ToolStripMenuItem)Field(main, "miRemove")).PerformClick();
            });
            WaitFor(() => Node("222222@111111.ICQ") == null && !Contacts.Contains("222222", alice), "Bob removed");
            SignOutAndIn();
            bob.Client.Message("111111", "still there?");
            WaitFor(() => Tab("111111222222") != null, "Bob's message after signing in again");
            OnUi(() => Assert.Null(Node("222222@111111.ICQ")));
        }
    }
}
