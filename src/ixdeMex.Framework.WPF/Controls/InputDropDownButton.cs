using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
	/// <summary>
	/// Drop-down button that adds a watermark plus header and footer slots. Header and footer
	/// objects become logical children of this control, and HasHeader and HasFooter track whether
	/// each one is set.
	/// </summary>
	public class InputDropDownButton : DropDownButton
	{
		/// <summary>
		/// Identifies the <b>Watermark</b> dependency property
		/// </summary>
		public static readonly DependencyProperty WatermarkProperty = DependencyProperty.Register("Watermark", typeof(object), typeof(InputDropDownButton), new UIPropertyMetadata(null));

		/// <summary>
		/// Identifies the <b>WatermarkTemplate</b> dependency property
		/// </summary>
		public static readonly DependencyProperty WatermarkTemplateProperty = DependencyProperty.Register("WatermarkTemplate", typeof(DataTemplate), typeof(InputDropDownButton), new UIPropertyMetadata(null));

		/// <summary>
		/// Identifies the <b>Header</b> dependency property
		/// </summary>
		public static readonly DependencyProperty HeaderProperty = HeaderedContentControl.HeaderProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnHeaderChanged));

		/// <summary>
		/// The key stays private so that only the Header change callback can write HasHeader.
		/// Outside code can read HasHeaderProperty but cannot set it.
		/// </summary>
		private static readonly DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(InputDropDownButton), new FrameworkPropertyMetadata(false));

		/// <summary>
		/// Identifies the <b>HasHeader</b> dependency property
		/// </summary>
		public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

		/// <summary>
		/// Identifies the <b>HeaderTemplate</b> dependency property
		/// </summary>
		public static readonly DependencyProperty HeaderTemplateProperty = HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));
		/// <summary>
		/// Identifies the <b>HeaderTemplateSelector</b> dependency property
		/// </summary>
		public static readonly DependencyProperty HeaderTemplateSelectorProperty = HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));

		/// <summary>
		/// Identifies the <b>HeaderStringFormat</b> dependency property
		/// </summary>
		public static readonly DependencyProperty HeaderStringFormatProperty = HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));

		/// <summary>
		/// Identifies the <b>Footer</b> dependency property
		/// </summary>
		public static readonly DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnFooterChanged));

		/// <summary>
		/// The key stays private so that only the Footer change callback can write HasFooter.
		/// Outside code can read HasFooterProperty but cannot set it.
		/// </summary>
		private static readonly DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(InputDropDownButton), new FrameworkPropertyMetadata(false));

		/// <summary>
		/// Identifies the <b>HasFooter</b> dependency property
		/// </summary>
		public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

		/// <summary>
		/// Identifies the <b>FooterTemplate</b> dependency property
		/// </summary>
		public static readonly DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));

		/// <summary>
		/// Identifies the <b>FooterTemplateSelector</b> dependency property
		/// </summary>
		public static readonly DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));

		/// <summary>
		/// Identifies the <b>FooterStringFormat</b> dependency property
		/// </summary>
		public static readonly DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(InputDropDownButton), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));


		public InputDropDownButton() : base()
		{
		}

		static InputDropDownButton()
		{
			// Without this override the control would keep the inherited style key and never pick
			// up a theme style written for InputDropDownButton.
			DefaultStyleKeyProperty.OverrideMetadata(typeof(InputDropDownButton), new FrameworkPropertyMetadata(typeof(InputDropDownButton)));
		}

		/// <summary>
		/// Header and footer are yielded before the base children. This way, objects attached
		/// through AddLogicalChild also show up when the logical tree is walked. A null header or
		/// footer is skipped, so the list holds only values that are set.
		/// </summary>
		protected override IEnumerator LogicalChildren
		{
			get
			{
				if (Header != null)
				{
					yield return Header;
				}
				if (Footer != null)
				{
					yield return Footer;
				}
				IEnumerator baseEnum = default(IEnumerator);
				baseEnum = base.LogicalChildren;
				while (baseEnum.MoveNext())
				{
					yield return baseEnum.Current;
				}
			}
		}

		/// <summary>
		/// Gets or sets a string to display until the user puts a value in the control
		/// </summary>
		public object Watermark
		{
			get
			{
				return GetValue(WatermarkProperty);
			}
			set
			{
				SetValue(WatermarkProperty, value);
			}
		}

		/// <summary>
		/// Gets or sets a data template to display the watermark.
		/// </summary>
		public DataTemplate WatermarkTemplate
		{
			get
			{
				return (DataTemplate)GetValue(WatermarkTemplateProperty);
			}
			set
			{
				SetValue(WatermarkTemplateProperty, value);
			}
		}

		/// <summary>
		/// Gets or sets the header content of the <see cref="InputDropDownButton" />.
		/// </summary>
		public object Header
		{
			get
			{
				return GetValue(HeaderProperty);
			}
			set
			{
				SetValue(HeaderProperty, value);
			}
		}

		private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var headeredContentControl = (InputDropDownButton)d;
			// HasHeader is set before the virtual hook runs, so an override already sees the new
			// value. Any non-null header counts, including an empty string.
			headeredContentControl.SetValue(HasHeaderPropertyKey, (e.NewValue != null));
			headeredContentControl.OnHeaderChanged(e.OldValue, e.NewValue);
		}

		protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
		{
			// The old header is detached before the new one is attached. A header object then
			// belongs to only one logical parent at a time.
			RemoveLogicalChild(oldHeader);
			AddLogicalChild(newHeader);
		}

		/// <summary>
		/// Gets whether <see cref="Header" /> is not null.
		/// </summary>
		public bool HasHeader
		{
			get
			{
				// The key's metadata gives a default of false, and only a bool is ever written. So
				// the stored value always converts.
				return Conversions.ToBoolean(GetValue(HasHeaderProperty));
			}
			private set
			{
				SetValue(HasHeaderPropertyKey, value);
			}
		}

		/// <summary>
		/// Gets or sets the template used to display the content of the <see cref="Header" />.
		/// </summary>
		public DataTemplate HeaderTemplate
		{
			get
			{
				return (DataTemplate)GetValue(HeaderTemplateProperty);
			}
			set
			{
				SetValue(HeaderTemplateProperty, value);
			}
		}

		private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var headeredContentControl = (InputDropDownButton)d;
			headeredContentControl.OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
		}

		/// <summary>
		/// Empty hook for subclasses. The shared template property needs no extra handling here.
		/// </summary>
		protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
		{
		}

		/// <summary>
		/// Gets or sets a template selector for the header value
		/// </summary>
		public DataTemplateSelector HeaderTemplateSelector
		{
			get
			{
				return (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
			}
			set
			{
				SetValue(HeaderTemplateSelectorProperty, value);
			}
		}

		private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var headeredContentControl = (InputDropDownButton)d;
			headeredContentControl.OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
		}

		/// <summary>
		/// Empty hook for subclasses. The shared selector property needs no extra handling here.
		/// </summary>
		protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
		{
		}

		public string HeaderStringFormat
		{
			get
			{
				return Conversions.ToString(GetValue(HeaderStringFormatProperty));
			}
			set
			{
				SetValue(HeaderStringFormatProperty, value);
			}
		}

		private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var headeredContentControl = (InputDropDownButton)d;
			headeredContentControl.OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
		}

		/// <summary>
		/// Empty hook for subclasses. The shared format property needs no extra handling here.
		/// </summary>
		protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
		{
		}

		/// <summary>
		/// Gets or sets any context content that appears in the footer section of the control.
		/// </summary>
		public object Footer
		{
			get
			{
				return GetValue(FooterProperty);
			}
			set
			{
				SetValue(FooterProperty, value);
			}
		}

		private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var contentControl = (InputDropDownButton)d;
			// HasFooter is set before the virtual hook runs, so an override already sees the new
			// value. Any non-null footer counts, including an empty string.
			contentControl.SetValue(HasFooterPropertyKey, (e.NewValue != null));
			contentControl.OnFooterChanged(e.OldValue, e.NewValue);
		}

		protected virtual void OnFooterChanged(object oldFooter, object newFooter)
		{
			// The old footer is detached before the new one is attached. A footer object then
			// belongs to only one logical parent at a time.
			RemoveLogicalChild(oldFooter);
			AddLogicalChild(newFooter);
		}

		/// <summary>
		/// Gets whether <see cref="Footer" /> is not null.
		/// </summary>
		public bool HasFooter
		{
			get
			{
				// The key's metadata gives a default of false, and only a bool is ever written. So
				// the stored value always converts.
				return Conversions.ToBoolean(GetValue(HasFooterProperty));
			}
			private set
			{
				SetValue(HasFooterPropertyKey, value);
			}
		}

		/// <summary>
		/// Gets or sets the template used to display the content of the <see cref="Footer" />.
		/// </summary>
		public DataTemplate FooterTemplate
		{
			get
			{
				return (DataTemplate)GetValue(FooterTemplateProperty);
			}
			set
			{
				SetValue(FooterTemplateProperty, value);
			}
		}

		private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var contentControl = (InputDropDownButton)d;
			contentControl.OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
		}

		/// <summary>
		/// Empty hook for subclasses. The shared template property needs no extra handling here.
		/// </summary>
		protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
		{
		}

		/// <summary>
		/// Gets or sets a template selector for the footer value
		/// </summary>
		public DataTemplateSelector FooterTemplateSelector
		{
			get
			{
				return (DataTemplateSelector)GetValue(FooterTemplateSelectorProperty);
			}
			set
			{
				SetValue(FooterTemplateSelectorProperty, value);
			}
		}

		private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var contentControl = (InputDropDownButton)d;
			contentControl.OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
		}

		/// <summary>
		/// Empty hook for subclasses. The shared selector property needs no extra handling here.
		/// </summary>
		protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
		{
		}

		public string FooterStringFormat
		{
			get
			{
				return Conversions.ToString(GetValue(FooterStringFormatProperty));
			}
			set
			{
				SetValue(FooterStringFormatProperty, value);
			}
		}

		private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var contentControl = (InputDropDownButton)d;
			contentControl.OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
		}

		/// <summary>
		/// Empty hook for subclasses. The shared format property needs no extra handling here.
		/// </summary>
		protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
		{
		}
	}
}
