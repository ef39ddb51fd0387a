/*
 * Drives FrmMain's Skype service end to end against a local line-protocol server that is started
 * from an accounts file. SkypeFixture writes the users, contacts and profiles, starts the server,
 * and points the Skype registry value at a file that holds the server's address. It then builds
 * FrmMain once for the whole test class on the shared UI thread. Each test signs alice in through
 * FrmMain and uses OtherSide clients, signed in as bob, carol or dave, to act and to check what
 * the other end receives. Because the fixture is shared, alice's sign-in state and her contact
 * list carry over from test to test.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FarsiLibrary.Win;
using GARVAVIK.BaseModule;
using Microsoft.Win32;
using StandIn;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    /// <summary>
    /// FrmMain made as the program makes it (Skype installed: HKCU\Software\Skype\Phone\SkypePath
    /// names the stand-in client's settings file), on UiThread, with the Skype account
    /// alice.s; the stand-in server runs for the whole class.
    /// </summary>
    public class SkypeFixture : IDisposable
    {
        /// <summary>
        /// Program is internal to the application assembly, so it is looked up by name and its
        /// static fields are read and set by reflection.
        /// </summary>
        public static readonly Type Program = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        public readonly Server Server;
        /// <summary>
        /// Same id and password as the first user line of accounts.txt, so the server accepts her.
        /// </summary>
        public readonly AccountInfo Alice = new AccountInfo(Service.Skype, "alice.s", "apple", true, false, false);
        public FrmMain Main;
        /// <summary>
        /// A fresh folder per fixture, with the Guid in "N" form (32 hex digits), keeps runs apart;
        /// Dispose deletes it.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "SkypeTests" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// oldPath holds the SkypePath value from before the fixture, so Dispose can restore it, or
        /// delete it when there was none.
        /// </summary>
        private readonly object oldPath;
        /// <summary>
        /// This field initializer runs before the constructor body, so it sees the key as it was
        /// before the CreateSubKey call below made it.
        /// </summary>
        private readonly bool keyExisted = Registry.CurrentUser.OpenSubKey(@"Software\Skype\Phone") != null;

        public SkypeFixture()
        {
            Directory.CreateDirectory(dir);
            // alice has bob and dave as contacts, and both list her back; carol is not her contact
            // but has Country and City profile lines, which the search test expects as result
            // columns.
            File.WriteAllText(Path.Combine(dir, "accounts.txt"), string.Join("\n", new[] {
                "user skype alice.s apple Alice", "user skype bob.s banana Bob", "user skype carol.s cherry Carol",
                "user skype dave.s date Dave", "contact skype alice.s Contacts bob.s", "contact skype alice.s Contacts dave.s",
                "contact skype bob.s Contacts alice.s", "contact skype dave.s Contacts alice.s",
                "profile skype carol.s Country: Norway", "profile skype carol.s City: Oslo" }));
            // Ports[2] is the port the Skype side uses: it is written to skype.txt below, and
            // OtherSide connects to it.
            Server = Server.Start(Path.Combine(dir, "accounts.txt"), 0, 0, 0, 0, 0);
            // The file named by SkypePath holds the host and port, separated by a space.
            File.WriteAllText(Path.Combine(dir, "skype.txt"), "127.0.0.1 " + Server.Ports[2]);
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Skype\Phone"))
            {
                oldPath = key.GetValue("SkypePath");
                key.SetValue("SkypePath", Path.Combine(dir, "skype.txt"));
            }
            // PathApp is set before loadConfig and FrmMain run, so their files are placed under
            // the temporary folder.
            Program.GetField("PathApp").SetValue(null, dir);
            ((Account)Program.GetField("account").GetValue(null)).Add(Alice);
            ((System.Collections.Specialized.StringCollection)Program.GetField("GroupList").GetValue(null)).Add("Others");
            // StartUi returns at once if the pump already exists, so several fixtures can share
            // one UI thread.
            StartUi();
            Main = Ui(() =>
            {
                // The config is loaded and initialized before FrmMain is constructed, because the
                // form is built from it.
                Call(Program, "loadConfig");
                new FrmSettingPreference().InitializeConfig();
                FrmMain m = new FrmMain();
                // Reading Handle creates the window without showing it, so Invoke and the form's
                // message handling work from the start.
                IntPtr handle = m.Handle;
                return m;
            });
        }

        public void Dispose()
        {
            Ui(() =>
            {
                // Closes the client window of class tSkMainForm.UnicodeClass, then disposes every
                // form except the pump; ToArray copies OpenForms because disposing a form changes
                // that collection.
                Win32API.SendMessage(Win32API.FindWindowNullWindowCaption("tSkMainForm.UnicodeClass", 0), (uint)Win32API.Message.WM_CLOSE, 0, 0);
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Pump).ToArray())
                    f.Dispose();
            });
            Server.Stop();
            // The registry is put back the way it was found: the key is removed if it did not
            // exist before, otherwise SkypePath is restored or deleted.
            if (!keyExisted)
                Registry.CurrentUser.DeleteSubKeyTree(@"Software\Skype\Phone", false);
            else
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Skype\Phone"))
                    if (oldPath == null)
                        key.DeleteValue("SkypePath", false);
                    else
                        key.SetValue("SkypePath", oldPath);
            // A file that is still held open makes Delete throw an IOException, which is ignored
            // so that cleanup does not fail the run.
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }
    }

    /// <summary>The other side: a plain client of the line protocol, signed in to the network "skype".</summary>
    public class OtherSide : IDisposable
    {
        public readonly LineClient Line = new LineClient();
        /// <summary>
        /// Each received line is stored as the command followed by its fields; every access takes a
        /// lock on got, because Received may be raised on a different thread from the one that
        /// reads it.
        /// </summary>
        private readonly List<string[]> got = new List<string[]>();

        public OtherSide(Server server, string id, string password)
        {
            // For example, a presence notice from alice going offline is stored as { "PRESENCE",
            // "alice.s", "offline" }.
            Line.Received += (command, fields) => { lock (got) got.Add(new[] { command }.Concat(fields).ToArray()); };
            Line.Connect("127.0.0.1", server.Ports[2]);
            // A refused sign-in fails the test at this point, before the test itself starts.
            Assert.True(Line.SignIn("skype", id, password));
        }

        public void Clear()
        {
            lock (got) got.Clear();
        }

        /// <summary>
        /// Returns the newest line whose first fields equal start, element by element, or null if
        /// there is none. Because it matches a prefix, Find("CONTACT", "bob.s") also matches longer
        /// lines.
        /// </summary>
        public string[] Find(params string[] start)
        {
            lock (got)
                return got.LastOrDefault(l => l.Length >= start.Length && start.Select((s, i) => l[i] == s).All(x => x));
        }

        public string[] Wait(params string[] start)
        {
            // Polls on the UI thread for up to ten seconds; the failure message is the awaited
            // prefix. Find is then called again to return the line.
            Assert.True(UiThread.Wait(() => Find(start) != null), string.Join(" ", start));
            return Find(start);
        }

        public void Dispose()
        {
            // Signing out on Dispose takes the other side off the network, so alice's contact list
            // sees it leave.
            Line.SignOut();
        }
    }

    public class SkypeTests : IClassFixture<SkypeFixture>
    {
        private readonly SkypeFixture f;

        public SkypeTests(SkypeFixture fixture)
        {
            f = fixture;
        }

        /// <summary>
        /// FrmMain's Skype service object; the tests read it inside Ui calls.
        /// </summary>
        private ServiceSkype Skype { get { return f.Main.chattingSkypeAccount; } }

        private ContactInfo Contact(string id)
        {
            // Matches both the id and alice's AccountInfo, and returns null once the contact is
            // removed (see PrivacyBlockUnblock_Remove).
            return Ui(() => ((IEnumerable)SkypeFixture.Program.GetField("contact").GetValue(null)).Cast<ContactInfo>()
                .FirstOrDefault(c => c.UserID == id && c.AccountInfo == f.Alice));
        }

        private string History(string id)
        {
            return Ui(() =>
            {
                // A tab's Name is the account id followed by the contact id, for example "alice.s"
                // + "bob.s" = "alice.sbob.s". Returning "" while no tab exists lets the Contains
                // checks simply keep waiting.
                FATabStripItem tab = f.Main.formConversation.tabConversation.Items.Cast<FATabStripItem>().FirstOrDefault(t => t.Name == "alice.s" + id);
                return tab == null ? "" : Get<RichTextBox>(tab.Controls[0], "rtbHistory").Text;
            });
        }

        /// <summary>Signs alice in from the Skype menu's path (FrmMain.ConnectService) unless she is.</summary>
        private void SignIn()
        {
            // Connects only when alice is signed out, because the shared fixture may already have
            // signed her in during an earlier test.
            if (!Ui(() => Skype.isLogin))
                Ui(() => f.Main.ConnectService(f.Alice));
            Assert.True(Ui(() => Skype.isLogin));
        }

        /// <summary>Sets dave's block with an option of FrmPrivacy.</summary>
        private void Privacy(string option)
        {
            Ui(() =>
            {
                // The form is never shown: the option's private handler and then btOK_Click are
                // invoked by name, which applies the choice, and the form is disposed.
                FrmPrivacy form = new FrmPrivacy("Skype", f.Main, Contact("dave.s"));
                Call(form, option, null, EventArgs.Empty);
                Call(form, "btOK_Click", null, EventArgs.Empty);
                form.Dispose();
            });
        }

        [Fact]
        public void SignIn_ShowsContactsWithStatusAndMood_SignOutIsSeen()
        {
            using (OtherSide bob = new OtherSide(f.Server, "bob.s", "banana"))
            {
                // bob sets his status before alice signs in, so it must reach her along with her
                // contact list.
                bob.Line.SetStatus("away", "at lunch");
                SignIn();
                Assert.True(Ui(() => Skype.isAPIConnect && Skype.ProtocolVersion == 7 && Skype.skypeUsername == "alice.s"));
                Assert.Equal(ConnectionState.Connected, f.Alice.ConnectionState);
                Assert.True(Wait(() => Contact("bob.s").Status == ContactStatus.Away), "bob away");
                // The mood is appended to the screen name in the form " - ( mood )".
                Assert.EndsWith(" - ( at lunch )", Contact("bob.s").ScreenName);
                // Clearing first means the offline notice waited for below must come from this
                // sign-out.
                bob.Clear();
                Ui(() => f.Main.DisconnectService(f.Alice));
                bob.Wait("PRESENCE", "alice.s", "offline");
                Assert.False(Ui(() => Skype.isLogin));
                Assert.Equal(ConnectionState.Disconnected, f.Alice.ConnectionState);
            }
        }

        [Fact]
        public void WrongPassword_IsRefused()
        {
            // The user closes the Skype client: the program logs out, and the client, started
            // again, shows its login window.
            Ui(() => Win32API.SendMessage(Win32API.FindWindowNullWindowCaption("tSkMainForm.UnicodeClass", 0), (uint)Win32API.Message.WM_CLOSE, 0, 0));
            // Polled because the logout follows the client window closing rather than happening
            // inside the SendMessage call.
            Assert.True(Wait(() => f.Alice.ConnectionState == ConnectionState.Disconnected), "logged out");
            f.Alice.Password = "wrong";
            // The finally block restores the password even if ConnectService throws, because the
            // Alice account is shared with later tests.
            try
            {
                Ui(() => f.Main.ConnectService(f.Alice));
            }
            finally
            {
                f.Alice.Password = "apple";
            }
            Assert.False(Ui(() => Skype.isLogin));
            Assert.Null(Ui(() => Skype.skypeUsername));
            Assert.Equal(ConnectionState.Disconnected, f.Alice.ConnectionState);
        }

        [Fact]
        public void Chat_BothWaysInTheTab_MissedMessageShownAtSignIn()
        {
            using (OtherSide bob = new OtherSide(f.Server, "bob.s", "banana"))
            {
                SignIn();
                // No tab is open yet; History returns "" until the incoming message creates the
                // tab "alice.sbob.s".
                bob.Line.Message("alice.s", "hi alice");
                Assert.True(Wait(() => History("bob.s").Contains("hi alice")), "the message in a new tab");
                Ui(() =>
                {
                    // The tab's first control is the conversation panel that holds the input box
                    // and the Send button.
                    UsCtrTabpage panel = (UsCtrTabpage)f.Main.formConversation.tabConversation.Items["alice.sbob.s"].Controls[0];
                    panel.rtbInput.Text = "hello bob";
                    panel.btSend.PerformClick();
                });
                bob.Wait("MSG", "alice.s", "hello bob");

                // While alice is signed out, bob's message is only stored in the missed list. It
                // is not written to the tab until the next SignIn shows it.
                Ui(() => f.Main.DisconnectService(f.Alice));
                bob.Line.Message("alice.s", "while you were away");
                Assert.True(Wait(() => Skype.skypeConnection.GetMissedChatMessageList().Count > 0), "the missed message");
                Assert.DoesNotContain("while you were away", History("bob.s"));
                SignIn();
                Assert.True(Wait(() => History("bob.s").Contains("while you were away")), "the missed message in the tab");
            }
        }

        [Fact]
        public void MyStatusMoodAndAvatar_AreSeenByTheOtherSide()
        {
            using (OtherSide bob = new OtherSide(f.Server, "bob.s", "banana"))
            {
                SignIn();
                // setStatus codes as the Skype menu gives them; invisible shows as offline
                string[] seen = { "offline", "online", "away", "na", "dnd", "offline", "skypeme" };
                // seen is indexed by code: 2 expects "away", 6 expects "skypeme", 1 expects
                // "online". The last code, 1, leaves alice online for the steps that follow.
                foreach (int code in new[] { 2, 3, 4, 6, 5, 0, 1 })
                {
                    // Codes 5 and 0 both show as offline and follow each other, so without this
                    // Clear the second wait would be satisfied by the first notice.
                    bob.Clear();
                    Ui(() => Skype.setStatus(code));
                    bob.Wait("PRESENCE", "alice.s", seen[code]);
                    Assert.Equal(code, Ui(() => Skype.skypeStatus));
                }
                Ui(() => Skype.setAvailableWithMessage("busy day"));
                // A status with a message arrives as an online notice with the message as an extra
                // field.
                bob.Wait("PRESENCE", "alice.s", "online", "busy day");

                string picture = Path.Combine(Path.GetTempPath(), "SkypeTestsAvatar.png");
                // A 20×20 solid red PNG, so any pixel bob decodes should be red.
                using (Bitmap red = new Bitmap(20, 20))
                {
                    using (Graphics g = Graphics.FromImage(red))
                        g.Clear(Color.Red);
                    red.Save(picture, ImageFormat.Png);
                }
                Ui(() => Skype.setAvatar(picture));
                // Field 2 of the AVATAR line (after the command and the sender) is the image in
                // Base64; pixel (10, 10) is the centre of the image.
                using (Bitmap got = new Bitmap(new MemoryStream(Convert.FromBase64String(bob.Wait("AVATAR", "alice.s")[2]))))
                    Assert.Equal(Color.Red.ToArgb(), got.GetPixel(10, 10).ToArgb());

                // The other direction: bob's status and mood must show on alice's contact.
                bob.Line.SetStatus("dnd", "call me later");
                Assert.True(Wait(() => Contact("bob.s").Status == ContactStatus.DoNotDisturb), "bob's status");
                Assert.True(Wait(() => Contact("bob.s").ScreenName.EndsWith(" - ( call me later )")), "bob's mood");
            }
        }

        [Fact]
        public void SearchAndAdd_RequestOnTheOtherSide()
        {
            using (OtherSide carol = new OtherSide(f.Server, "carol.s", "cherry"))
            {
                SignIn();
                Ui(() =>
                {
                    FrmFindAddContacts find = new FrmFindAddContacts();
                    find.Show(f.Main);
                    ComboBox services = (ComboBox)Get(find, "icbServices");
                    services.SelectedIndex = services.Items.Cast<object>().ToList().FindIndex(s => s.ToString() == "Skype");
                    ListView found = (ListView)Get(find, "lvResult");
                    ((TextBox)Get(find, "tbUserID")).Text = "nobody-xyz";
                    Call(find, "btSearch_Click", null, EventArgs.Empty);
                    // A search for an unknown id yields a single row whose text is the program's
                    // localized "ThereAreNoResult" string.
                    Assert.Equal(((System.Collections.Specialized.StringDictionary)SkypeFixture.Program.GetField("Language").GetValue(null))["ThereAreNoResult"], found.Items.Cast<ListViewItem>().Single().Text);
                    services.SelectedIndex = services.Items.Cast<object>().ToList().FindIndex(s => s.ToString() == "All Services");
                    Assert.Empty(found.Items);   // another network's page starts without the last results
                    services.SelectedIndex = services.Items.Cast<object>().ToList().FindIndex(s => s.ToString() == "Skype");
                    ((TextBox)Get(find, "tbUserID")).Text = "carol";
                    Call(find, "btSearch_Click", null, EventArgs.Empty);
                    // The row's columns come from carol's user line (id and name) and from her
                    // profile lines (country and city).
                    Assert.Equal(new[] { "carol.s", "Carol", "Norway", "Oslo" }, found.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text));
                    found.Items[0].Selected = true;
                    Call(find, "btAddFromList_Click", null, EventArgs.Empty);
                    find.Close();
                });
                // The add request reaches carol, while alice's copy of the contact stays Pending
                // until carol answers.
                carol.Wait("ADDREQ", "alice.s");
                Assert.Equal(ContactStatus.Pending, Contact("carol.s").Status);
                carol.Line.Answer("alice.s", true, "");
                Assert.True(Wait(() => Contact("carol.s").Status == ContactStatus.Online), "carol accepted");

                // carol asks alice: the request form opens, and Yes accepts her
                carol.Line.Add("alice.s", "Contacts", "hello");
                FrmAddRequest request = null;
                // The assignment inside the lambda keeps the form found on the UI thread, so the
                // next step can click its Yes button.
                Assert.True(Wait(() => (request = Application.OpenForms.OfType<FrmAddRequest>().FirstOrDefault()) != null), "the request form");
                Ui(() => Call(request, "btYes_Click", null, EventArgs.Empty));
                carol.Wait("ACCEPTED", "alice.s");
                // Passing true removes carol, so the shared contact list is back to its starting
                // state for later tests.
                Ui(() => f.Main.RemoveBlockContact(Contact("carol.s"), true));
            }
        }

        [Fact]
        public void PrivacyBlockUnblock_Remove()
        {
            using (OtherSide dave = new OtherSide(f.Server, "dave.s", "date"))
            {
                SignIn();
                Assert.True(Wait(() => Contact("dave.s").Status == ContactStatus.Online), "dave online");
                // A right click on dave takes Rename and Block out of the contact menu (cmContact has both at first).
                Assert.False(Ui(() =>
                {
                    Rectangle at = f.Main.tvContacts.Nodes.Find("dave.s@alice.s.Skype", true).First().Bounds;
                    // The click point is one pixel inside the node's bounds, so the hit test lands
                    // on dave's node.
                    Call(f.Main, "tvContacts_MouseUp", null, new MouseEventArgs(MouseButtons.Right, 1, at.X + 1, at.Y + 1, 0));
                    return f.Main.cmContact.Items.Contains(Get<ToolStripItem>(f.Main, "miRename")) || f.Main.cmContact.Items.Contains(Get<ToolStripItem>(f.Main, "miBock"));
                }));
                // Block and unblock with the privacy options.
                dave.Clear();
                // Blocking makes alice appear offline to dave and marks him Block on her side;
                // allowing everyone reverses both.
                Privacy("miblockBelow_Click");
                dave.Wait("PRESENCE", "alice.s", "offline");
                Assert.Equal(ContactStatus.Block, Contact("dave.s").Status);
                dave.Clear();
                Privacy("miAllowAll_Click");
                dave.Wait("PRESENCE", "alice.s", "online");
                Assert.Equal(ContactStatus.Online, Contact("dave.s").Status);

                // Passing true removes dave outright; Contact then returns null for him.
                Ui(() => f.Main.RemoveBlockContact(Contact("dave.s"), true));
                Assert.Null(Contact("dave.s"));
            }
            // The server kept the removal: alice signing in elsewhere gets bob but no dave.
            using (OtherSide alice = new OtherSide(f.Server, "alice.s", "apple"))
            {
                // LISTEND closes the contact list sent at sign-in, so the Find calls below see the
                // complete list.
                alice.Wait("LISTEND");
                Assert.NotNull(alice.Find("CONTACT", "bob.s"));
                Assert.Null(alice.Find("CONTACT", "dave.s"));
            }
        }
    }
}
