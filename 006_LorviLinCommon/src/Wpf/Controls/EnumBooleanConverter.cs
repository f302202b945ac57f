using System;
using System.Globalization;
using System.Windows.Data;

namespace LorviLin.Common.Wpf.Controls
{
    /// <summary>
    /// Binds a radio button to an enum value: checked when the value is the parameter, and checking it sets the value.
    /// </summary>
    public class EnumBooleanConverter : IValueConverter
    {
        public static EnumBooleanConverter Instance { get; } = new EnumBooleanConverter();

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Equals(value, parameter);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return true.Equals(value) ? parameter : Binding.DoNothing;
        }
    }
}
