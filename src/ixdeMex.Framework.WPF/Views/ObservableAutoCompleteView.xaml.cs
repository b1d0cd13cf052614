namespace ixdeMex.Framework.WPF.Views
{
    public partial class ObservableAutoCompleteView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public ObservableAutoCompleteView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
