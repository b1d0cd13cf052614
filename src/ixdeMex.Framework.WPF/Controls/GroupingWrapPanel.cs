/*
 * Lays out children left to right in wrapping rows, treating each run of consecutive visible
 * children with equal Group values as a group that moves to a new row together when it overflows.
 * MeasureOverride walks the visible children in order, decides where rows break, and records the
 * result on each child through the read-only attached flags IsGroupStart, IsGroupEnd, IsRowStart
 * and IsGroupSubRow. ArrangeOverride does no wrapping of its own; it replays those flags, so it
 * depends on a measure pass having run over the same children first. Normal rows are ItemHeight
 * plus GroupHeight tall, while sub-rows that continue a group from the row above are only
 * ItemHeight tall and use SubRowSpacing.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
	public class GroupingWrapPanel : Panel
	{
		public static System.Windows.DependencyProperty GroupProperty
		{
			get
			{
				return _GroupProperty;
			}
		}
		/// <summary>
		/// Attached to children. Neighbours are compared with object.Equals, so two adjacent
		/// children that both leave Group unset (null) belong to the same group.
		/// AffectsParentMeasure re-runs the panel's measure when a child's group changes.
		/// </summary>
		private static DependencyProperty _GroupProperty = DependencyProperty.RegisterAttached("Group", typeof(object), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsParentMeasure));
		public static object GetGroup(UIElement element)
		{
			return element.GetValue(GroupProperty);
		}
		public static void SetGroup(UIElement element, object value)
		{
			element.SetValue(GroupProperty, RuntimeHelpers.GetObjectValue(value));
		}
		private static DependencyPropertyKey IsGroupStartPropertyKey
		{
			get
			{
				return _IsGroupStartPropertyKey;
			}
		}
		/// <summary>
		/// Read-only flags that only this panel can write. Their values are recomputed for each
		/// visible child on every measure pass and read back in ArrangeOverride.
		/// </summary>
		private static DependencyPropertyKey _IsGroupStartPropertyKey = DependencyProperty.RegisterAttachedReadOnly("IsGroupStart", typeof(bool), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(false));
		private static System.Windows.DependencyProperty IsGroupStartProperty
		{
			get
			{
				return _IsGroupStartProperty;
			}
		}
		private static DependencyProperty _IsGroupStartProperty = IsGroupStartPropertyKey.DependencyProperty;
		public static bool GetIsGroupStart(UIElement element)
		{
			return (bool)element.GetValue(IsGroupStartProperty);
		}
		private static void SetIsGroupStart(UIElement element, bool value)
		{
			element.SetValue(IsGroupStartPropertyKey, value);
		}
		private static DependencyPropertyKey IsGroupEndPropertyKey
		{
			get
			{
				return _IsGroupEndPropertyKey;
			}
		}
		private static DependencyPropertyKey _IsGroupEndPropertyKey = DependencyProperty.RegisterAttachedReadOnly("IsGroupEnd", typeof(bool), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(false));
		private static System.Windows.DependencyProperty IsGroupEndProperty
		{
			get
			{
				return _IsGroupEndProperty;
			}
		}
		private static DependencyProperty _IsGroupEndProperty = IsGroupEndPropertyKey.DependencyProperty;
		public static bool GetIsGroupEnd(UIElement element)
		{
			return (bool)element.GetValue(IsGroupEndProperty);
		}
		private static void SetIsGroupEnd(UIElement element, bool value)
		{
			element.SetValue(IsGroupEndPropertyKey, value);
		}
		private static DependencyPropertyKey IsGroupSubRowPropertyKey
		{
			get
			{
				return _IsGroupSubRowPropertyKey;
			}
		}
		private static DependencyPropertyKey _IsGroupSubRowPropertyKey = DependencyProperty.RegisterAttachedReadOnly("IsGroupSubRow", typeof(bool), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(false));
		private static System.Windows.DependencyProperty IsGroupSubRowProperty
		{
			get
			{
				return _IsGroupSubRowProperty;
			}
		}
		private static DependencyProperty _IsGroupSubRowProperty = IsGroupSubRowPropertyKey.DependencyProperty;
		public static bool GetIsGroupSubRow(UIElement element)
		{
			return (bool)element.GetValue(IsGroupSubRowProperty);
		}
		private static void SetIsGroupSubRow(UIElement element, bool value)
		{
			element.SetValue(IsGroupSubRowPropertyKey, value);
		}
		private static DependencyPropertyKey IsRowStartPropertyKey
		{
			get
			{
				return _IsRowStartPropertyKey;
			}
		}
		private static DependencyPropertyKey _IsRowStartPropertyKey = DependencyProperty.RegisterAttachedReadOnly("IsRowStart", typeof(bool), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(false));
		private static System.Windows.DependencyProperty IsRowStartProperty
		{
			get
			{
				return _IsRowStartProperty;
			}
		}
		private static DependencyProperty _IsRowStartProperty = IsRowStartPropertyKey.DependencyProperty;
		public static bool GetIsRowStart(UIElement element)
		{
			return (bool)element.GetValue(IsRowStartProperty);
		}
		private static void SetIsRowStart(UIElement element, bool value)
		{
			element.SetValue(IsRowStartPropertyKey, value);
		}
		public static System.Windows.DependencyProperty GroupHeightProperty
		{
			get
			{
				return _GroupHeightProperty;
			}
		}
		/// <summary>
		/// The layout sizes below all re-trigger measure. A normal row is ItemHeight + GroupHeight
		/// tall, which is 80 with the defaults.
		/// </summary>
		private static DependencyProperty _GroupHeightProperty = DependencyProperty.Register("GroupHeight", typeof(double), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(30.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public double GroupHeight
		{
			get
			{
				return (double)GetValue(GroupHeightProperty);
			}
			set
			{
				SetValue(GroupHeightProperty, value);
			}
		}
		public static System.Windows.DependencyProperty ItemHeightProperty
		{
			get
			{
				return _ItemHeightProperty;
			}
		}
		private static DependencyProperty _ItemHeightProperty = DependencyProperty.Register("ItemHeight", typeof(double), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(50.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public double ItemHeight
		{
			get
			{
				return (double)GetValue(ItemHeightProperty);
			}
			set
			{
				SetValue(ItemHeightProperty, value);
			}
		}
		public static System.Windows.DependencyProperty ItemSpacingProperty
		{
			get
			{
				return _ItemSpacingProperty;
			}
		}
		private static DependencyProperty _ItemSpacingProperty = DependencyProperty.Register("ItemSpacing", typeof(double), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(5.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public double ItemSpacing
		{
			get
			{
				return (double)GetValue(ItemSpacingProperty);
			}
			set
			{
				SetValue(ItemSpacingProperty, value);
			}
		}
		public static System.Windows.DependencyProperty GroupSpacingProperty
		{
			get
			{
				return _GroupSpacingProperty;
			}
		}
		private static DependencyProperty _GroupSpacingProperty = DependencyProperty.Register("GroupSpacing", typeof(double), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(10.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public double GroupSpacing
		{
			get
			{
				return (double)GetValue(GroupSpacingProperty);
			}
			set
			{
				SetValue(GroupSpacingProperty, value);
			}
		}
		public static System.Windows.DependencyProperty RowSpacingProperty
		{
			get
			{
				return _RowSpacingProperty;
			}
		}
		private static DependencyProperty _RowSpacingProperty = DependencyProperty.Register("RowSpacing", typeof(double), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(10.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public double RowSpacing
		{
			get
			{
				return (double)GetValue(RowSpacingProperty);
			}
			set
			{
				SetValue(RowSpacingProperty, value);
			}
		}
		public static System.Windows.DependencyProperty SubRowSpacingProperty
		{
			get
			{
				return _SubRowSpacingProperty;
			}
		}
		private static DependencyProperty _SubRowSpacingProperty = DependencyProperty.Register("SubRowSpacing", typeof(double), typeof(GroupingWrapPanel), new FrameworkPropertyMetadata(5.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public double SubRowSpacing
		{
			get
			{
				return (double)GetValue(SubRowSpacingProperty);
			}
			set
			{
				SetValue(SubRowSpacingProperty, value);
			}
		}
		/// <summary>
		/// Single pass over visible children. rowWidth is the used width of the current row,
		/// groupWidth is the width of the current group since its start, lastRowHeight is the
		/// height of the open row, and totalHeight sums all finished rows plus their spacing.
		/// </summary>
		protected override Size MeasureOverride(Size availableSize)
		{
			double rowWidth = 0.0;
			double totalHeight = 0.0;
			double groupWidth = 0.0;
			double lastRowHeight = 0.0;
			bool isFirstInRow = true;
			bool isSubRow = false;
			UIElement groupStartElement = null;
			UIElement previousRowGroupStart = null;
			int lastIndex = InternalChildren.Count - 1;
			for (int i = 0; i <= lastIndex; i++)
			{
				UIElement element = GetElement(i);
				if (element != null)
				{
					// True only before anything has been placed, so the first visible child opens
					// both the first row and the first group.
					bool isFirst = totalHeight == 0.0 && rowWidth == 0.0;
					if (isFirst)
					{
						lastRowHeight = ItemHeight + GroupHeight;
					}
					UIElement nextElement = GetNextElement(i);
					// A child's IsGroupStart is written while the previous visible child is
					// processed, because EvaluateIsGroupEnd sets it on the next element. The call
					// order here must stay as it is.
					bool isGroupStart = EvaluateIsGroupStart(element, isFirst);
					EvaluateIsGroupEnd(element, nextElement);
					if (isGroupStart)
					{
						groupStartElement = element;
						groupWidth = 0.0;
					}
					// Resets any stale IsRowStart from an earlier pass. The wrap branch below may
					// set it to true again.
					SetIsRowStart(element, isFirst);
					// Children are measured at the full row height whether or not they end up on a
					// sub-row.
					element.Measure(new Size(availableSize.Width, ItemHeight + GroupHeight));
					double itemWidth = GetItemWidth(element, availableSize);
					// The spacing before a child is GroupSpacing when it starts a group and
					// ItemSpacing otherwise. The first child in the panel gets none.
					double spacing = ((!isGroupStart) ? ItemSpacing : GroupSpacing);
					double effectiveSpacing = spacing;
					if (isFirstInRow)
					{
						effectiveSpacing = 0.0;
					}
					bool wrap = rowWidth + effectiveSpacing + itemWidth > availableSize.Width;
					isFirstInRow = false;
					// While a group is spilling over onto sub-rows, a new group always begins on a
					// fresh row instead of sharing the sub-row.
					if (isSubRow & isGroupStart)
					{
						wrap = true;
					}
					if (wrap)
					{
						effectiveSpacing = 0.0;
						// The new row is a sub-row only if the current group's start also began
						// the previous row. In that case the group is continuing downward instead
						// of being moved.
						isSubRow = groupStartElement == previousRowGroupStart;
						double rowHeight = ((!isSubRow) ? (ItemHeight + GroupHeight) : ItemHeight);
						double rowSpacing = ((!isSubRow) ? RowSpacing : SubRowSpacing);
						rowWidth = 0.0;
						totalHeight += lastRowHeight + rowSpacing;
						previousRowGroupStart = groupStartElement;
						if (isGroupStart || isSubRow)
						{
							SetIsRowStart(element, value: true);
						}
						else
						{
							// The group began partway through the filled row, so its earlier
							// members move down together with this child. Example with width 100:
							// A1 is 40 wide, then group B has B1 at 30 and B2 at 40. B1 fits
							// (40+10+30=80), but B2 would reach 125, so B1 becomes the row start
							// and rowWidth becomes 30+5, plus 40, which gives 75.
							rowWidth = groupWidth + spacing;
							SetIsRowStart(groupStartElement, value: true);
						}
						lastRowHeight = rowHeight;
					}
					SetIsGroupSubRow(element, isSubRow);
					rowWidth += effectiveSpacing + itemWidth;
					groupWidth += ((!isGroupStart) ? ItemSpacing : 0.0) + itemWidth;
				}
			}
			// Always requests the full available width. The height is all finished rows plus the
			// open one, so with no visible children it is 0.
			return new Size(availableSize.Width, totalHeight + lastRowHeight);
		}
		/// <summary>
		/// Places each visible child by replaying the flags set in MeasureOverride. x collects the
		/// spacing and widths along a row, and y moves down at each child marked IsRowStart.
		/// </summary>
		protected override Size ArrangeOverride(Size finalSize)
		{
			double x = 0.0;
			double y = 0.0;
			double previousRowHeight = 0.0;
			bool isFirst = true;
			foreach (object child in InternalChildren)
			{
				// Collapsed children are skipped here, as in GetElement, so the same set of
				// children is walked as in measure.
				if (child is UIElement element && element.Visibility != Visibility.Collapsed)
				{
					bool isRowStart = GetIsRowStart(element);
					bool isGroupStart = GetIsGroupStart(element);
					bool isGroupSubRow = GetIsGroupSubRow(element);
					double rowHeight = ((!isGroupSubRow) ? (ItemHeight + GroupHeight) : ItemHeight);
					double rowSpacing = ((!isGroupSubRow) ? RowSpacing : SubRowSpacing);
					double itemWidth = GetItemWidth(element, finalSize);
					// Spacing is added before the child. On a row start it is discarded, because x
					// is reset to 0 next.
					x += ((!isGroupStart) ? ItemSpacing : GroupSpacing);
					if (isRowStart)
					{
						x = 0.0;
						if (!isFirst)
						{
							// The vertical gap comes from the new row's own flag: SubRowSpacing if
							// it continues a group, RowSpacing otherwise. The height added is that
							// of the row just finished.
							y += previousRowHeight + rowSpacing;
						}
					}
					element.Arrange(new Rect(x, y, itemWidth, rowHeight));
					x += itemWidth;
					previousRowHeight = rowHeight;
					isFirst = false;
				}
			}
			return finalSize;
		}
		/// <summary>
		/// Only the first visible child is forced to be a group start. Every later child keeps the
		/// value its predecessor wrote through EvaluateIsGroupEnd.
		/// </summary>
		private bool EvaluateIsGroupStart(UIElement element, bool isFirst)
		{
			bool result;
			if (isFirst)
			{
				SetIsGroupStart(element, value: true);
				result = true;
			}
			else
			{
				result = GetIsGroupStart(element);
			}
			return result;
		}
		/// <summary>
		/// Compares this child's group with the next visible child's group. A change marks this
		/// child as a group end and the next one as a group start. The last visible child is always
		/// an end. The return value is not used by MeasureOverride.
		/// </summary>
		private bool EvaluateIsGroupEnd(UIElement element, UIElement nextElement)
		{
			bool result;
			if (nextElement == null)
			{
				SetIsGroupEnd(element, value: true);
				result = true;
			}
			else
			{
				object group = RuntimeHelpers.GetObjectValue(GetGroup(element));
				object nextGroup = RuntimeHelpers.GetObjectValue(GetGroup(nextElement));
				bool isEnd = !object.Equals(RuntimeHelpers.GetObjectValue(group), RuntimeHelpers.GetObjectValue(nextGroup));
				SetIsGroupEnd(element, isEnd);
				SetIsGroupStart(nextElement, isEnd);
				result = isEnd;
			}
			return result;
		}
		/// <summary>
		/// Returns null for collapsed children or non-UIElement entries so that the layout skips
		/// them. Hidden children still take up space.
		/// </summary>
		private UIElement GetElement(int index)
		{
			UIElement result;
			if (InternalChildren[index] is UIElement element && element.Visibility != Visibility.Collapsed)
			{
				result = element;
			}
			else
			{
				result = null;
			}
			return result;
		}
		/// <summary>
		/// Finds the next child that GetElement does not skip, or null when none remains. That null
		/// is what ends the last group.
		/// </summary>
		private UIElement GetNextElement(int currentElementIndex)
		{
			for (int i = currentElementIndex + 1; i < InternalChildren.Count; i++)
			{
				UIElement element = GetElement(i);
				if (element != null)
				{
					return element;
				}
			}
			return null;
		}
		/// <summary>
		/// Caps a child's desired width at the available width. A child wider than the panel then
		/// fills a whole row instead of overflowing it.
		/// </summary>
		private double GetItemWidth(UIElement element, Size availableSize)
		{
			double result;
			if (element.DesiredSize.Width > availableSize.Width)
			{
				result = availableSize.Width;
			}
			else
			{
				Size desiredSize = element.DesiredSize;
				result = desiredSize.Width;
			}
			return result;
		}
	}
}
