using System;

namespace OpenNETCF.WindowsMobile
{
	/// <summary>
	/// Provides software access to the vibration mechanism by using the Windows Mobile Vibrate API.
	/// </summary>
	/// <example>
	/// <para>
	/// This example demonstrates how to begin vibrating indefinitely (until stopped) by using the Vibrate.Play method.
	/// <code>
	/// 
	/// public void OnLoad()
	/// {
	///		Vibrate.Play();
	///  }
	/// </code>
	/// </para>
	/// </example>
	public class Vibrate
	{
		/// <summary>
		/// Enumerator VibrationCapabilities specifies whether the hardware vibration device supports amplitude, frequency, or does not support settings.
		/// </summary>
		/// <example>
		/// <para>
		/// PLEASE NOTE, this enumerator is usually not called manually. 
		/// </para>
		/// </example>
		public enum VibrationCapabilities : int
		{
			/// <summary>
			/// Amplitude is the measurement of an alternating quantity taken between the peak or maximum value and the crest or zero value
			/// </summary>
			Amplitude = 0,
			/// <summary>
			/// Frequency is the number of complete sets oscillations in a second
			/// </summary>
			Frequency = 1
		}

		#region Constructors
		/// <summary>
		/// Only static members are used, so no instance is created.
		/// </summary>
		private Vibrate()
		{
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// The Play method starts vibrating the device a hardware vibrator (if it is exists).
		/// </summary>
		public static bool Play()
		{
			// Per the class example, this vibrates until Stop is called. It returns true only when
			// the native call returns 0.
			int result = NativeMethods.VibratePlay(0, IntPtr.Zero, UInt32.MaxValue, UInt32.MaxValue);
			if (result != 0)
				return false;

			return true;
		}

		/// <summary>
		/// Stops VibratePlay from trying to vibrate the device.
		/// </summary>
		public static bool Stop()
		{
			int result = NativeMethods.VibrateStop();
			if (result != 0)
				return false;

			return true;
		}

		/// <summary>
		/// This method specifies whether the hardware vibration device supports amplitude or frequency control.
		/// </summary>
		public static int GetDeviceCaps(VibrationCapabilities caps)
		{
			return NativeMethods.VibrateGetDeviceCaps(caps);
		}
		#endregion
	} // class
} //name space
