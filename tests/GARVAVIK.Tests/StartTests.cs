using System;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace GARVAVIK.Tests
{
    /// <summary>Reflection and waiting helpers for the start, preferences and account tests.</summary>
    static class App
    {
        public const BindingFlags All = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        public static readonly Type Program = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
        public static ApplicationSettingsBase Settings =>
            (ApplicationSettingsBase)typeof(FrmMain).Assembly.GetType("GARVAVIK.Properties.Settings").GetProperty("Default").GetValue(null);

        public static object Get(string member) => Program.GetField(member).GetValue(null);
        public static void Set(string member, object value) => Program.GetField(member).SetValue(null, value);
        public static object Call(object target, string method, params object[] args) =>
            (target as Type ?? target.GetType()).GetMethod(method, All).Invoke(target is Type ? null : target, args);
        public static T F<T>(object o, string field) => (T)o.GetType().GetField(field, All).GetValue(o);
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

        public static T Until<T>(Func<T> get, string what) where T : class
        {
            for (DateTime end = DateTime.Now.AddSeconds(20); ; Thread.Sleep(100))
            {
                T value = get();
                if (value != null)
                    return value;
                Assert.True(DateTime.Now < end, "timed out waiting for " + what);
            }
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

        public static Thread StartProgram()
        {
            before = Application.OpenForms.Cast<Form>().ToArray();
            Thread main = new Thread(() => Program.GetMethod("Main", All).Invoke(null, null));
            main.SetApartmentState(ApartmentState.STA);
            main.IsBackground = true;
            main.Start();
            return main;
        }
    }

    public class StartTests
    {
        [Fact]
        public void Start_WithoutConfigShowsPreferences_WithOneTheMainWindowLoadsIt()
        {
            string dir = App.NewFolder("StartTests");
            // As in a new process: no accounts, contacts or groups from the tests before.
            App.Set("account", new Account());
            App.Set("contact", new ContactStore());
            App.Set("GroupList", new System.Collections.Specialized.StringCollection());
            Thread run = App.StartProgram();
            FrmSettingPreference pref = App.Until(() => App.Shown<FrmSettingPreference>(), "Preferences at the first start");
            App.Until(() => (bool)pref.Invoke((Func<bool>)(() => App.F<Control>(pref, "grNorlefen").Visible)) ? pref : null, "the first-run page");
            pref.Invoke((MethodInvoker)delegate
            {
                Assert.False(App.F<TreeView>(pref, "tvSettings").Visible);
                App.F<TextBox>(pref, "txtNickName").Text = "Neo";
                App.F<Button>(pref, "btNextFirstTime").PerformClick();
            });
            FrmAccountManager manager = App.Until(() => App.Shown<FrmAccountManager>(), "the account manager after Next");
            FrmMain main = App.Until(() => App.Shown<FrmMain>(true), "the main window");
            App.Until(() => pref.IsHandleCreated ? null : pref, "Preferences to close");
            Thread.Sleep(500);
            main.Invoke((MethodInvoker)delegate
            {
                manager.Close();
                main.Size = new Size(321, 543);
                main.Location = new Point(31, 17);
                App.F<ToolStripMenuItem>(main, "miExit").PerformClick();
            });
            Assert.True(run.Join(20000), "File > Exit ends the first run; open: " + App.Open());
            Assert.True(File.Exists(Path.Combine(dir, "config.xml")));
            App.Settings.Reload();
            Assert.Equal(new Size(321, 543), App.Settings["FormSize"]);
            Assert.Equal(new Point(31, 17), App.Settings["FormLocation"]);

            App.Set("configInfo", null);
            run = App.StartProgram();
            main = App.Until(() => App.Shown<FrmMain>(), "the main window at the second start");
            App.Until(() => (string)main.Invoke((Func<string>)(() => main.lbUser.Text)) == "Neo" ? main : null, "the saved nickname on the main window");
            main.Invoke((MethodInvoker)delegate
            {
                Assert.Null(App.Shown<FrmSettingPreference>());
                Assert.Equal(1, App.Config.Count);
                Assert.Equal(new Size(321, 543), main.Size);
                App.F<ToolStripMenuItem>(main, "miExit").PerformClick();
            });
            Assert.True(run.Join(20000), "File > Exit ends the second run; open: " + App.Open());
        }
    }
}
