using System.Windows;

namespace Support.UI
{
    /// <summary>
    /// The window mode of the support tool: it opens MainWindow.
    /// </summary>
    public partial class App : Application
    {
        public App()
        {
            InitializeComponent();
        }
    }
}
