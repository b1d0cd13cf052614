namespace ixdeMex.Framework.WPF.Views
{
    public partial class StepsHostPageView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public StepsHostPageView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
