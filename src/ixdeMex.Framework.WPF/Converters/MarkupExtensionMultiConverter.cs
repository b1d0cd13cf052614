/*
 * Multi-binding counterpart of MarkupExtensionConverter: each closed type T has one shared, lazily
 * created instance that ProvideValue returns, so XAML can name the converter inline in a
 * MultiBinding. Derived classes implement Convert over the array of bound values; ConvertBack
 * throws NotSupportedException unless overridden.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.Converters
{
	public abstract class MarkupExtensionMultiConverter<T> : MarkupExtension, IMultiValueConverter where T : class, new()
	{
		private static T _Instance = default(T);

		public static T Instance
		{
			get
			{
				if (MarkupExtensionMultiConverter<T>._Instance == null)
				{
					// Activator.CreateInstance uses T's parameterless constructor, which the new()
					// constraint guarantees.
					MarkupExtensionMultiConverter<T>._Instance = Activator.CreateInstance<T>();
				}
				return MarkupExtensionMultiConverter<T>._Instance;
			}
		}

		public override object ProvideValue(IServiceProvider serviceProvider)
		{
			return MarkupExtensionMultiConverter<T>.Instance;
		}

		public abstract object Convert(object[] values, Type targetType, object parameter, CultureInfo culture);

		public virtual object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
		{
			throw new NotSupportedException();
		}
	}
}
