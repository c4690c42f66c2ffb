// Stand-in for the OpenNETCF Smart Device Framework members that the library and the program use
// and 003_OpenNETCF does not hold. Written from their callers; the work is done for real with
// System.Drawing and Windows Forms.
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace OpenNETCF.Windows.Forms
{
    /// <summary>
    /// A button that shows its BackgroundImage stretched over it and a border: SelectedBorderColor
    /// while it has the focus, ActiveBorderColor while pressed, BorderColor otherwise; an empty
    /// colour draws no border.
    /// </summary>
    public class Button2 : Button
    {
        private bool pressed;

        public Button2()
        {
            BackgroundImageLayout = ImageLayout.Stretch;
        }

        public Color ActiveBorderColor { get; set; }

        public Color BorderColor { get; set; }

        public Color SelectedBorderColor { get; set; }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            pressed = true;
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            pressed = false;
            base.OnMouseUp(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Color border = pressed ? ActiveBorderColor : Focused ? SelectedBorderColor : BorderColor;
            if (border.IsEmpty)
            {
                return;
            }
            using (Pen pen = new Pen(border))
            {
                e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
            }
        }
    }

    /// <summary>
    /// The framework's group box, under the name the skin code looks for.
    /// </summary>
    public class GroupBox : System.Windows.Forms.GroupBox
    {
    }
}

namespace OpenNETCF.WindowsCE
{
    public static class DeviceManagement
    {
        /// <summary>
        /// The device's id: here a hash of this machine's id (its machine name where it has none),
        /// so it stays the same from run to run.
        /// </summary>
        public static string GetDeviceID()
        {
            string machine = File.Exists("/etc/machine-id") ? File.ReadAllText("/etc/machine-id").Trim() : Environment.MachineName;
            using (MD5 md5 = MD5.Create())
            {
                return BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(machine))).Replace("-", "");
            }
        }
    }
}

namespace OpenNETCF.WindowsMobile
{
    /// <summary>
    /// The vibration calls of the phone's shell (aygshell).
    /// </summary>
    public static class NativeMethods
    {
        [DllImport("aygshell.dll")]
        public static extern int VibratePlay(int cvn, IntPtr rgvn, uint fRepeat, uint dwTimeout);

        [DllImport("aygshell.dll")]
        public static extern int VibrateStop();

        [DllImport("aygshell.dll", EntryPoint = "VibrateGetDeviceCaps")]
        private static extern int VibrateGetDeviceCapsNative(int caps);

        public static int VibrateGetDeviceCaps(Enum caps)
        {
            return VibrateGetDeviceCapsNative(Convert.ToInt32(caps));
        }
    }
}

namespace OpenNETCF.Drawing.Drawing2D
{
    /// <summary>
    /// Pen styles, with the native pen style numbers.
    /// </summary>
    public enum DashStyle
    {
        Solid = 0
    }
}

namespace OpenNETCF.Drawing
{
    /// <summary>
    /// Pen handles: each handle stands for a System.Drawing pen until it is deleted.
    /// </summary>
    public static class GDIPlus
    {
        public static IntPtr CreatePen(int style, int width, int color)
        {
            Pen pen = new Pen(ColorTranslator.FromWin32(color), width);
            pen.DashStyle = (System.Drawing.Drawing2D.DashStyle)style;
            return GCHandle.ToIntPtr(GCHandle.Alloc(pen));
        }

        public static bool DeleteObject(IntPtr handle)
        {
            GCHandle pen = GCHandle.FromIntPtr(handle);
            ((Pen)pen.Target).Dispose();
            pen.Free();
            return true;
        }
    }
}
