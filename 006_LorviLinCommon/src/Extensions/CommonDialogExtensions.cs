/*
 * Shows a Windows Forms common dialog, calling UserDialog.ThrowIfRunningFromTests first so it can
 * throw before any dialog opens.
 */
namespace LorviLin.Common.Extensions
{
    using System.Windows.Forms;

    public static class CommonDialogExtensions
    {
        public static DialogResult ShowDialogForLorviLin(this CommonDialog commonDialog)
        {
            UserDialog.ThrowIfRunningFromTests();
            return commonDialog.ShowDialog();
        }
    }
}
