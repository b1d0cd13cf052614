using System.Windows.Controls;
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
	/// <summary>
	/// A templated control whose look comes from the default style keyed on this type.
	/// </summary>
	public class ChartView3D : Control
	{

		static ChartView3D()
		{
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ChartView3D), new FrameworkPropertyMetadata(typeof(ChartView3D)));
		}


		/// <summary>
		/// Initializes a new instance of the <see cref="ChartView3D"/> class.
		/// </summary>
		public ChartView3D()
		{
			Loaded += OnLoaded;
		}


		/// <summary>
		/// When overridden in a derived class, is invoked whenever application code or internal processes (such as a rebuilding layout pass) call <see cref="M:System.Windows.Controls.Control.ApplyTemplate" />. In simplest terms, this means the method is called just before a UI element displays in an application. For more information, see Remarks.
		/// </summary>
		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();
		}

		/// <summary>
		/// Subscribed in the constructor; the handler does nothing yet.
		/// </summary>
		private void OnLoaded(object sender, RoutedEventArgs e)
		{

		}

	}
}
