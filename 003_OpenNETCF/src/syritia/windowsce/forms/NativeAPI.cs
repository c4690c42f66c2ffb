using System;
using System.Runtime.InteropServices;

namespace syritia.windowsce.forms
{
    /// <summary>
    /// The notification events that the shell sends in a WM_NOTIFY.
    /// </summary>
    public enum SHNN
    {
        LINKSEL = -1000,
        DISMISS = -1001,
        SHOW = -1002,
        NAVPREV = -1003,
        NAVNEXT = -1004
    }

    /// <summary>
    /// The record behind a WM_NOTIFY from the shell: idFrom is the notification's id, and union1
    /// holds the link that was chosen, for LINKSEL.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct NMSHN
    {
        public IntPtr hwndFrom;
        public int idFrom;
        public SHNN code;
        public IntPtr lParam;
        public int dwReturn;
        public IntPtr union1;
    }

    /// <summary>
    /// A soft key of a notification: its title and the command it sends to the sink window.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    internal struct SOFTKEYNOTIFY
    {
        public string pszTitle;
        public IntPtr wpCmd;
        public uint grfFlags;
    }

    /// <summary>
    /// A notification as the shell takes it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    internal struct SHNOTIFICATIONDATA
    {
        public uint cbStruct;
        public uint dwID;
        public int npPriority;
        public uint csDuration;
        public IntPtr hicon;
        public uint grfFlags;
        public Guid clsid;
        public IntPtr hwndSink;
        public string pszHTML;
        public string pszTitle;
        public IntPtr lParam;
        public SOFTKEYNOTIFY leftSoftKey;
        public SOFTKEYNOTIFY rightSoftKey;
        public string pszTodaySK;
        public string pszTodayExec;
    }

    /// <summary>
    /// The window messages that the sink window takes, and the shell's notification calls.
    /// </summary>
    internal class NativeAPI
    {
        public const int WM_NOTIFY = 0x004E;
        public const int WM_COMMAND = 0x0111;

        /// <summary>
        /// The notification shows with soft keys (SHNF_HASMENU) and stays until a key hides it.
        /// </summary>
        public const uint SHNF_HASMENU = 0x00000040;
        public const int SHNP_INFORM = 0x1B1;

        [DllImport("aygshell.dll")]
        public static extern int SHNotificationAdd(ref SHNOTIFICATIONDATA data);

        [DllImport("aygshell.dll")]
        public static extern int SHNotificationRemove(ref Guid clsid, uint dwID);
    }
}
