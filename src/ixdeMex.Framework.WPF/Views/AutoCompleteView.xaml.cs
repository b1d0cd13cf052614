namespace ixdeMex.Framework.WPF.Views
{
    public partial class AutoCompleteView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public AutoCompleteView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
