using System;

namespace OpenNETCF.Win32
{
	/// <summary>
	/// The 14-byte BMP file header: Type at 0, Size at 2, OffBits at 10, with bytes 6 to 9 reserved
	/// and zero.
	/// </summary>
	public class BitmapFileHeader
	{
		byte[] data;

		public BitmapFileHeader()
		{
			data = new byte[14];
		}

		public Int16 Type
		{
			get { return BitConverter.ToInt16(data, 0); }
			set { BitConverter.GetBytes(value).CopyTo(data, 0); }
		}

		public Int32 Size
		{
			get { return BitConverter.ToInt32(data, 2); }
			set { BitConverter.GetBytes(value).CopyTo(data, 2); }
		}

		public Int32 OffBits
		{
			get { return BitConverter.ToInt32(data, 10); }
			set { BitConverter.GetBytes(value).CopyTo(data, 10); }
		}

		public byte[] Data
		{
			// Returns the live buffer, so writing to it changes the properties.
			get { return data; }
		}
	}
}
