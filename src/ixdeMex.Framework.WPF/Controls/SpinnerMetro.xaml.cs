using System.Windows;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Controls
{

	/// <summary>
	/// Interaction logic for SpinnerMetro.xaml
	/// </summary>
	public partial class SpinnerMetro : System.Windows.Controls.UserControl
	{

		#region Protected Members

		/// <summary>
		/// Resource name of the animation storyboard
		/// </summary>
		protected readonly string _StoryboardResourceName = "spinner";

		protected void OnVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			// IsVisible is also false while any ancestor is hidden, so hiding a parent stops the
			// animation too.
			if (this.IsVisible)
			{
				StartAnimation();
			}
			else
			{
				StopAnimation();
			}
		}

		/// <summary>
		/// The storyboard begins as controllable on the canvas; without that flag the later Remove
		/// call could not stop it.
		/// </summary>
		protected void StartAnimation()
		{
			((Storyboard)this.FindResource(_StoryboardResourceName)).Begin(canvas, true);
		}

		protected void StopAnimation()
		{
			((Storyboard)this.FindResource(_StoryboardResourceName)).Remove(canvas);
		}

		#endregion

		#region Public Members

		public SpinnerMetro()
		{
			// This call is required by the designer.
			InitializeComponent();
			this.IsVisibleChanged += this.OnVisibleChanged;
		}

		#endregion

	}

}
