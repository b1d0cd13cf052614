namespace ixdeMex.Framework.WPF.Views
{
    public partial class DoubleFieldView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public DoubleFieldView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
