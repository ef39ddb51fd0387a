// Stand-in for the program's Win32API wrapper over user32 (window search and messages to the Skype client's windows): no such windows exist here.
using System;
using System.Text;

namespace GARVAVIK.BaseModule
{
    /// <summary>
    /// Windows' user32 cannot be had, and no Skype client window is running, so every search
    /// finds no window (IntPtr.Zero) and every call on a window does nothing (false / zero).
    /// </summary>
    public static class Win32API
    {
        public const uint WM_SETTEXT = 0x000C;

        public enum Message : uint
        {
            WM_CLOSE = 0x0010
        }

        public delegate bool Win32Callback(IntPtr hWnd, IntPtr lParam);

        public static IntPtr FindWindowNullWindowCaption(string className, int windowName)
        {
            return IntPtr.Zero;
        }

        public static IntPtr FindWindowEx(IntPtr parent, IntPtr childAfter, string className, IntPtr windowName)
        {
            return IntPtr.Zero;
        }

        public static bool IsWindowVisible(IntPtr hWnd)
        {
            return false;
        }

        public static IntPtr SendMessage(IntPtr hWnd, uint msg, int wParam, int lParam)
        {
            return IntPtr.Zero;
        }

        public static IntPtr SendMessage(IntPtr hWnd, uint msg, int wParam, string lParam)
        {
            return IntPtr.Zero;
        }

        public static IntPtr SendMessage(IntPtr hWnd, uint msg, int wParam, IntPtr lParam)
        {
            return IntPtr.Zero;
        }

        public static bool EnableWindow(IntPtr hWnd, bool enable)
        {
            return false;
        }

        public static IntPtr GetForegroundWindow()
        {
            return IntPtr.Zero;
        }

        /// <summary>Copies the window's title into text; no window has one, so nothing is copied.</summary>
        public static int GetWindowText(IntPtr hWnd, StringBuilder text, int maxCount)
        {
            return 0;
        }

        /// <summary>Calls back once per child window; there are none.</summary>
        public static bool EnumChildWindows(IntPtr parent, Win32Callback callback, ref IntPtr lParam)
        {
            return false;
        }
    }
}
