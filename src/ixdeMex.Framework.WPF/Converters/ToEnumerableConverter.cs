/*
 * Wraps a single bound value in a one-item List typed to the value's runtime type, so a string
 * gives a List<string> that can feed a collection binding; null stays null.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.CompilerServices;

namespace ixdeMex.Framework.WPF.Converters
{
	public class ToEnumerableConverter : MarkupExtensionConverter<ToEnumerableConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value == null)
			{
				result = null;
			}
			else
			{
				// The list is built by reflection because its element type is known only at run
				// time.
				IList list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(new Type[]
				{
					value.GetType()
				}));
				list.Add(RuntimeHelpers.GetObjectValue(value));
				result = list;
			}
			return result;
		}
	}
}
