using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace LorviLin.Common.Processes
{
    /// <summary>
    /// Finds the process that started this one, from the process information Windows keeps.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct ParentProcessUtilities
    {
        internal IntPtr Reserved1;
        internal IntPtr PebBaseAddress;
        internal IntPtr Reserved2_0;
        internal IntPtr Reserved2_1;
        internal IntPtr UniqueProcessId;
        internal IntPtr InheritedFromUniqueProcessId;

        [DllImport("ntdll.dll")]
        private static extern int NtQueryInformationProcess(IntPtr processHandle, int processInformationClass,
            ref ParentProcessUtilities processInformation, int processInformationLength, out int returnLength);

        public static Process GetParentProcess()
        {
            return GetParentProcess(Process.GetCurrentProcess().Handle);
        }

        public static Process GetParentProcess(IntPtr handle)
        {
            var information = new ParentProcessUtilities();
            var status = NtQueryInformationProcess(handle, 0, ref information, Marshal.SizeOf(information), out _);
            if (status != 0)
            {
                throw new Win32Exception(status);
            }
            return Process.GetProcessById(information.InheritedFromUniqueProcessId.ToInt32());
        }
    }
}
