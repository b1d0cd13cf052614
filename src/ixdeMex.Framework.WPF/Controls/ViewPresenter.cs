/*
 * Displays a view model by putting either a view obtained from an IViewProvider or the view model
 * itself into the read-only View property. Changes to ViewModel or Context and the Loaded event
 * each call UpdateView, which does nothing until the control is loaded. The provider is looked up
 * once, as a resource keyed by the IViewProvider type, and the result is cached even when it is
 * null.
 */
using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.Core.MVVM;
namespace ixdeMex.Framework.WPF.Controls
{
	/// <summary>
	/// Shows a ViewModel on screen, perhaps by finding a View for it and showing that
	/// </summary>
	public class ViewPresenter : System.Windows.Controls.Control
	{
		private IViewProvider _ViewProvider = default;

		/// <summary>
		/// Kept apart from _ViewProvider so that a lookup that found nothing is remembered and not
		/// repeated.
		/// </summary>
		private bool _ViewProviderInitialized = default;
		// Dependency properties
		// NOTE: it is *very* important that they each provide a non-null property metadata argument - to ensure that source analysis of binding paths doesn't break
		public static readonly System.Windows.DependencyProperty ViewModelProperty = System.Windows.DependencyProperty.Register("ViewModel", typeof(object), typeof(ViewPresenter), new System.Windows.FrameworkPropertyMetadata(null, (d, e) => ((ViewPresenter)d).OnViewModelChanged(e.OldValue, e.NewValue)));
		public object ViewModel
		{
			get
			{
				return (object)GetValue(ViewModelProperty);
			}

			set
			{
				SetValue(ViewModelProperty, value);
			}
		}

		private void OnViewModelChanged(object oldValue, object newValue)
		{
			UpdateView();
		}
		public static readonly System.Windows.DependencyProperty ContextProperty = System.Windows.DependencyProperty.Register("Context", typeof(string), typeof(ViewPresenter), new System.Windows.FrameworkPropertyMetadata(null, (d, e) => ((ViewPresenter)d).OnContextChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue))));
		public string Context
		{
			get
			{
				return (string)GetValue(ContextProperty);
			}

			set
			{
				SetValue(ContextProperty, value);
			}
		}

		private void OnContextChanged(string oldValue, string newValue)
		{
			UpdateView();
		}
		/// <summary>
		/// Registered read-only, so only code holding this private key can set View; outside code
		/// reads it through ViewProperty.
		/// </summary>
		private static readonly System.Windows.DependencyPropertyKey ViewPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly("View", typeof(object), typeof(ViewPresenter), new System.Windows.FrameworkPropertyMetadata(null, (d, e) => ((ViewPresenter)d).OnViewChanged(e.OldValue, e.NewValue)));
		public static readonly System.Windows.DependencyProperty ViewProperty = ViewPropertyKey.DependencyProperty;
		public object View
		{
			get
			{
				return (object)GetValue(ViewProperty);
			}
			private set
			{
				SetValue(ViewPropertyKey, value);
			}
		}

		private void OnViewChanged(object oldValue, object newValue)
		{
		}

		protected IViewProvider ViewProvider
		{
			get
			{
				if (!_ViewProviderInitialized)
				{
					System.Type viewProviderType = typeof(IViewProvider);
					// TryFindResource searches from this element's position in the tree, so the
					// cached provider reflects where the control was on first access.
					_ViewProvider = TryFindResource(viewProviderType) as IViewProvider;
					_ViewProviderInitialized = true;
				}

				return _ViewProvider;
			}
		}

		static ViewPresenter()
		{
			System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ViewPresenter), new System.Windows.FrameworkPropertyMetadata(typeof(ViewPresenter)));
		}

		public ViewPresenter()
		{
			// UpdateView ignores changes made before loading, so the view is built here once the
			// control is loaded.
			Loaded += (s, e) => UpdateView();
		}

		private void UpdateView()
		{
			if (!IsLoaded)
				return;
			object view = null;
			if (ViewModel is not null)
			{
				// The provider is consulted only when Context is non-empty; with Context null or
				// empty, the view model itself becomes the View.
				if (!string.IsNullOrEmpty(Context) && ViewProvider is not null)
					view = ViewProvider.GetView(ViewModel, Context);
				// A missing provider or a null result falls back to the view model, so a non-null
				// ViewModel always yields a non-null View.
				if (view is null)
					view = ViewModel;
			}

			// A null ViewModel leaves view null and clears View.
			View = view;
		}
	}
}
