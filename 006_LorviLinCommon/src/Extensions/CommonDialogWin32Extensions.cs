/*
 * Shows a Microsoft.Win32 common dialog after UserDialog.ThrowIfRunningFromTests has had its
 * chance to throw, returning ShowDialog's nullable bool unchanged.
 */
namespace LorviLin.Common.Extensions
{
    using Microsoft.Win32;
    using System.Windows.Forms;

    public static class CommonDialogWin32Extensions
    {
        public static bool? ShowDialogForLorviLin(this Microsoft.Win32.CommonDialog commonDialog)
        {
            UserDialog.ThrowIfRunningFromTests();
            return commonDialog.ShowDialog();
        }
    }
}
