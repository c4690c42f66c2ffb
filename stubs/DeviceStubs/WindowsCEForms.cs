// Stand-in for Microsoft.WindowsCE.Forms: the message window that the notification code derives
// from, and the window message it receives. Each window gets a handle of its own.
using System;
using System.Threading;

namespace Microsoft.WindowsCE.Forms
{
    public struct Message
    {
        public IntPtr HWnd { get; set; }

        public int Msg { get; set; }

        public IntPtr WParam { get; set; }

        public IntPtr LParam { get; set; }
    }

    public class MessageWindow
    {
        private static int lastHandle;
        private readonly IntPtr hwnd = new IntPtr(Interlocked.Increment(ref lastHandle));

        public IntPtr Hwnd
        {
            get { return hwnd; }
        }

        protected virtual void WndProc(ref Message m)
        {
        }
    }
}
