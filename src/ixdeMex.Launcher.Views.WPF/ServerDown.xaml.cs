/*
 * WPF user control code-behind; construction only builds the XAML-declared content through
 * InitializeComponent.
 */
using System.Windows.Controls;

namespace ixdeMex.Launcher.Views.WPF {

    public partial class ServerDown : UserControl {

        public ServerDown() {

            InitializeComponent();
        }
    }
}
