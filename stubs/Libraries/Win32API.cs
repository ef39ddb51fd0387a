// Stand-in for the program's Win32API wrapper over user32 (window search and messages): it answers for the windows of the stand-in Skype client (libSkype.cs), the only windows the program looks for.
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;

namespace GARVAVIK.BaseModule
{
    /// <summary>
    /// Windows' user32 cannot be had: the calls work on the windows of StandInWindow. A window
    /// that is not there gives IntPtr.Zero, false or zero, as user32 does for a bad handle.
    /// </summary>
    public static class Win32API
    {
        public const uint WM_SETTEXT = 0x000C;
        private const uint WM_LBUTTONUP = 0x0202;

        public enum Message : uint
        {
            WM_CLOSE = 0x0010
        }

        public delegate bool Win32Callback(IntPtr hWnd, IntPtr lParam);

        /// <summary>The first top-level window of the class; the caption is not looked at.</summary>
        public static IntPtr FindWindowNullWindowCaption(string className, int windowName)
        {
            return StandInWindow.Find(null, IntPtr.Zero, className);
        }

        /// <summary>The first child of parent after childAfter (Zero: from the start) of the class.</summary>
        public static IntPtr FindWindowEx(IntPtr parent, IntPtr childAfter, string className, IntPtr windowName)
        {
            StandInWindow p = StandInWindow.Of(parent);
            return p == null ? IntPtr.Zero : StandInWindow.Find(p, childAfter, className);
        }

        public static bool IsWindowVisible(IntPtr hWnd)
        {
            StandInWindow w = StandInWindow.Of(hWnd);
            return w != null && w.Visible;
        }

        /// <summary>WM_CLOSE closes the window.</summary>
        public static IntPtr SendMessage(IntPtr hWnd, uint msg, int wParam, int lParam)
        {
            StandInWindow w = StandInWindow.Of(hWnd);
            if (w != null && msg == (uint)Message.WM_CLOSE)
                w.Close();
            return IntPtr.Zero;
        }

        /// <summary>WM_SETTEXT sets the window's text (a caption, or the text of an edit or combo box).</summary>
        public static IntPtr SendMessage(IntPtr hWnd, uint msg, int wParam, string lParam)
        {
            StandInWindow w = StandInWindow.Of(hWnd);
            if (w == null || msg != WM_SETTEXT)
                return IntPtr.Zero;
            w.Text = lParam ?? "";
            return (IntPtr)1;
        }

        /// <summary>A button-up on an enabled button clicks it; button-down and BM_SETSTATE change nothing here.</summary>
        public static IntPtr SendMessage(IntPtr hWnd, uint msg, int wParam, IntPtr lParam)
        {
            StandInWindow w = StandInWindow.Of(hWnd);
            if (w != null && msg == WM_LBUTTONUP && w.Enabled && w.Clicked != null)
                w.Clicked();
            return IntPtr.Zero;
        }

        /// <summary>Returns whether the window was disabled before.</summary>
        public static bool EnableWindow(IntPtr hWnd, bool enable)
        {
            StandInWindow w = StandInWindow.Of(hWnd);
            if (w == null)
                return false;
            bool wasDisabled = !w.Enabled;
            w.Enabled = enable;
            return wasDisabled;
        }

        /// <summary>The newest visible top-level window.</summary>
        public static IntPtr GetForegroundWindow()
        {
            return StandInWindow.Foreground();
        }

        /// <summary>Copies at most maxCount - 1 characters of the window's text; returns how many.</summary>
        public static int GetWindowText(IntPtr hWnd, StringBuilder text, int maxCount)
        {
            StandInWindow w = StandInWindow.Of(hWnd);
            string t = w == null ? "" : w.Text;
            if (t.Length > maxCount - 1)
                t = t.Substring(0, Math.Max(0, maxCount - 1));
            text.Append(t);
            return t.Length;
        }

        /// <summary>Calls back for every child and grandchild until the callback returns false; true when it ran to the end.</summary>
        public static bool EnumChildWindows(IntPtr parent, Win32Callback callback, ref IntPtr lParam)
        {
            StandInWindow p = StandInWindow.Of(parent);
            if (p == null)
                return false;
            foreach (StandInWindow child in p.Descendants())
                if (!callback(child.Handle, lParam))
                    return false;
            return true;
        }
    }

    /// <summary>A window of a stand-in program: class, text, state, children, and what a click or a close does.</summary>
    internal class StandInWindow
    {
        private static readonly List<StandInWindow> open = new List<StandInWindow>();
        private static int lastHandle = 0x10000;

        internal readonly IntPtr Handle;
        internal readonly string ClassName;
        internal readonly StandInWindow Parent;
        internal readonly List<StandInWindow> Children = new List<StandInWindow>();
        internal string Text;
        internal bool Visible = true, Enabled = true;
        internal Action Clicked;
        /// <summary>What WM_CLOSE does; without it the window is destroyed.</summary>
        internal Action Closing;

        internal StandInWindow(StandInWindow parent, string className, string text, Action clicked)
        {
            Handle = (IntPtr)Interlocked.Increment(ref lastHandle);
            Parent = parent;
            ClassName = className;
            Text = text;
            Clicked = clicked;
            lock (open)
            {
                open.Add(this);
                if (parent != null)
                    parent.Children.Add(this);
            }
        }

        internal void Close()
        {
            if (Closing != null)
                Closing();
            else
                Destroy();
        }

        internal void Destroy()
        {
            lock (open)
            {
                foreach (StandInWindow child in Children.ToArray())
                    child.Destroy();
                open.Remove(this);
                if (Parent != null)
                    Parent.Children.Remove(this);
            }
        }

        internal List<StandInWindow> Descendants()
        {
            List<StandInWindow> all = new List<StandInWindow>();
            lock (open)
                foreach (StandInWindow child in Children)
                {
                    all.Add(child);
                    all.AddRange(child.Descendants());
                }
            return all;
        }

        internal static StandInWindow Of(IntPtr handle)
        {
            lock (open)
                return open.Find(w => w.Handle == handle);
        }

        /// <summary>The first window of the class among parent's children (null: the top-level windows) after the window 'after'.</summary>
        internal static IntPtr Find(StandInWindow parent, IntPtr after, string className)
        {
            lock (open)
            {
                List<StandInWindow> list = parent == null ? open.FindAll(w => w.Parent == null) : parent.Children;
                int i = after == IntPtr.Zero ? 0 : list.FindIndex(w => w.Handle == after) + 1;
                if (after != IntPtr.Zero && i == 0)
                    return IntPtr.Zero;
                for (; i < list.Count; i++)
                    if (className == null || string.Equals(list[i].ClassName, className, StringComparison.OrdinalIgnoreCase))
                        return list[i].Handle;
            }
            return IntPtr.Zero;
        }

        internal static IntPtr Foreground()
        {
            lock (open)
            {
                StandInWindow w = open.FindLast(x => x.Parent == null && x.Visible);
                return w == null ? IntPtr.Zero : w.Handle;
            }
        }
    }
}
