using System.Windows;
using System.Windows.Controls;

namespace GeoExplorerLauncher
{
    /// <summary>
    /// Interaction logic for DorvoRioLogo.xaml
    /// </summary>
    public partial class DorvoRioLogo : UserControl
    {
        public DorvoRioLogo()
        {
            // Loads the layout from DorvoRioLogo.xaml; without this call the control shows
            // nothing.
            InitializeComponent();
        }
    }
}
