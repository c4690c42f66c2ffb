using System;

namespace OpenNETCF.Drawing.Imaging
{
    /// <summary>
    /// Plain holder for a bitmap's pixel layout; it checks and derives nothing, so callers must
    /// keep Width, Height, Stride and PixelFormat consistent.
    /// </summary>
    public class BitmapData
		{
			private int width;
			private int height;
			private int stride;
			/// <summary>
			/// Only the address is stored; this object never allocates or frees the pixel memory.
			/// </summary>
			private IntPtr scan0;
			private System.Drawing.Imaging.PixelFormat pixelFormat;
			//
			// 摘要:
			//     初始化 BitmapData 类的新实例。
			public BitmapData() { }

			//
			// 摘要:
			//     获取或设置 BitmapData 对象的像素格式。
			//
			// 返回结果:
			//     System.Drawing.Imaging.PixelFormat 值，指定 BitmapData
			//     的像素格式。
			public System.Drawing.Imaging.PixelFormat PixelFormat 
			{
				get 
				{
					return pixelFormat;
				}
				set 
				{
					pixelFormat = value;
				}
			}
			//
			// 摘要:
			//     获取或设置位图中第 0 行的第一个像素。
			//
			// 返回结果:
			//     表示位图中第 0 行的第一个像素的地址。
			public IntPtr Scan0 
			{
				get 
				{
					return scan0;
				}
				set 
				{
					scan0 = value;
				}
			}
			//
			// 摘要:
			//     获取或设置 BitmapData 对象的步幅宽度（也称为扫描宽度）。
			//
			// 返回结果:
			//     应为其设置 BitmapData 的步幅宽度的值。
			public int Stride 
			{
				get 
				{
					return stride;
				}
				set 
				{
					stride = value;
				}
			}
			//
			// 摘要:
			//     获取或设置 BitmapData 对象的像素宽度。
			//
			// 返回结果:
			//     应为其设置 BitmapData 的宽度的值。
			public int Width 
			{
				get 
				{
					return width;
				}
				set 
				{
					width = value;

				}
			}
			//
			// 摘要:
			//     获取或设置 BitmapData 对象的像素高度。
			//
			// 返回结果:
			//     应为其设置 BitmapData 的高度值。
			public int Height 
			{
				get 
				{
					return height;
				}
				set 
				{
					height = value;
				}
			}
		}
		


	}
