using System;
using System.Drawing;
using OpenNETCF.Runtime.InteropServices;
using OpenNETCF.Drawing.Drawing2D;

namespace OpenNETCF.Drawing
{
	/// <summary>
	/// Owns a native pen handle. Dispose deletes it once and zeroes it, so later calls do nothing.
	/// </summary>
	public class PenEx : IDisposable
	{
		Color color;
		Drawing2D.DashStyle penStyle;
		int width;
		internal IntPtr hPen;

		public PenEx(Color color, Drawing2D.DashStyle style, int width)
		{
			this.color = color;
			this.penStyle = style;
			this.width = width;
			hPen = GDIPlus.CreatePen((int)style, width, ColorTranslator.ToWin32(color));
		}

		/// <summary>
		/// A one-pixel pen, since the style constructor sets width 1.
		/// </summary>
		public PenEx(Color color)
			: this(color, Drawing2D.DashStyle.Solid)
		{
		}

		public PenEx(Color color, Int32 width)
		{
			this.color = color;
			this.penStyle = Drawing2D.DashStyle.Solid;
			this.width = width;
			hPen = GDIPlus.CreatePen((int)this.penStyle, width, ColorTranslator.ToWin32(color));
		}

		public PenEx(Color color, Drawing2D.DashStyle style)
		{
			this.color = color;
			this.penStyle = style;
			this.width = 1;
			hPen = GDIPlus.CreatePen((int)style, width, ColorTranslator.ToWin32(color));
		}

		/// <summary>
		/// The setters change only the stored values. hPen keeps the values given to the
		/// constructor.
		/// </summary>
		public Color Color
		{
			get { return color; }
			set { color = value; }
		}

		public Drawing2D.DashStyle DashStyle
		{
			get { return penStyle; }
			set { penStyle = value; }
		}

		public int Width
		{
			get { return width; }
			set { width = value; }
		}

		~PenEx()
		{
			Dispose();
		}

		public void Dispose()
		{
			if (hPen != IntPtr.Zero)
			{
				GDIPlus.DeleteObject(hPen);
				hPen = IntPtr.Zero;
			}
			// After an explicit Dispose the finalizer is skipped, so the handle is never deleted
			// twice.
			GC.SuppressFinalize(this);
		}
	}
}
