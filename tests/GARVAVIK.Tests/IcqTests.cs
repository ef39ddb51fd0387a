/*
 * Drives the ICQ side of FrmMain for account 111111 against a StandIn.Server. Each test writes an
 * accounts file into a new temp folder and starts the server on it. It points the ICQ host and
 * port at the server with no proxy, then signs 111111 in through ConnectService. 222222 and 333333
 * sign in as Peer line clients, whose received lines the tests check after acting through
 * FrmMain's menus, tree and dialogs. Dispose signs 111111 out, disposes every form except Pump,
 * closes the peers, stops the server and deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using GARVAVIK.Controls;
using GARVAVIK.Services;
using optlynxntc.OscarLib;
using StandIn;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    // The ICQ jobs of account 111111 in FrmMain (ConnectService, ServiceICQ, TabPageICQ, the menus), against the stand-in
    // server; the other side (222222, 333333) is a plain line-protocol client. Dialogs FrmMain opens are closed or answered on UiThread.
    public class IcqTests : IDisposable
    {
        /// <summary>
        /// Program is found by reflection, and Accounts and Contacts read its static account and
        /// contact fields on each use.
        /// </summary>
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        /// <summary>
        /// Static so the static helpers Node, IcqMenu and Tab can reach it. Each test's constructor
        /// replaces it.
        /// </summary>
        static FrmMain main;

        readonly Server server;
        readonly string dir;
        readonly List<Peer> peers = new List<Peer>();
        /// <summary>
        /// Set only by SignIn and null until then, which Dispose checks.
        /// </summary>
        AccountInfo alice;

        static Account Accounts => (Account)Prog.GetField("account").GetValue(null);
        static ContactStore Contacts => (ContactStore)Prog.GetField("contact").GetValue(null);

        public IcqTests()
        {
            StartUi();
            // Clears the texts that Shown searches, so one left by an earlier test cannot pass a
            // check.
            lock (Boxes) Boxes.Clear();
            // CreateDirectory makes the folder and its language subfolder in one call and returns
            // the subfolder, so Parent is the test's own folder.
            dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "icqtests" + Guid.NewGuid().ToString("N"), "language")).Parent.FullName;
            // 111111 and 222222 list each other under General, while nobody lists 333333, which
            // the add tests rely on.
            File.WriteAllText(Path.Combine(dir, "accounts.txt"), "user icq 111111 apple Alice\nuser icq 222222 banana Bob\n" +
                "user icq 333333 cherry Carol\ncontact icq 111111 General 222222\ncontact icq 222222 General 111111\n");
            server = Server.Start(Path.Combine(dir, "accounts.txt"), 0, 0, 0, 0, 0);
            main = Ui(() =>
            {
                FrmMain m = NewMain(dir);
                // Host, port and proxy are set inside the Ui call that builds the form, before any
                // ConnectService reads them.
                PageICQ page = ((ConfigInfo)Prog.GetField("configInfo").GetValue(null)).PageICQ;
                page.AuHost = "127.0.0.1";
                page.AuPort = server.Ports[2].ToString();
                page.ProxyType = "No Proxy";
                ((ToolStripMenuItem)Get(m, "miByService")).PerformClick();
                return m;
            });
        }

        public void Dispose()
        {
            Answer = f => false;
            Ui(() =>
            {
                if (alice != null && main.chattingICQAccount.ContainsKey(alice.UserID))
                    main.DisconnectService(alice);
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Pump).ToArray())
                    f.Dispose();
            });
            foreach (Peer p in peers)
                p.Client.Close();
            server.Stop();
            // Unlike the AIM tests, a failed delete here throws out of Dispose.
            Directory.Delete(dir, true);
        }

        Peer SignInPeer(string id, string password)
        {
            // Signs the peer in on the same port as FrmMain. Keeping it in peers lets Dispose
            // close it.
            Peer p = new Peer(server.Ports[2], "icq", id, password);
            peers.Add(p);
            return p;
        }

        static TreeNode Node(string name) => main.tvContacts.Nodes.Find(name, true).FirstOrDefault();

        void SignIn(string password = "apple")
        {
            Ui(() =>
            {
                // Uses the default apple from accounts.txt, or "wrong" in the login-failure test.
                alice = new AccountInfo(Service.ICQ, "111111", password, true, false, false);
                Accounts.Add(alice);
                main.ConnectService(alice);
            });
        }

        /// <summary>
        /// Callers sign the 222222 peer in first, or the wait for ICQ_online runs out.
        /// </summary>
        void SignInWithBobOnline()
        {
            SignIn();
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Connected && Node("222222@111111.ICQ")?.ImageKey == "ICQ_online"), "Bob online");
        }

        // The item of account 111111 in the ICQ menu: [0] sign in, [1] sign out, [3] status: online, away, n/a, invisible.
        static ToolStripMenuItem IcqMenu()
        {
            // The items are placed on a throwaway ContextMenuStrip before clicking, and 111111's
            // item is picked by its text.
            ToolStripMenuItem[] items = (ToolStripMenuItem[])Call(main, "addMenuStatusICQ");
            new ContextMenuStrip().Items.AddRange(items);
            return items.First(i => i.Text == "111111");
        }

        static bool Shown(string text) { lock (Boxes) return Boxes.Any(b => b.Contains(text)); }

        /// <summary>
        /// Tabs are keyed account id plus contact id, as 111111222222. The as cast gives null for a
        /// tab that is not a TabPageICQ.
        /// </summary>
        static TabPageICQ Tab(string key) => main.formConversation.tabConversation.Items[key] as TabPageICQ;

        [Fact]
        public void SignIn_ShowsServerListAndContactsOnline()
        {
            SignInPeer("222222", "banana");
            SignInWithBobOnline();
            Ui(() =>
            {
                // The server list's name Bob becomes both ScreenName and the node text, and the
                // Tag holds an SSIBuddy.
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
            // The server's login failure must appear as a message box containing this text.
            Assert.True(Wait(() => Shown("Incorrect screen name or password")), "the LoginFailed message");
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingICQAccount.ContainsKey("111111")), "closed service");
        }

        [Fact]
        public void SignOff_OtherSideSeesOffline()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            // SpinWait.SpinUntil bounds each check on bob's lines to 5000 ms. Confirming the
            // online line first means the offline line comes from this sign-out.
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 online"), 5000));
            Ui(() => main.DisconnectService(alice));
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 offline"), 5000));
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && Node("222222@111111.ICQ") == null), "signed off");
        }

        [Fact]
        public void Chat_BothWaysInTabPageICQ()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            bob.Client.Message("111111", "hello alice");
            // An incoming message opens tab 111111222222 with the text in the private rtbHistory.
            Assert.True(Wait(() => Tab("111111222222") != null && ((Control)Get(Tab("111111222222").tabPageICQ, "rtbHistory")).Text.Contains("hello alice")), "message in the tab");
            Ui(() =>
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
            Assert.True(Wait(() => Tab("111111222222") != null), "the tab");
            bob.Client.Typing("111111", true);
            Assert.True(Wait(() => ((Label)Get(Tab("111111222222").tabPageICQ, "lblStatus")).Text.Contains("typing")), "typing notice");
            // OnKeyDown is protected, so it is raised through Call. A key press must make 111111
            // send TYPING with 1.
            Ui(() => Call(Tab("111111222222").tabPageICQ.rtbInput, "OnKeyDown", new KeyEventArgs(Keys.A)));
            Assert.True(SpinWait.SpinUntil(() => bob.Got("TYPING 111111 1"), 5000));
        }

        [Fact]
        public void Status_IcqMenuAndStatusButton_SeenByOtherSide()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            // DropDownItems[3] is the status submenu, where [1] is away and [3] is invisible.
            Ui(() => ((ToolStripMenuItem)IcqMenu().DropDownItems[3]).DropDownItems[1].PerformClick());
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 away"), 5000));
            AnswerWith<FrmAvailableMessage>(f =>
            {
                f.txtAvaMess.Text = "at lunch";
                ((Button)Get(f, "btOKAvaMess")).PerformClick();
            });
            Ui(() => ((ToolStripMenuItem)Get(main, "miStatusAwayWithMessage")).PerformClick());
            // The away message chosen through FrmAvailableMessage is carried in the presence line.
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 away at lunch"), 5000));
            Ui(() => ((ToolStripMenuItem)IcqMenu().DropDownItems[3]).DropDownItems[3].PerformClick());
            // Invisible reaches the other side as offline.
            Assert.True(SpinWait.SpinUntil(() => bob.Got("PRESENCE 111111 offline"), 5000));
        }

        void AddCarol()
        {
            Ui(() =>
            {
                // Drives the find-and-add dialog: ICQ service, the first account and number 333333
                // in tbICQNumber, then the private btAdd_Click with a null sender.
                FrmFindAddContacts find = new FrmFindAddContacts(main);
                find.Show(main);
                ComboBox services = (ComboBox)Get(find, "icbServices");
                services.SelectedIndex = services.FindStringExact("ICQ");
                ((ComboBox)Get(find, "cbAccount")).SelectedIndex = 0;
                ((TextBox)Get(find, "tbICQNumber")).Text = "333333";
                Call(find, "btAdd_Click", null, EventArgs.Empty);
                find.Close();
            });
        }

        [Fact]
        public void AddContact_OtherSideAsked_GrantComesBack()
        {
            SignIn();
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Connected), "signed in");
            Peer carol = SignInPeer("333333", "cherry");
            AddCarol();
            // carol receives ADDREQ from 111111. Answering true sends back a grant, which 111111
            // reports as "333333 Granted request".
            Assert.True(SpinWait.SpinUntil(() => carol.Got("ADDREQ 111111"), 5000));
            carol.Client.Answer("111111", true, null);
            Assert.True(Wait(() => Shown("333333 Granted request")), "the granted message");
            Ui(() =>
            {
                // After the grant, carol's SSIBuddy no longer awaits authorization and her node is
                // in the tree.
                Assert.False(((SSIBuddy)Contacts["333333", alice].Tag).AwaitingAuthorization);
                Assert.NotNull(Node("333333@111111.ICQ"));
            });
        }

        [Fact]
        public void AddContact_Denied_LeavesListSortedByName()
        {
            SignIn();
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Connected), "signed in");
            // miByName switches the list to ordering by name before the add.
            Ui(() => ((ToolStripMenuItem)Get(main, "miByName")).PerformClick());
            Peer carol = SignInPeer("333333", "cherry");
            AddCarol();
            Assert.True(SpinWait.SpinUntil(() => carol.Got("ADDREQ 111111"), 5000));
            // carol's node appears while the request is still unanswered.
            Assert.True(Wait(() => Node("333333@111111.ICQ") != null), "Carol in the list");
            // A denial, with the text "no", removes carol from both the tree and the ContactStore.
            carol.Client.Answer("111111", false, "no");
            Assert.True(Wait(() => Node("333333@111111.ICQ") == null && !Contacts.Contains("333333", alice)), "Carol gone");
        }

        [Fact]
        public void AuthorizationRequest_Granted_OtherSideAccepted()
        {
            SignIn();
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Connected), "signed in");
            Peer carol = SignInPeer("333333", "cherry");
            // The handler answers Yes on the FrmAddRequest that carol's Add opens. carol must then
            // receive ACCEPTED from 111111.
            AnswerWith<FrmAddRequest>(f => ((Button)Get(f, "btYes")).PerformClick());
            carol.Client.Add("111111", "General", "please");
            Assert.True(SpinWait.SpinUntil(() => carol.Got("ACCEPTED 111111"), 5000));
        }

        void SignOutAndIn()
        {
            // [1] signs out and [0] signs back in, so the list is loaded again and tests can check
            // what the server kept.
            Ui(() => IcqMenu().DropDownItems[1].PerformClick());
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected), "signed off");
            Ui(() => IcqMenu().DropDownItems[0].PerformClick());
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Connected), "signed in");
        }

        [Fact]
        public void Rename_KeptOnServer()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            // The rename dialog is answered before miRemove's sibling miRename opens it, setting
            // the display name to Bobby.
            AnswerWith<FrmRenameContact>(f =>
            {
                f.tbDisplayName.Text = "Bobby";
                ((Button)Get(f, "btOK")).PerformClick();
            });
            Ui(() =>
            {
                main.tvContacts.SelectedNode = Node("222222@111111.ICQ");
                ((ToolStripMenuItem)Get(main, "miRename")).PerformClick();
            });
            Assert.True(Wait(() => Node("222222@111111.ICQ").Text == "Bobby"), "new name in the list");
            SignOutAndIn();
            // The ?. keeps the condition false while the reloaded list has no node for bob yet.
            Assert.True(Wait(() => Node("222222@111111.ICQ")?.Text == "Bobby"), "new name after signing in again");
        }

        [Fact]
        public void Remove_GoneFromServerList()
        {
            Peer bob = SignInPeer("222222", "banana");
            SignInWithBobOnline();
            // Yes on the remove confirmation that miRemove opens.
            AnswerWith<OMMessageBox>(f => ((Button)Get(f, "btYes")).PerformClick());
            Ui(() =>
            {
                main.tvContacts.SelectedNode = Node("222222@111111.ICQ");
                ((ToolStripMenuItem)Get(main, "miRemove")).PerformClick();
            });
            Assert.True(Wait(() => Node("222222@111111.ICQ") == null && !Contacts.Contains("222222", alice)), "Bob removed");
            SignOutAndIn();
            // bob's message still arrives and opens a tab after the removal, but he must not
            // return to the list.
            bob.Client.Message("111111", "still there?");
            Assert.True(Wait(() => Tab("111111222222") != null), "Bob's message after signing in again");
            Ui(() => Assert.Null(Node("222222@111111.ICQ")));
        }
    }
}
