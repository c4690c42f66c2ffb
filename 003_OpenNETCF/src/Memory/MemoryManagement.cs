/*
 * Wraps two native Windows CE calls that check free physical memory and, when it is too low, ask
 * the shell to close other applications. FreeProgramMemory reads the memory status first and calls
 * SHCloseApps only when available physical memory is below the requested amount.
 */
using System;
using System.Runtime.InteropServices;

namespace Memory
{
    class MemoryManagement
    {
        /// <summary>
        /// Sequential layout keeps the fields in declaration order, so the native call can fill
        /// them in place.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct MEMORYSTATUS
        {
            public int dwLength;
            public int dwMemoryLoad;
            public int dwTotalPhys;
            public int dwAvailPhys;
            public int dwTotalPageFile;
            public int dwAvailPageFile;
            public int dwTotalVirtual;
            public int dwAvailVirtual;
        }

        [DllImport("coredll.dll")]
        public extern static void GlobalMemoryStatus(ref MEMORYSTATUS lpBuffer);

        [DllImport("aygshell.dll")]
        public extern static int SHCloseApps(int dwMemSought);

        /// <summary>
        /// Frees up program memory until enough is available
        /// </summary> 
        /// <param name="memSought">-- the amount of free memory necessary</param>
        /// <returns>false if closing applications failed</returns>
        public static bool FreeProgramMemory(int memSought)
        {
            bool result = true;
            MEMORYSTATUS memStatus = new MEMORYSTATUS();
            GlobalMemoryStatus(ref memStatus);

            // For example, with 2,000,000 bytes free and 3,000,000 sought, other applications are
            // closed; any nonzero return from SHCloseApps is treated as failure.
            if (memStatus.dwAvailPhys < memSought)
            {
                if (SHCloseApps(memSought) != 0)
                result = false;
            }

            return result;
        }

    }
}
