namespace LorviLin.Common.Extensions
{
    using System.Windows.Forms;

    public static class FormExtensions
    {
        /// <summary>
        /// Shows the form as a modal dialog, over the given owner when there is one; as for the
        /// common dialogs, no dialog opens while tests run.
        /// </summary>
        public static DialogResult ShowDialogForLorviLin(this Form form, IWin32Window owner = null)
        {
            UserDialog.ThrowIfRunningFromTests();
            return owner == null ? form.ShowDialog() : form.ShowDialog(owner);
        }
    }
}
