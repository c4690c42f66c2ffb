/*
 * Starts a Windows CE process by calling CreateProcess in Coredll.dll. The public overload passes
 * no attribute pointers, no handle inheritance, zero creation flags, no environment, directory or
 * startup info, and a fresh ProcessInfo for the native call to fill, then returns the native
 * result as an IntPtr.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>
/// Summary description for ProcessHandler
/// </summary>
public class ProcessHandler
{
    [DllImport("Coredll.dll")]
    private static extern IntPtr CreateProcess(
    string imageName,
    string cmdLine,
    IntPtr lpProcessAttributes,
    IntPtr lpThreadAttributes,
    Int32 boolInheritHandles,
    Int32 dwCreationFlags,
    IntPtr lpEnvironment,
    IntPtr lpszCurrentDir,
    IntPtr si,
    ProcessInfo pi);

    public static IntPtr CreateProcess(string Application, string Parameters)
    {
        return CreateProcess(Application, Parameters, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, new ProcessInfo());
    }

    /// <summary>
    /// The sequential layout keeps the fields in declaration order, so they line up with the native
    /// process-information structure.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    private class ProcessInfo
    {
        public IntPtr hProcess = IntPtr.Zero;
        public IntPtr hThread = IntPtr.Zero;
        public Int32 ProcessId = 0;
        public Int32 ThreadId = 0;
    }
}
