/*
 * Wraps one check for display, running it once in the constructor and turning its result into an
 * issue flag and a marker colour. Fixable checks also get a Fix command that calls the check's
 * fix, treats a false return as a remaining issue, and raises change notifications for every
 * property so the view refreshes.
 */
using System;
using System.Windows.Input;
using System.Windows.Media;
using Support.Checks;
using Support.UI.Commands;
using LorviLin.Common.Wpf;

namespace Support.UI.ViewModels
{
    public class CheckViewModel : NotifyPropertyChangedBase
    {
        readonly CheckBase _check;

        public string Name => _check.Name;
        public string Description => _check.Description;
        public string Tooltip => _check.Tooltip;

        /// <summary>
        /// Stays null for plain checks, since only the fixable constructor assigns it.
        /// </summary>
        public ICommand Fix { get; }
        public bool HasIssue { get; private set; }
        public SolidColorBrush MarkerColor { get; private set; }
        public bool IsFixable { get; private set; }

        public CheckViewModel(CheckBase check)
        {
            _check = check;
            var result = check.Check();
            MarkerColor = GetColorFromResult(result);
            HasIssue = result == CheckResult.HasIssue;
            IsFixable = false;
        }

        public CheckViewModel(FixableCheckBase check)
        {
            _check = check;
            var result = check.Check();
            HasIssue = result == CheckResult.HasIssue;
            // The fix is offered only while an issue is present; an Error result leaves it
            // unavailable.
            IsFixable = HasIssue;
            MarkerColor = GetColorFromResult(result);
            Fix = new ActionCommand(() =>
            {
                HasIssue = !check.Fix();
                IsFixable = HasIssue;
                // After a fix only HasIssue or NoIssue is possible, so the gray Error colour
                // cannot come back.
                MarkerColor = GetColorFromResult(HasIssue ? CheckResult.HasIssue : CheckResult.NoIssue);
                NotifyAllPropertiesChanged();
            });
        }

        static SolidColorBrush GetColorFromResult(CheckResult result)
        {
            switch (result)
            {
                case CheckResult.HasIssue:
                    return new SolidColorBrush(Color.FromRgb(228, 66, 66));
                case CheckResult.NoIssue:
                    return new SolidColorBrush(Color.FromRgb(0, 172, 29));
                case CheckResult.Error:
                    return new SolidColorBrush(Colors.Gray);
                default:
                    throw new ArgumentOutOfRangeException(nameof(result), result, null);
            }
        }
    }
}
