namespace OpenNETCF.Drawing.Imaging 
{
 using System;

public class ImageProperty
{

 /// <summary>
 /// ImageTag

 /// </summary>
 public ImageTag Id;

 /// <summary>
  /// Length of the Data

  /// </summary>
 public int Len;

 /// <summary>
 /// Type of the Data

 /// </summary>
 public TagType Type;

 /// <summary>
 /// Value of the Data

 /// </summary>
 protected object value;

  /// <summary>

  /// Convert the byte array into correct value

  /// </summary>

  /// <param name="data">The byte array to be converted</param>

  

  public void FromByteArray(byte[] data) 
  {
   switch (Type) 
   {
    case TagType.ASCII:
     value = System.Text.Encoding.ASCII.GetString(data, 0, Len);
     return;
    case TagType.UNDEFINED:
     value = data;
     return;
    case TagType.BYTE:
     value = data[0];
     break;
    case TagType.LONG:
     value = BitConverter.ToUInt32(data, 0);
     return;
    case TagType.SHORT:
     value = BitConverter.ToUInt16(data, 0);
     break;      
    case TagType.SLONG:
     value = BitConverter.ToInt32(data, 0);
     break;
    case TagType.RATIONAL:
     value = new Rational(BitConverter.ToUInt32(data, 0), BitConverter.ToUInt32(data, 4));
     break;
    case TagType.SRATIONAL:
     value = new SRational(BitConverter.ToInt32(data, 0), BitConverter.ToUInt32(data, 4));
     break;

   }   
  }

  /// <summary>
  /// Convert the value to byte array

  /// </summary>

  /// <returns>The byte array which in the format that correspond to the type</returns>

  public byte[] ToByteArray() 
  {
   byte[] data = null;
   switch (Type) 
   {
    case TagType.ASCII:
     data = System.Text.Encoding.ASCII.GetBytes((string) value);
     break;
    case TagType.UNDEFINED:
     data = (byte[]) value;
     break;
    case TagType.BYTE:
     data = new byte[1] {(byte)value};
     break;
    case TagType.LONG:
     data = BitConverter.GetBytes((uint) value);
     break;
    case TagType.SHORT:
     data = BitConverter.GetBytes((UInt16) value);
     break;      
    case TagType.SLONG:
     data = BitConverter.GetBytes((int) value);
     break;
    case TagType.RATIONAL:
     data = new byte[8];
     Buffer.BlockCopy(BitConverter.GetBytes( ((Rational)value).Numerator  ), 0, data, 0, 4);
     Buffer.BlockCopy(BitConverter.GetBytes( ((Rational)value).Denominator), 0, data, 4, 4);
     break;
    case TagType.SRATIONAL:
     data = new byte[8];
     Buffer.BlockCopy(BitConverter.GetBytes(((SRational)value).Numerator  ), 0, data, 0, 4);
     Buffer.BlockCopy(BitConverter.GetBytes(((SRational)value).Denominator), 0, data, 4, 4);
     break;

   }

   return data;
  }

  /// <summary>
  /// Provide virtual GetValue method for every property

  /// </summary>
  /// <returns>The value of the Image Property</returns>
  public virtual object GetValue() 
  {
   return value;      
  }
 }
}
