/*
 * Represents a signed rational value, laid out sequentially for marshaling as an Int32 numerator
 * followed by a UInt32 denominator. The one-argument constructor makes a whole number, so new
 * SRational(5) prints 5/1; a default instance has denominator 0 and prints 0/0.
 */
using System;

using System.Runtime.InteropServices;

namespace OpenNETCF.Drawing.Imaging
{
    [StructLayout(LayoutKind.Sequential)]
    [CLSCompliant(false)]
    public struct SRational
    {
        public Int32 Numerator;
        public UInt32 Denominator;

        #region .ctor

        public SRational( Int32 num1, UInt32 num2 )
        {
            this.Numerator = num1;
            this.Denominator = num2;
        }

        public SRational( Int32 val )
        {
            this.Numerator = val;
            this.Denominator = 1;
        }

        #endregion

        #region Methods

        public override Int32 GetHashCode()
        {
            // XORs the fields, which widens them to long, then truncates back to Int32 without
            // overflow checks.
            return unchecked( (Int32)( this.Numerator ^ this.Denominator ) );
        }

        public override string ToString()
        {
            return string.Format( "{0}/{1}", this.Numerator, this.Denominator );
        }

        #endregion
    }
}
