using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace LorviLin.Common.Wpf
{
    /// <summary>
    /// Base of the view models: raises PropertyChanged for one, several or all properties.
    /// </summary>
    public abstract class NotifyPropertyChangedBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public void NotifyPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        public void NotifyPropertiesChanged(params string[] propertyNames)
        {
            foreach (var propertyName in propertyNames)
            {
                NotifyPropertyChanged(propertyName);
            }
        }

        /// <summary>
        /// An empty property name tells WPF that every property changed.
        /// </summary>
        public void NotifyAllPropertiesChanged()
        {
            NotifyPropertyChanged(string.Empty);
        }
    }
}
