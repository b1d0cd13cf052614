using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Views
{
    /// <summary>
    /// Interaction logic for NamePageView.xaml
    /// </summary>
    public partial class NamePageView : UserControl
    {
        public NamePageView()
        {
            // Builds the view from its XAML.
            InitializeComponent();
        }
    }
}
