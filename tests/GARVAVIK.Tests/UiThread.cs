// The UI thread that the main-window and network test classes make and drive FrmMain on: a hidden form's message loop on an STA
// thread, with the helpers that run code there, call private members and wait.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace GARVAVIK.Tests
{
    static class UiThread
    {
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        public static Form Pump;
        public static Thread PumpThread;
        /// <summary>Caption and texts of the modal boxes closed so far.</summary>
        public static readonly List<string> Boxes = new List<string>();
        /// <summary>Answers a modal box itself (true) before it would be closed.</summary>
        public static Func<Form, bool> Answer = f => false;

        /// <summary>From now on the modal boxes of type T are answered by answer, not closed.</summary>
        public static void AnswerWith<T>(Action<T> answer) where T : Form
        {
            Answer = f => { if (f is T) answer((T)f); return f is T; };
        }

        /// <summary>Starts the thread once; with closeBoxes, modal boxes are closed (their texts kept) as a user would.</summary>
        public static void StartUi(bool closeBoxes = true)
        {
            lock (Boxes)
            {
                if (Pump != null)
                    return;
                ManualResetEvent ready = new ManualResetEvent(false);
                PumpThread = new Thread(() =>
                {
                    Pump = new Form();
                    IntPtr handle = Pump.Handle;
                    System.Windows.Forms.Timer closer = new System.Windows.Forms.Timer { Interval = 100 };
                    closer.Tick += delegate
                    {
                        foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray())
                        {
                            if (Answer(f))
                                continue;
                            lock (Boxes)
                                Boxes.Add(Texts(f));
                            f.Close();
                        }
                    };
                    if (closeBoxes)
                        closer.Start();
                    ready.Set();
                    Application.Run();
                }) { IsBackground = true };
                PumpThread.SetApartmentState(ApartmentState.STA);
                PumpThread.Start();
                ready.WaitOne();
            }
        }

        /// <summary>"caption: " and the form's string fields.</summary>
        public static string Texts(Form f)
        {
            return f.Text + ": " + string.Join(" ", f.GetType().GetFields(Any).Where(x => x.FieldType == typeof(string)).Select(x => (string)x.GetValue(f)));
        }

        /// <summary>A main window on empty configuration, accounts and contacts kept in dir, with the group "Others"; run on the pump.</summary>
        public static FrmMain NewMain(string dir)
        {
            Type program = typeof(FrmMain).Assembly.GetType("GARVAVIK.Program");
            program.GetField("PathApp").SetValue(null, dir);
            program.GetField("configInfo").SetValue(null, new ConfigInfo());
            program.GetField("account").SetValue(null, new Account());
            program.GetField("contact").SetValue(null, new ContactStore());
            System.Collections.Specialized.StringCollection groups = (System.Collections.Specialized.StringCollection)program.GetField("GroupList").GetValue(null);
            if (!groups.Contains("Others"))
                groups.Add("Others");
            FrmMain m = new FrmMain();
            IntPtr handle = m.Handle;
            m.formSettingPreference.InitializeConfig();
            return m;
        }

        public static T Ui<T>(Func<T> f) { return (T)Pump.Invoke(f); }
        public static void Ui(Action a) { Pump.Invoke(a); }
        /// <summary>Calls a method of o, or a static one of o when o is a Type.</summary>
        public static object Call(object o, string method, params object[] args)
        {
            return (o as Type ?? o.GetType()).GetMethods(Any).First(m => m.Name == method && m.GetParameters().Length == args.Length).Invoke(o is Type ? null : o, args);
        }
        public static object Get(object o, string field) { return o.GetType().GetField(field, Any).GetValue(o); }
        public static T Get<T>(object o, string field) { return (T)Get(o, field); }

        /// <summary>Waits until done, run on the UI thread, is true.</summary>
        public static bool Wait(Func<bool> done, int seconds = 10) { return Poll(() => Ui(done), seconds); }

        /// <summary>Waits for a value from get, run on the calling thread (as for the forms of another UI thread); fails the test, naming what, without one.</summary>
        public static T Until<T>(Func<T> get, string what) where T : class
        {
            T value = null;
            Assert.True(Poll(() => (value = get()) != null, 20), "timed out waiting for " + what);
            return value;
        }

        static bool Poll(Func<bool> done, int seconds)
        {
            for (DateTime end = DateTime.Now.AddSeconds(seconds); DateTime.Now < end; Thread.Sleep(50))
                if (done())
                    return true;
            return false;
        }
    }
}
