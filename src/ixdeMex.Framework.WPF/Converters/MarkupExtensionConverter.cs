/*
 * Base for single-value converters that also act as markup extensions, so XAML can use them inline
 * without declaring a resource. Each closed type T shares one lazily created instance that
 * ProvideValue returns, so any state a derived converter holds is shared by every use.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.Converters
{
	public abstract class MarkupExtensionConverter<T> : MarkupExtension, IValueConverter where T : class, new()
	{
		private static T _Instance = default(T);

		public static T Instance
		{
			get
			{
				if (MarkupExtensionConverter<T>._Instance == null)
				{
					// Activator.CreateInstance uses T's parameterless constructor, which the new()
					// constraint guarantees.
					MarkupExtensionConverter<T>._Instance = Activator.CreateInstance<T>();
				}
				return MarkupExtensionConverter<T>._Instance;
			}
		}

		public override object ProvideValue(IServiceProvider serviceProvider)
		{
			return MarkupExtensionConverter<T>.Instance;
		}

		public abstract object Convert(object value, Type targetType, object parameter, CultureInfo culture);

		/// <summary>
		/// Throws unless a derived converter overrides it, so two-way bindings need an override.
		/// </summary>
		public virtual object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotSupportedException();
		}
	}
}
