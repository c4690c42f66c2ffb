using System.Drawing;
using System.Windows.Forms;

namespace GalveRio
{
    /// <summary>
    /// A frame panel that draws its BStyle as its border: a line for FixedSingle, a sunken edge for
    /// Fixed3D, nothing for None.
    /// </summary>
    public class I8Frame : Panel
    {
        private BorderStyle m_bstyle = BorderStyle.None;

        public BorderStyle BStyle
        {
            get { return m_bstyle; }
            set
            {
                m_bstyle = value;
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle border = new Rectangle(0, 0, Width - 1, Height - 1);
            if (m_bstyle == BorderStyle.FixedSingle)
            {
                using (Pen pen = new Pen(ForeColor))
                {
                    e.Graphics.DrawRectangle(pen, border);
                }
            }
            else if (m_bstyle == BorderStyle.Fixed3D)
            {
                ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.Sunken);
            }
        }
    }
}
