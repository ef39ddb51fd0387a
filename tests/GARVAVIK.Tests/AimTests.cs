/*
 * Drives the AIM side of FrmMain for account alice, from sign-in to sign-off, against a
 * StandIn.Server. Each test instance writes an accounts file into its own temp folder and starts
 * the server on it. It then points the program's AIM host and port at that server before any
 * sign-in. bob and carol sign in as Peer line clients on the same port. A test either acts through
 * FrmMain's menus and controls and checks what a peer received, or has a peer act and waits for
 * FrmMain's tree, contacts and tabs to match. Dispose signs alice out, disposes every form except
 * Pump, closes the peers, stops the server and removes the folder.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using AccCoreLib;
using GARVAVIK.Controls;
using GARVAVIK.Services;
using StandIn;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    // The AIM jobs of account alice in FrmMain (ConnectService, ServiceAIM, TabPageAIM, the menus), against the stand-in
    // server; the other side (bob, carol) is a plain line-protocol client. Dialogs FrmMain opens are closed or answered on UiThread.
    public class AimTests : IDisposable
    {
        /// <summary>
        /// Program is found by reflection. Its static fields account, contact and configInfo hold
        /// the Account list, ContactStore and ConfigInfo that FrmMain uses, and the properties
        /// below read them again on each use.
        /// </summary>
        static readonly Type Prog = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        /// <summary>
        /// Static so that the static helpers Node, Tab and AimMenu can reach it. xUnit makes a new
        /// instance for each test, so each constructor replaces it with a fresh FrmMain.
        /// </summary>
        static FrmMain main;

        /// <summary>
        /// A new Guid in N format (32 hex digits, no dashes) gives each test instance its own
        /// folder for the accounts file and anything FrmMain writes.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "aimtests" + Guid.NewGuid().ToString("N"));
        readonly Server server;
        readonly List<Peer> peers = new List<Peer>();
        /// <summary>
        /// Set only by SignIn and null until then, which Dispose checks before signing out.
        /// </summary>
        AccountInfo alice;

        static Account Accounts => (Account)Prog.GetField("account").GetValue(null);
        static ContactStore Contacts => (ContactStore)Prog.GetField("contact").GetValue(null);
        static ConfigInfo Config => (ConfigInfo)Prog.GetField("configInfo").GetValue(null);

        public AimTests()
        {
            StartUi();
            // Boxes holds the message texts that Shown searches. Clearing it stops a text left by
            // an earlier test from passing this test's checks.
            lock (Boxes) Boxes.Clear();
            Directory.CreateDirectory(Path.Combine(dir, "language"));
            // user lines give service, id, password and display name, and contact lines give
            // owner, group and listed contact. So alice and bob list each other under Buddies,
            // carol lists alice, and nobody lists carol, which the add test relies on.
            File.WriteAllText(Path.Combine(dir, "accounts.txt"), "user aim alice apass Alice\nuser aim bob bpass Bob\nuser aim carol cpass Carol\n" +
                "contact aim alice Buddies bob\ncontact aim bob Buddies alice\ncontact aim carol Friends alice\n");
            // The port numbers are read back from server.Ports after start. Ports[2] is the one
            // that both FrmMain and every Peer connect to.
            server = Server.Start(Path.Combine(dir, "accounts.txt"), 0, 0, 0, 0, 0);
            main = Ui(() =>
            {
                FrmMain m = NewMain(dir);
                // Host and port are written into ConfigInfo inside the same Ui call that builds
                // the form, so they are in place before ConnectService reads them.
                Config.PageAIM.AuHost = "127.0.0.1";
                Config.PageAIM.AuPort = server.Ports[2].ToString();
                ((ToolStripMenuItem)Get(m, "miByService")).PerformClick();
                return m;
            });
        }

        public void Dispose()
        {
            Answer = f => false;
            Ui(() =>
            {
                // Signs out only if SignIn ran and alice's service is still registered under her
                // UserID. The wrong-password and sign-off tests leave no entry behind.
                if (alice != null && main.chattingAIMAccount.ContainsKey(alice.UserID))
                    main.DisconnectService(alice);
                // ToArray copies the form list first, because disposing a form removes it from
                // Application.OpenForms and enumerating a changing collection throws. Pump is left
                // open.
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Pump).ToArray())
                    f.Dispose();
            });
            foreach (Peer p in peers)
                p.Client.Close();
            server.Stop();
            // An IOException, such as a file still in use, only leaves the temp folder behind and
            // does not fail the test.
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        Peer SignInPeer(string id, string password)
        {
            // The peer signs in on the same port as FrmMain. Keeping it in peers lets Dispose
            // close it.
            Peer p = new Peer(server.Ports[2], "aim", id, password);
            peers.Add(p);
            return p;
        }

        static TreeNode Node(string name) => main.tvContacts.Nodes.Find(name, true).FirstOrDefault();

        /// <summary>
        /// Takes the same lock on Boxes as the constructor before enumerating it.
        /// </summary>
        static bool Shown(string text) { lock (Boxes) return Boxes.Any(b => b.Contains(text)); }

        /// <summary>
        /// Conversation tabs are keyed by account id followed by contact id, as alicebob. The as
        /// cast gives null for a tab that is not a TabPageAIM.
        /// </summary>
        static TabPageAIM Tab(string key) => main.formConversation.tabConversation.Items[key] as TabPageAIM;

        // The item of account alice in the AIM menu: [0] sign in, [1] sign out, [2] status: [0] available, [1] away, [3] invisible.
        static ToolStripMenuItem AimMenu()
        {
            // addMenuStatusAIM is reached through Call, and its result is read as an array of menu
            // items, one per AIM account.
            ToolStripMenuItem[] items = (ToolStripMenuItem[])Call(main, "addMenuStatusAIM");
            // The items are put on a throwaway ContextMenuStrip so they have an owner strip when
            // PerformClick is called on them.
            new ContextMenuStrip().Items.AddRange(items);
            // Picks alice's item by its text. First throws if there is no item for her.
            return items.First(i => i.Text == "alice");
        }

        /// <summary>
        /// index follows the status list in the comment above AimMenu, so 1 is away and 3 is
        /// invisible.
        /// </summary>
        static void AimStatus(int index) => Ui(() => ((ToolStripMenuItem)AimMenu().DropDownItems[2]).DropDownItems[index].PerformClick());

        void SignIn(string password = "apass")
        {
            Ui(() =>
            {
                // Uses id alice with the given password: the default apass matches accounts.txt,
                // and the wrong-password test passes "wrong".
                alice = new AccountInfo(Service.AIM, "alice", password, true, false, false);
                Accounts.Add(alice);
                main.ConnectService(alice);
            });
        }

        Peer SignInWithBobOnline()
        {
            // bob signs in before alice, so his presence already exists when alice's buddy list
            // arrives.
            Peer bob = SignInPeer("bob", "bpass");
            SignIn();
            // Waits for the Connected state and for bob's node to carry the AIM_online image. The
            // ?. keeps the condition false, instead of throwing, until the node exists.
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Connected && Node("bob@alice.AIM")?.ImageKey == "AIM_online"), "Bob online");
            return bob;
        }

        [Fact]
        public void SignIn_ShowsBuddyListWithPresence()
        {
            Peer bob = SignInWithBobOnline();
            Ui(() =>
            {
                // chattingAIMAccount maps each UserID to its running service, which here must be a
                // ServiceAIM with status Available.
                Assert.IsType<ServiceAIM>(main.chattingAIMAccount["alice"]);
                Assert.Equal(AIMAccountStatus.Available, ((ServiceAIM)main.chattingAIMAccount["alice"]).Status);
                Assert.Equal(ContactStatus.Online, Contacts["bob", alice].Status);
                // The contact's Tag holds the IAccUser object, whose Name is bob's screen name.
                Assert.Equal("bob", ((IAccUser)Contacts["bob", alice].Tag).Name);
            });
            // Away with a message shows the AIM_busy image and the message in parentheses, with a
            // space on each side inside them: bob ( at lunch ).
            bob.Client.SetStatus("away", "at lunch");
            Assert.True(Wait(() => Node("bob@alice.AIM").ImageKey == "AIM_busy" && Node("bob@alice.AIM").Text == "bob ( at lunch )"), "Bob away with his message");
            // The message is sent as &amp; and must appear decoded as & in the node text.
            bob.Client.SetStatus("away", "fish &amp; chips");
            Assert.True(Wait(() => Node("bob@alice.AIM").Text == "bob ( fish & chips )"), "an entity in his message");
            bob.Client.SignOut();
            // After bob signs out, either his node is gone or it shows AIM_offline. The ?? turns a
            // missing node into the offline key.
            Assert.True(Wait(() => (Node("bob@alice.AIM")?.ImageKey ?? "AIM_offline") == "AIM_offline" && Contacts["bob", alice].Status == ContactStatus.Offline), "Bob offline");
        }

        [Fact]
        public void WrongPassword_ShowsErrorAndClosesService()
        {
            SignIn("wrong");
            // The server's password error must reach a message box, whose text Shown finds in
            // Boxes.
            Assert.True(Wait(() => Shown("Password invalid")), "the password message");
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingAIMAccount.ContainsKey("alice")), "closed service");
        }

        [Fact]
        public void SignOff_OtherSideSeesOffline()
        {
            Peer bob = SignInWithBobOnline();
            // Item [1] signs out, and bob must then receive an offline presence line for alice.
            Ui(() => AimMenu().DropDownItems[1].PerformClick());
            Assert.True(Wait(() => bob.Got("PRESENCE alice offline")));
            // Once signed off, alice's service entry is gone and her contacts' nodes have left the
            // tree.
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected && !main.chattingAIMAccount.ContainsKey("alice") && Node("bob@alice.AIM") == null), "signed off");
        }

        [Fact]
        public void Chat_BothWaysInTabPageAIM()
        {
            Peer bob = SignInWithBobOnline();
            bob.Client.Message("alice", "hello alice");
            // An incoming message opens tab alicebob, makes formConversation visible, and writes
            // the text into the private rtbHistory.
            Assert.True(Wait(() => Tab("alicebob") != null && main.formConversation.Visible && ((Control)Get(Tab("alicebob").tabPageAIM, "rtbHistory")).Text.Contains("hello alice")), "message in the tab");
            Ui(() =>
            {
                Tab("alicebob").tabPageAIM.rtbInput.Text = "hi bob";
                Tab("alicebob").tabPageAIM.btSend.PerformClick();
            });
            // The reply typed into rtbInput and sent with btSend must reach bob as a MSG line from
            // alice holding the text.
            Assert.True(Wait(() => bob.Got("MSG alice", "hi bob")));
        }

        [Fact]
        public void Typing_NoticeShownAndSent()
        {
            Peer bob = SignInWithBobOnline();
            bob.Client.Message("alice", "hello");
            Assert.True(Wait(() => Tab("alicebob") != null), "the tab");
            bob.Client.Typing("alice", true);
            // Typing true puts a notice containing "typing" in lblStatus. Typing false must clear
            // it to an empty string.
            Assert.True(Wait(() => ((Label)Get(Tab("alicebob").tabPageAIM, "lblStatus")).Text.Contains("typing")), "typing notice");
            bob.Client.Typing("alice", false);
            Assert.True(Wait(() => ((Label)Get(Tab("alicebob").tabPageAIM, "lblStatus")).Text == ""), "typing notice gone");
            // OnKeyDown is protected, so it is raised through Call. A key press in rtbInput must
            // make alice send TYPING with 1.
            Ui(() => Call(Tab("alicebob").tabPageAIM.rtbInput, "OnKeyDown", new KeyEventArgs(Keys.A)));
            Assert.True(Wait(() => bob.Got("TYPING alice 1")));
        }

        [Fact]
        public void Status_AimMenuAndStatusButton_SeenByOtherSide()
        {
            Peer bob = SignInWithBobOnline();
            AimStatus(1);
            Assert.True(Wait(() => bob.Got("PRESENCE alice away I'm away.")));
            // The handler is set before the click that opens FrmAvailableMessage, so the dialog
            // gets filled with "at lunch" and confirmed when it appears.
            AnswerWith<FrmAvailableMessage>(f =>
            {
                f.txtAvaMess.Text = "at lunch";
                ((Button)Get(f, "btOKAvaMess")).PerformClick();
            });
            Ui(() => ((ToolStripMenuItem)Get(main, "miStatusAwayWithMessage")).PerformClick());
            Assert.True(Wait(() => bob.Got("PRESENCE alice away at lunch")));
            // Invisible shows alice to bob as offline, while her own ServiceAIM keeps the status
            // Invisible.
            AimStatus(3);
            Assert.True(Wait(() => bob.Got("PRESENCE alice offline")));
            Ui(() => Assert.Equal(AIMAccountStatus.Invisible, ((ServiceAIM)main.chattingAIMAccount["alice"]).Status));
            // Available from the main status menu brings her back to online at bob.
            Ui(() => ((ToolStripMenuItem)Get(main, "miStatusAvailable")).PerformClick());
            Assert.True(Wait(() => bob.Got("PRESENCE alice online")));
        }

        /// <summary>
        /// Encodes an empty bitmap of the given size as PNG bytes. Only the size matters to the
        /// avatar checks.
        /// </summary>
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
            // A 40x30 PNG on disk becomes alice's picture through PathAvatar and
            // SetAvartaForConversation.
            File.WriteAllBytes(file, Png(40, 30));
            Ui(() =>
            {
                Config.PathAvatar = file;
                main.SetAvartaForConversation(Image.FromFile(file));
            });
            // bob must receive the file's bytes unchanged, as Base64 after "AVATAR alice".
            Assert.True(Wait(() => bob.Got("AVATAR alice " + Convert.ToBase64String(File.ReadAllBytes(file)))));
            bob.Client.SetAvatar(Png(20, 10));
            // bob's 20x10 picture must arrive as the contact's Avatar. Size compares both width
            // and height.
            Assert.True(Wait(() => Contacts["bob", alice].Avatar?.Size == new Size(20, 10)), "Bob's icon");
        }

        [Fact]
        public void AddAndRemove_KeptOnServer()
        {
            SignInWithBobOnline();
            Peer carol = SignInPeer("carol", "cpass");
            Ui(() =>
            {
                // Drives the find-and-add dialog directly: it picks the AIM service, the first
                // account and screen name carol, then calls the private btAdd_Click handler with a
                // null sender.
                FrmFindAddContacts find = new FrmFindAddContacts(main);
                find.Show(main);
                ComboBox services = (ComboBox)Get(find, "icbServices");
                services.SelectedIndex = services.FindStringExact("AIM");
                ((ComboBox)Get(find, "cbAccount")).SelectedIndex = 0;
                ((TextBox)Get(find, "tbScreenName")).Text = "carol";
                Call(find, "btAdd_Click", null, EventArgs.Empty);
                find.Close();
            });
            // carol shows online because her peer signed in above. Her Tag becomes an IAccUser
            // once the server's list carries her.
            Assert.True(Wait(() => Node("carol@alice.AIM")?.ImageKey == "AIM_online" && Contacts["carol", alice].Tag is IAccUser), "Carol in the list, online");
            // Adding carol must leave bob's status untouched.
            Ui(() => Assert.Equal(ContactStatus.Online, Contacts["bob", alice].Status));
            // The handler answers Yes on the remove confirmation that miRemove opens.
            AnswerWith<OMMessageBox>(f => ((Button)Get(f, "btYes")).PerformClick());
            Ui(() =>
            {
                main.tvContacts.SelectedNode = Node("carol@alice.AIM");
                ((ToolStripMenuItem)Get(main, "miRemove")).PerformClick();
            });
            Assert.True(Wait(() => Node("carol@alice.AIM") == null && !Contacts.Contains("carol", alice)), "Carol removed");
            // Signing out ([1]) and back in ([0]) reloads the list from the server. bob showing
            // online marks the reload, and carol must then still be absent.
            Ui(() => AimMenu().DropDownItems[1].PerformClick());
            Assert.True(Wait(() => alice.ConnectionState == ConnectionState.Disconnected), "signed off");
            Ui(() => AimMenu().DropDownItems[0].PerformClick());
            Assert.True(Wait(() => Node("bob@alice.AIM")?.ImageKey == "AIM_online"), "signed in again");
            Ui(() => Assert.Null(Node("carol@alice.AIM")));
        }

        [Fact]
        public void BlockAndPrivacyUnblock_SeenByOtherSide()
        {
            Peer bob = SignInWithBobOnline();
            // Waits until bob has seen alice online, so the offline line checked next can only
            // come from the block.
            Assert.True(Wait(() => bob.Got("PRESENCE alice online")));
            Ui(() =>
            {
                main.tvContacts.SelectedNode = Node("bob@alice.AIM");
                ((ToolStripMenuItem)Get(main, "miBock")).PerformClick();
            });
            Assert.True(Wait(() => bob.Got("PRESENCE alice offline")));
            // A blocked contact shows the AIM_block image, and the IAccUser's ACCUSER_PROP_BLOCKED
            // property must read true.
            Assert.True(Wait(() => Node("bob@alice.AIM").ImageKey == "AIM_block" && (bool)((IAccUser)Contacts["bob", alice].Tag).get_Property(AccUserProp.ACCUSER_PROP_BLOCKED)), "Bob blocked");
            // FrmPrivacy, opened by miPrivacy_Click, is confirmed with OK without changes and then
            // closed. bob is expected to be unblocked afterwards.
            AnswerWith<FrmPrivacy>(f =>
            {
                ((Button)Get(f, "btOK")).PerformClick();
                f.Close();
            });
            Ui(() => Call(main, "miPrivacy_Click", null, EventArgs.Empty));
            Assert.True(Wait(() => Node("bob@alice.AIM").ImageKey == "AIM_online"), "Bob unblocked");
            // Last gives bob's latest line starting with "PRESENCE alice". It must say online, so
            // a later offline line fails the check within the 5000 ms limit.
            Assert.True(SpinWait.SpinUntil(() => bob.Last("PRESENCE alice").StartsWith("PRESENCE alice online"), 5000));
        }
    }
}
