/*
 * Lets an operation turn off cancel and exposes its Win32 window.
 */
using System.Windows.Forms;

namespace LorviLin.Common
{
    public interface ICancellable
    {
        void DisableCancel();
        IWin32Window Window { get; }
    }
}
