using System;
using System.Drawing;
using System.Runtime.InteropServices;

/// <summary>
/// The native gradient fill that GradientFill.Fill calls, with its vertex and rectangle records.
/// </summary>
public class Win32Helper
{
    /// <summary>
    /// A corner of the gradient: its position and its colour, each channel in 16 bits.
    /// </summary>
    public struct TRIVERTEX
    {
        public int x;
        public int y;
        public ushort Red;
        public ushort Green;
        public ushort Blue;
        public ushort Alpha;

        public TRIVERTEX(int x, int y, Color color)
        {
            this.x = x;
            this.y = y;
            Red = (ushort)(color.R << 8);
            Green = (ushort)(color.G << 8);
            Blue = (ushort)(color.B << 8);
            Alpha = (ushort)(color.A << 8);
        }
    }

    /// <summary>
    /// A rectangle given by the indexes of its upper-left and lower-right vertices.
    /// </summary>
    public struct GRADIENT_RECT
    {
        public uint UpperLeft;
        public uint LowerRight;

        public GRADIENT_RECT(uint upperLeft, uint lowerRight)
        {
            UpperLeft = upperLeft;
            LowerRight = lowerRight;
        }
    }

    [DllImport("coredll.dll", SetLastError = true)]
    public static extern bool GradientFill(IntPtr hdc, TRIVERTEX[] pVertex, uint dwNumVertex, GRADIENT_RECT[] pMesh, uint dwNumMesh, uint dwMode);
}
