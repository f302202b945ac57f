// Stand-in for ManagedWinapi, the Windows API wrapper the engine (002) reads the accessibility
// object under the mouse with (click statistics on native ribbon buttons). No registry serves it,
// and Microsoft Active Accessibility exists only on Windows: finding an object throws
// NotSupportedException, so no object is ever made here.
using System;

namespace ManagedWinapi.Accessibility
{
    /// <summary>An accessible object of a window (MSAA).</summary>
    public class SystemAccessibleObject
    {
        private SystemAccessibleObject()
        {
        }

        /// <summary>The accessible object at a screen point: needs Windows.</summary>
        public static SystemAccessibleObject FromPoint(int x, int y)
        {
            throw new NotSupportedException("Accessible objects come from Windows (MSAA), which this machine does not have.");
        }

        public string Name { get; }

        public string Value { get; }

        public int State { get; }

        public string DefaultAction { get; }

        public SystemAccessibleObject Parent { get; }

        /// <summary>The accessible object of a window: needs Windows.</summary>
        public static SystemAccessibleObject FromWindow(IntPtr window, AccessibleObjectID objectID)
        {
            throw new NotSupportedException("Accessible objects come from Windows (MSAA), which this machine does not have.");
        }

        public SystemAccessibleObject[] Children { get; } = new SystemAccessibleObject[0];

        public int RoleIndex { get; }

        /// <summary>Screen bounds: left, top, width, height.</summary>
        public System.Drawing.Rectangle Location { get; }
    }

    /// <summary>Which accessible object of a window.</summary>
    public enum AccessibleObjectID : uint
    {
        OBJID_WINDOW = 0,
        OBJID_CLIENT = 0xFFFFFFFC
    }
}
