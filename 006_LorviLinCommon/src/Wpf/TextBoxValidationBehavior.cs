using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace LorviLin.Common.Wpf
{
    /// <summary>
    /// IsValid set to false on a text box draws its border red, until it is true again.
    /// </summary>
    public static class TextBoxValidationBehavior
    {
        public static readonly DependencyProperty IsValidProperty = DependencyProperty.RegisterAttached(
            "IsValid", typeof(bool), typeof(TextBoxValidationBehavior), new PropertyMetadata(true, OnIsValidChanged));

        public static bool GetIsValid(DependencyObject element)
        {
            return (bool)element.GetValue(IsValidProperty);
        }

        public static void SetIsValid(DependencyObject element, bool value)
        {
            element.SetValue(IsValidProperty, value);
        }

        private static void OnIsValidChanged(DependencyObject element, DependencyPropertyChangedEventArgs e)
        {
            if (!(element is TextBox textBox))
            {
                return;
            }
            if ((bool)e.NewValue)
            {
                textBox.ClearValue(Control.BorderBrushProperty);
            }
            else
            {
                textBox.BorderBrush = Brushes.Red;
            }
        }
    }
}
