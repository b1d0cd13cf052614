/*
 * Shows the calendar's Days as a single row of WeekCalendarHeader containers. When its template is
 * applied, it finds the enclosing WeekCalendar and uses that calendar's Days as ItemsSource. Each
 * DayOfWeek item is then handed to its header in PrepareContainerForItemOverride.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace ixdeMex.Framework.WPF.Controls
{
	public class WeekCalendarHeadersPresenter : ItemsControl
	{
		private WeekCalendar _ParentCalendar;

		/// <summary>
		/// Looked up on first access and cached. A null result is not cached, so a later access
		/// searches again.
		/// </summary>
		protected WeekCalendar ParentCalendar
		{
			get
			{
				if (_ParentCalendar == null)
				{
					_ParentCalendar = TreeHelper.FindParent<WeekCalendar>(this);
				}
				return _ParentCalendar;
			}
		}

		static WeekCalendarHeadersPresenter()
		{
			// A UniformGrid with a single row gives every header a column of equal width.
			FrameworkElementFactory frameworkElementFactory = new FrameworkElementFactory(typeof(UniformGrid));
			frameworkElementFactory.SetValue(UniformGrid.RowsProperty, 1);
			ItemsPanelProperty.OverrideMetadata(typeof(WeekCalendarHeadersPresenter), new FrameworkPropertyMetadata(new ItemsPanelTemplate(frameworkElementFactory)));
		}

		protected override DependencyObject GetContainerForItemOverride()
		{
			return new WeekCalendarHeader();
		}

		protected override bool IsItemItsOwnContainerOverride(object item)
		{
			return item is WeekCalendarHeader;
		}

		/// <summary>
		/// Every item must be a DayOfWeek, since it is unboxed as one before PrepareHeader.
		/// </summary>
		protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
		{
			base.PrepareContainerForItemOverride(element, item);
			((WeekCalendarHeader)element).PrepareHeader((DayOfWeek)item, ParentCalendar);
		}

		protected override void ClearContainerForItemOverride(DependencyObject element, object item)
		{
			base.ClearContainerForItemOverride(element, item);
			((WeekCalendarHeader)element).ClearHeader();
		}

		/// <summary>
		/// Takes the Days value current at template time. With no enclosing calendar, ItemsSource
		/// is cleared and no headers are shown.
		/// </summary>
		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();
			if (ParentCalendar != null)
			{
				ItemsSource = ParentCalendar.Days;
			}
			else
			{
				ItemsSource = null;
			}
		}
	}
}
