namespace ixdeMex.Framework.WPF.Views
{
    public partial class ConfirmationPageView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public ConfirmationPageView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
