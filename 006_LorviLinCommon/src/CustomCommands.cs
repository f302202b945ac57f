using System.Windows.Input;

namespace LorviLin.Common
{
    /// <summary>
    /// Commands that XAML windows bind to their handlers.
    /// </summary>
    public static class CustomCommands
    {
        public static readonly RoutedUICommand CloseWindow = new RoutedUICommand("Close", nameof(CloseWindow), typeof(CustomCommands),
            new InputGestureCollection { new KeyGesture(Key.Escape) });
    }
}
