using System.Windows;
using System.Windows.Controls;

namespace GeoExplorerLauncher
{
    /// <summary>
    /// Interaction logic for CalvidorLogo.xaml
    /// </summary>
    public partial class CalvidorLogo : UserControl
    {
        public CalvidorLogo()
        {
            // Loads the layout from CalvidorLogo.xaml; without this call the control shows
            // nothing.
            InitializeComponent();
        }
    }
}
