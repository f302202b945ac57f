using System.Windows;

namespace Support.UI.Views
{
    public partial class MainWindow : Window
    {
    }
}
