using System.Windows.Forms;
using Microsoft.VisualBasic;
using LorviLin.Common.Config;
using LorviLin.Common.Language;
using LorviLin.Common.Logging;

namespace LorviLin.Common
{
    /// <summary>
    /// Every message box of the suite goes through here, so that none opens while tests run:
    /// there it throws UserDialogException with the message instead.
    /// </summary>
    public static class UserDialog
    {
        public static void ThrowIfRunningFromTests(string message = null)
        {
            if (EnvironmentDetector.IsRunningFromTests)
            {
                throw new UserDialogException(message ?? "Trying to show a dialog from tests");
            }
        }

        public static MsgBoxResult ShowMsgBox(string prompt, MsgBoxStyle buttons = MsgBoxStyle.OkOnly, string title = null)
        {
            ThrowIfRunningFromTests(prompt);
            Log.Info($"Message box: {prompt}");
            return Interaction.MsgBox(prompt, buttons, title);
        }

        public static DialogResult ShowMessageBox(string text, string caption = "", MessageBoxButtons buttons = MessageBoxButtons.OK,
            MessageBoxIcon icon = MessageBoxIcon.None, MessageBoxDefaultButton defaultButton = MessageBoxDefaultButton.Button1)
        {
            ThrowIfRunningFromTests(text);
            Log.Info($"Message box: {text}");
            return MessageBox.Show(text, caption, buttons, icon, defaultButton);
        }

        public static DialogResult ShowMessageBox(IWin32Window owner, string text, string caption = "", MessageBoxButtons buttons = MessageBoxButtons.OK,
            MessageBoxIcon icon = MessageBoxIcon.None, MessageBoxDefaultButton defaultButton = MessageBoxDefaultButton.Button1)
        {
            ThrowIfRunningFromTests(text);
            Log.Info($"Message box: {text}");
            return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton);
        }

        /// <summary>
        /// Tells the user that the action cannot be done, and why.
        /// </summary>
        public static void ImpossibleActionMessage(string message)
        {
            ShowMessageBox(message, Messages.Instance.Common.TitleActionImpossible, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
    }
}
