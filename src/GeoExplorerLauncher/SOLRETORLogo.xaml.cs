using System.Windows;
using System.Windows.Controls;

namespace GeoExplorerLauncher
{
    /// <summary>
    /// Interaction logic for SOLRETORLogo.xaml
    /// </summary>
    public partial class SOLRETORLogo : UserControl
    {
        public SOLRETORLogo()
        {
            // Loads the layout from SOLRETORLogo.xaml; without this call the control shows
            // nothing.
            InitializeComponent();
        }
    }
}
