using System;

namespace OpenNETCF.Runtime.InteropServices 
{

	/// <summary>
	/// Identifies how to marshal parameters or fields of a user defined marshaler.
	/// </summary>
	public sealed class CustomMarshalAsAttribute : System.Attribute
	{
			public int SizeConst;			// '= 0
			public string SizeField;		// '= ""
			public int ArraySize;			// '= 0

	}
}
