using System;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;
using static GARVAVIK.Tests.UiThread;

namespace GARVAVIK.Tests
{
    /// <summary>Program's data and forms for the start, preferences and account tests.</summary>
    static class App
    {
        public static readonly Type Program = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        public static ApplicationSettingsBase Settings =>
            (ApplicationSettingsBase)typeof(FrmMain).Assembly.GetType("GARVAVIK.Properties.Settings").GetProperty("Default").GetValue(null);

        public static object Get(string member) => Program.GetField(member).GetValue(null);
        public static void Set(string member, object value) => Program.GetField(member).SetValue(null, value);
        public static ConfigInfo Config => (ConfigInfo)Get("configInfo");

        /// <summary>A new folder for the program's files; the Skype check finds the Skype key, so no notice waits at start.</summary>
        public static string NewFolder(string name)
        {
            string dir = Path.Combine(Path.GetTempPath(), name + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            Set("PathApp", dir);
            Registry.CurrentUser.CreateSubKey(@"Software\Skype\Phone").Close();
            return dir;
        }

        /// <summary>Forms opened before the last StartProgram (by other tests), which Shown leaves out.</summary>
        static Form[] before = new Form[0];

        /// <summary>The newest open form of type T if it is shown (or, with hidden, if it has a window at all).</summary>
        public static T Shown<T>(bool hidden = false) where T : Form
        {
            T form = null;
            try { form = Application.OpenForms.OfType<T>().LastOrDefault(f => f.IsHandleCreated && !f.IsDisposed && !before.Contains(f)); } catch (InvalidOperationException) { }
            if (form == null || hidden)
                return form;
            try { return (bool)form.Invoke((Func<bool>)(() => form.Visible)) ? form : null; } catch (Exception) { return null; }
        }

        public static string Open()
        {
            try { return string.Join(", ", Application.OpenForms.Cast<Form>().Select(f => f.GetType().Name + (f.Visible ? "" : " hidden") + (f.Enabled ? "" : " disabled") + " " + f.Text)); }
            catch (Exception e) { return e.Message; }
        }

        /// <summary>Runs Program.Main on a new UI thread, with Program's data and the settings as a new process has them.</summary>
        public static Thread StartProgram()
        {
            before = Application.OpenForms.Cast<Form>().ToArray();
            Set("account", new Account());
            Set("contact", new ContactStore());
            Set("GroupList", new System.Collections.Specialized.StringCollection());
            Set("configInfo", null);
            Settings.Reload();
            Thread main = new Thread(() => Call(Program, "Main"));
            main.SetApartmentState(ApartmentState.STA);
            main.IsBackground = true;
            main.Start();
            return main;
        }
    }

    public class StartTests
    {
        private Thread run;

        /// <summary>The nickname page of the first-run wizard, once Load has laid it out.</summary>
        private static FrmSettingPreference Wizard()
        {
            FrmSettingPreference pref = App.Shown<FrmSettingPreference>();
            return pref != null && (bool)pref.Invoke((Func<bool>)(() => Get<Control>(pref, "grNorlefen").Visible
                && !Get<TreeView>(pref, "tvSettings").Visible && Get<Button>(pref, "btNextFirstTime").Visible)) ? pref : null;
        }

        private void Exit(FrmMain main)
        {
            main.BeginInvoke((MethodInvoker)(() => Get<ToolStripMenuItem>(main, "miExit").PerformClick()));
            Assert.True(run.Join(20000), "File > Exit ends the program; open: " + App.Open());
        }

        [Fact]
        public void Start_WithoutConfigShowsPreferences_WithOneTheMainWindowLoadsIt()
        {
            try
            {
                string dir = App.NewFolder("StartTests");
                run = App.StartProgram();
                FrmSettingPreference pref = Until(Wizard, "the first-run page of Preferences");
                // Typed again until it stays: Mono can run this while Load still fills the page.
                Until(() => (bool)pref.Invoke((Func<bool>)(() =>
                {
                    bool kept = Get<TextBox>(pref, "txtNickName").Text == "Neo" && Get<Button>(pref, "btNextFirstTime").Enabled;
                    Get<TextBox>(pref, "txtNickName").Text = "Neo";
                    return kept;
                })) ? pref : null, "the nickname to stay typed");
                pref.BeginInvoke((MethodInvoker)(() => Get<Button>(pref, "btNextFirstTime").PerformClick()));
                FrmAccountManager manager = Until(() => App.Shown<FrmAccountManager>(), "the account manager after Next");
                FrmMain main = Until(() => App.Shown<FrmMain>(true), "the main window");
                Until(() => pref.IsHandleCreated ? null : pref, "Preferences to close");
                Thread.Sleep(500);
                main.Invoke((MethodInvoker)delegate
                {
                    manager.Close();
                    main.Size = new Size(321, 543);
                    main.Location = new Point(31, 17);
                });
                Exit(main);
                Assert.True(File.Exists(Path.Combine(dir, "config.xml")));
                App.Settings.Reload();
                Assert.Equal(new Size(321, 543), App.Settings["FormSize"]);
                Assert.Equal(new Point(31, 17), App.Settings["FormLocation"]);
                // Settings the run never changed keep their values (Mono wrote them empty).
                Assert.DoesNotContain(App.Settings.Properties.Cast<SettingsProperty>(), p => "".Equals(App.Settings[p.Name]));

                run = App.StartProgram();
                main = Until(() => App.Shown<FrmMain>(), "the main window at the second start");
                Until(() => (string)main.Invoke((Func<string>)(() => main.lbUser.Text)) == "Neo" ? main : null, "the saved nickname on the main window");
                main.Invoke((MethodInvoker)delegate
                {
                    Assert.Null(App.Shown<FrmSettingPreference>());
                    Assert.Equal(1, App.Config.Count);
                    Assert.Equal(new Size(321, 543), main.Size);
                });
                Exit(main);
            }
            finally
            {
                // A program left running by a failure is ended, so the runner can exit.
                FrmMain left = App.Shown<FrmMain>(true);
                if (run != null && run.IsAlive && left != null)
                    try { left.Invoke((MethodInvoker)Application.ExitThread); } catch (Exception) { }
            }
        }
    }
}
