/*
 * An items control that wraps each item in a ChartView unless the item already is one. Each
 * generated view shows the item's chart and takes its group from this control's Group.
 */
using Microsoft.VisualBasic.CompilerServices;using System;using System.Windows;using System.Windows.Controls;using System.Windows.Data;using System.Collections.Generic;namespace ixdeMex.Framework.WPF.Controls
{
	public class ChartViewCollection : ItemsControl
	{
		public static readonly DependencyProperty GroupProperty = DependencyProperty.Register(nameof(Group),
			typeof(string), typeof(ChartViewCollection), new FrameworkPropertyMetadata(null,
			(d, e) => ((ChartViewCollection)d).OnGroupChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue))));
		
		public ChartViewCollection()
		{
		}
		
		public string Group
		{
			get
			{
				return Conversions.ToString(GetValue(GroupProperty));
			}
			set
			{
				SetValue(GroupProperty, value);
			}
		}

		private void OnGroupChanged(string oldValue, string newValue)
		{
		}

		protected override bool IsItemItsOwnContainerOverride(object item)
		{
			return item is ChartView;
		}
		/// <summary>
		/// The empty Binding reads the container's DataContext, which the items control sets to the
		/// item. The Group binding lets generated views follow later changes to this control's
		/// Group.
		/// </summary>
		protected override DependencyObject GetContainerForItemOverride()
		{
			ChartView view = new ChartView();
			view.SetBinding(ChartView.ChartProperty, new Binding());
			view.SetBinding(ChartView.GroupProperty, new Binding(GroupProperty.Name) { Source = this });
			return view;
		}

	}
}
