/*
 * WPF user control code-behind whose constructor only loads the layout defined in its XAML.
 */
using System.Windows.Controls;

namespace ixdeMex.Launcher.Views.WPF {

    public partial class ServerCluster : UserControl {

        public ServerCluster() {

            InitializeComponent();
        }
    }
}
