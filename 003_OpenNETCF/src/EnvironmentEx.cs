using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Threading;
using OpenNETCF;

/// <summary>
/// Wraps coredll calls to keep the device awake, detect the platform, and show or minimize a form's
/// window.
/// </summary>
public class EnvironmentEx
{
	/// <summary>
	/// These values are passed to ShowWindow as nCmdShow. ShowMaximized and Maximize share 3.
	/// </summary>
	private enum WindowShowStyle : int
	{
		/// <summary>Hides the window and activates another window.</summary>
		/// <remarks>See SW_HIDE</remarks>
		Hide = 0,
		/// <summary>Activates and displays a window. If the window is minimized 
		/// or maximized, the system restores it to its original size and 
		/// position. An application should specify this flag when displaying 
		/// the window for the first time.</summary>
		/// <remarks>See SW_SHOWNORMAL</remarks>
		ShowNormal = 1,
		/// <summary>Activates the window and displays it as a minimized window.</summary>
		/// <remarks>See SW_SHOWMINIMIZED</remarks>
		ShowMinimized = 2,
		/// <summary>Activates the window and displays it as a maximized window.</summary>    
		/// <remarks>See SW_SHOWMAXIMIZED</remarks>
		ShowMaximized = 3,
		/// <summary>Maximizes the specified window.</summary>
		/// <remarks>See SW_MAXIMIZE</remarks>
		Maximize = 3,
		/// <summary>Displays a window in its most recent size and position. 
		/// This value is similar to <see cref="EnvironmentEx.WindowShowStyle.ShowNormal"/>, except 
		/// the window is not actived.</summary>
		/// <remarks>See SW_SHOWNOACTIVATE</remarks>
		ShowNormalNoActivate = 4,
		/// <summary>Activates the window and displays it in its current size 
		/// and position.</summary>
		/// <remarks>See SW_SHOW</remarks>
		Show = 5,
		/// <summary>Minimizes the specified window and activates the next 
		/// top-level window in the Z order.</summary>
		/// <remarks>See SW_MINIMIZE</remarks>
		Minimize = 6,
		/// <summary>Displays the window as a minimized window. This value is 
		/// similar to <see cref="EnvironmentEx.WindowShowStyle.ShowMinimized"/>, except the 
		/// window is not activated.</summary>
		/// <remarks>See SW_SHOWMINNOACTIVE</remarks>
		ShowMinNoActivate = 7,
		/// <summary>Displays the window in its current size and position. This 
		/// value is similar to <see cref="EnvironmentEx.WindowShowStyle.Show"/>, except the 
		/// window is not activated.</summary>
		/// <remarks>See SW_SHOWNA</remarks>
		ShowNoActivate = 8,
		/// <summary>Activates and displays the window. If the window is 
		/// minimized or maximized, the system restores it to its original size 
		/// and position. An application should specify this flag when restoring 
		/// a minimized window.</summary>
		/// <remarks>See SW_RESTORE</remarks>
		Restore = 9,
		/// <summary>Sets the show state based on the SW_* value specified in the 
		/// STARTUPINFO structure passed to the CreateProcess function by the 
		/// program that started the application.</summary>
		/// <remarks>See SW_SHOWDEFAULT</remarks>
		ShowDefault = 10,
		/// <summary>Windows 2000/XP: Minimizes a window, even if the thread 
		/// that owns the window is hung. This flag should only be used when 
		/// minimizing windows from a different thread.</summary>
		/// <remarks>See SW_FORCEMINIMIZE</remarks>
		ForceMinimized = 11
	}

    [DllImport("coredll.dll")]
    public static extern void SystemIdleTimerReset();

	const int SPI_GETPLATFORMTYPE = 257;

	[DllImport("coredll")]
	static private extern bool SystemParametersInfo(
		int action, 
		int size, 
		byte[] buffer, 
		int winini
		);		

	[DllImport("coredll.dll", EntryPoint="SystemParametersInfo", SetLastError=true)]
	static private extern int SystemParametersInfoString(
		int uiAction,
		int uiParam, 
		StringBuilder pvParam, 
		int fWinIni);

	[DllImport("coredll.dll")]
	static private extern int ShowWindow(
		IntPtr hWnd, 
		int nCmdShow);

	

	/// <summary>
	/// Counts outstanding DisableDeviceSleep calls. The timer exists only while this is above zero.
	/// </summary>
	private int nDisableSleepCalls;

	private System.Threading.Timer preventSleepTimer = null;

	public EnvironmentEx()
	{
	}
	/// <summary>
	/// Calls may nest. Only the first creates the timer, and each call must be matched by one
	/// EnableDeviceSleep.
	/// </summary>
	public void DisableDeviceSleep()
	{
		nDisableSleepCalls++;
		if (nDisableSleepCalls == 1)
		{
			// The timer fires at once (due time 0), then every 30000 ms, which is 30 s, resetting
			// the idle timer so the device does not suspend.
			preventSleepTimer = new System.Threading.Timer(new TimerCallback(PokeDeviceToKeepAwake), null, 0, 30000);
		}
	}

	public void EnableDeviceSleep()
	{
		nDisableSleepCalls--;
		// The timer is released only when the last matching call arrives.
		if (nDisableSleepCalls == 0)
		{
			if (preventSleepTimer != null)
			{
				preventSleepTimer.Dispose();
				preventSleepTimer = null;
			}
		}
	}
	
    private void PokeDeviceToKeepAwake(object extra)
    {
        // This runs on a timer thread. A failure is dropped, and the poke is simply tried again at
        // the next tick.
        try
        {
            SystemIdleTimerReset();
        }
        catch (Exception)
        {
        }
    }

	/// <summary>
	/// Returns Unknown when the call fails, throws, or returns text naming neither platform.
	/// Matching is a lower-cased substring test.
	/// </summary>
	public static Platform PlatformName
	{
		get
		{
			try 
			{
				StringBuilder builder = new StringBuilder(256);
				// The buffer capacity (256) is passed as its size. A nonzero return means success.
				if (SystemParametersInfoString(SPI_GETPLATFORMTYPE,builder.Capacity,builder,0) != 0)
				{
					if(builder.ToString().ToLower().IndexOf("pocketpc") != -1 )
						return Platform.PocketPC;
					else if (builder.ToString().ToLower().IndexOf("smartphone") != -1 )
						return Platform.SmartPhone;
				}
			}
			catch
			{
			}
			return Platform.Unknown;
		}
	}

	public static void MinimizeApplication(Form form)
	{
		ShowWindow(form.Handle, (int)WindowShowStyle.Minimize);
	}

	public static void ShowApplication(Form form)
	{
		ShowWindow(form.Handle, (int)WindowShowStyle.Show);
	}
}
