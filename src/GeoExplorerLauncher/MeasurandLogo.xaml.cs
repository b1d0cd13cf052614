using System.Windows;
using System.Windows.Controls;

namespace GeoExplorerLauncher
{
    /// <summary>
    /// Interaction logic for MeasurandLogo.xaml
    /// </summary>
    public partial class MeasurandLogo : UserControl
    {
        public MeasurandLogo()
        {
            // Loads the layout from MeasurandLogo.xaml; without this call the control shows
            // nothing.
            InitializeComponent();
        }
    }
}
