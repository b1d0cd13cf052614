/*
 * Lays out a horizontal zoom slider: a middle Thumb spanning the selected Range, an end thumb on
 * each side of it and optional repeat buttons filling the rest, all held as visual children in a
 * VisualCollection. Positions come from mapping values against CurrentExtents over the track
 * length left after the two end thumbs. A drag runs DragStarted, DragDelta, DragCompleted: the
 * start copies the affected Range ends into _DragRangeMin and _DragRangeMax, deltas move those
 * copies and re-arrange so the thumbs follow, and completion writes a new Range and clears them.
 * While dragging, tooltips show each moving end as a DateTime built from the value as ticks.
 */
using ixdeMex.Framework.Core;
using ixdeMex.Framework.Core.Charting;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls {

    /// <summary>
    /// Provides a visual representation of the zoom bar and renders the thumb to alter the 
    /// displayed range on the target
    /// </summary>
    public class ZoomBarTrack : FrameworkElement {

        #region Members

        /// <summary>
        /// One tooltip per range end, both placed by ToolTipCustomPopupPlacement relative to a
        /// PlacementRectangle set during arrange.
        /// </summary>
        private readonly ToolTip _MinToolTip;
        private readonly ToolTip _MaxToolTip;

        /// <summary>
        /// Range ends being dragged; null whenever that end is not being dragged. ArrangeOverride
        /// prefers them over Range so the thumbs follow the pointer before the new Range is
        /// committed.
        /// </summary>
        private double? _DragRangeMin;
        private double? _DragRangeMax;

        #endregion

        #region Dependency Properties

        /// <summary>
        /// Orientation invalidates measure; Minimum, Maximum, Range and CurrentExtents invalidate
        /// only arrange, which repositions the children.
        /// </summary>
        public static readonly DependencyProperty OrientationProperty = ZoomBar.OrientationProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(Orientation.Horizontal, FrameworkPropertyMetadataOptions.AffectsMeasure)
        );

        public static readonly DependencyProperty MinimumProperty = ZoomBar.MinimumProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsArrange)
        );

        public static readonly DependencyProperty MaximumProperty = ZoomBar.MaximumProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(1.0, FrameworkPropertyMetadataOptions.AffectsArrange)
        );

        /// <summary>
        /// Range and CurrentExtents bind two-way by default, so the Range written at the end of a
        /// drag flows back to the bound source without an explicit Mode.
        /// </summary>
        public static readonly DependencyProperty RangeProperty = ZoomBar.RangeProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(DataRange.Invalid, FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.BindsTwoWayByDefault)
        );

        public static readonly DependencyProperty FixedRangeProperty = ZoomBar.FixedRangeProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(default(double))
        );

        public static readonly DependencyProperty IsFixedRangeProperty = ZoomBar.IsFixedRangeProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(default(bool))
        );

        public static readonly DependencyProperty CurrentExtentsProperty = ZoomBar.CurrentExtentsProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(DataRange.Invalid, FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.BindsTwoWayByDefault)
        );

        /// <summary>
        /// Reuses Slider's tooltip placement property: TopLeft puts tooltips above or left of their
        /// target, BottomRight below or right of it, and any other value yields no placement.
        /// </summary>
        public static readonly DependencyProperty AutoToolTipPlacementProperty = Slider.AutoToolTipPlacementProperty.AddOwner(
            typeof(ZoomBarTrack),
            new FrameworkPropertyMetadata(AutoToolTipPlacement.TopLeft)
        );

        #endregion

        public ZoomBarTrack() {
            // Custom placement hands positioning to ToolTipCustomPopupPlacement, which reads
            // AutoToolTipPlacement and Orientation each time the popup is placed.
            _MinToolTip = new ToolTip() {
                PlacementTarget = this,
                Placement = PlacementMode.Custom,
                CustomPopupPlacementCallback = ToolTipCustomPopupPlacement,
            };

            _MaxToolTip = new ToolTip() {
                PlacementTarget = this,
                Placement = PlacementMode.Custom,
                CustomPopupPlacementCallback = ToolTipCustomPopupPlacement,
            };

            // Holds the thumbs and repeat buttons as this element's visual children;
            // VisualChildrenCount and GetVisualChild expose it to WPF.
            _Children = new VisualCollection(this);

            // Clips children to the element's bounds, so parts of thumbs or repeat buttons
            // arranged past an edge are not drawn.
            ClipToBounds = true;
        }

        #region FrameworkElement Members

        private readonly VisualCollection _Children;
        private Style _ToolTipStyle;
        private RepeatButton _IncreaseRepeatButton, _DecreaseRepeatButton;
        private Thumb _IncreaseThumb, _DecreaseThumb, _Thumb;
        protected override int VisualChildrenCount {
            get { return _Children.Count; }
        }

        protected override Visual GetVisualChild(int index) {
            return _Children[index];
        }

        #endregion

        /// <summary>
        /// Style of the tooltips
        /// </summary>
        public Style ToolTipStyle {
            get {
                return _ToolTipStyle;
            }
            set {
                // The style is stored for the getter and applied to both tooltips at once.
                _ToolTipStyle = value;

                // For some reason can't change style on open tooltips
                _MinToolTip.Style = value;
                _MaxToolTip.Style = value;
            }
        }

        #region Controls

        /// <summary>
        /// Repeatbutton for increasing, when the thumb is not displayed. 
        /// </summary>
        public RepeatButton IncreaseRepeatButton {
            get {
                return _IncreaseRepeatButton;
            }
            set {
                // UpdateComponent swaps the old button for the new one among the visual children
                // before the field changes.
                UpdateComponent(_IncreaseRepeatButton, value);
                _IncreaseRepeatButton = value;
                if (_IncreaseRepeatButton != null) {
                    // Asks WPF to re-query CanExecute on commands, so a command on the newly added
                    // button reflects its current state.
                    CommandManager.InvalidateRequerySuggested();
                }
            }
        }

        /// <summary>
        /// Repeatbutton for decreasing, when the thumb is no monger displayed.  
        /// </summary>
        public RepeatButton DecreaseRepeatButton {
            get {
                return _DecreaseRepeatButton;
            }
            set {
                UpdateComponent(_DecreaseRepeatButton, value);
                _DecreaseRepeatButton = value;
                if (_DecreaseRepeatButton != null) {
                    CommandManager.InvalidateRequerySuggested();
                }
            }
        }

        public Thumb IncreaseThumb {
            get {
                return _IncreaseThumb;
            }
            set {
                // Handlers come off the old thumb before it is removed and go on the new one after
                // it is added; the same three handlers serve every thumb and tell them apart by
                // sender.
                DetachThumb(_IncreaseThumb);
                UpdateComponent(_IncreaseThumb, value);
                _IncreaseThumb = value;
                AttachThumb(_IncreaseThumb);
            }
        }

        public Thumb DecreaseThumb {
            get {
                return _DecreaseThumb;
            }
            set {
                DetachThumb(_DecreaseThumb);
                UpdateComponent(_DecreaseThumb, value);
                _DecreaseThumb = value;
                AttachThumb(_DecreaseThumb);
            }
        }

        public Thumb Thumb {
            get {
                return _Thumb;
            }
            set {
                DetachThumb(_Thumb);
                UpdateComponent(_Thumb, value);
                _Thumb = value;
                AttachThumb(_Thumb);
            }
        }

        #endregion

        #region Properties

        public Orientation Orientation {
            get {
                return (Orientation)GetValue(OrientationProperty);
            }
            set {
                SetValue(OrientationProperty, value);
            }
        }

        public double Minimum {
            get {
                return (double)GetValue(MinimumProperty);
            }
            set {
                SetValue(MinimumProperty, value);
            }
        }

        public double Maximum {
            get {
                return (double)GetValue(MaximumProperty);
            }
            set {
                SetValue(MaximumProperty, value);
            }
        }

        public DataRange Range {
            get {
                return (DataRange)GetValue(RangeProperty);
            }
            set {
                SetValue(RangeProperty, value);
            }
        }

        public double FixedRange {
            get {
                return (double)GetValue(FixedRangeProperty);
            }
            set {
                SetValue(FixedRangeProperty, value);
            }
        }

        public bool IsFixedRange {
            get {
                return (bool)GetValue(IsFixedRangeProperty);
            }
            set {
                SetValue(IsFixedRangeProperty, value);
            }
        }

        public DataRange CurrentExtents {
            get {
                return (DataRange)GetValue(CurrentExtentsProperty);
            }
            set {
                SetValue(CurrentExtentsProperty, value);
            }
        }

        public AutoToolTipPlacement AutoToolTipPlacement {
            get {
                return (AutoToolTipPlacement)GetValue(AutoToolTipPlacementProperty);
            }
            set {
                SetValue(AutoToolTipPlacementProperty, value);
            }
        }

        #endregion

        #region Events of Sub Components

        /// <summary>
        /// Attach events to thumb
        /// </summary>
        /// <param name="thumb">Thumb to attach events</param>
        private void AttachThumb(Thumb thumb) {
            if (thumb != null) {
                thumb.DragStarted += new DragStartedEventHandler(ThumbDragStarted);
                thumb.DragDelta += new DragDeltaEventHandler(ThumbDragDelta);
                thumb.DragCompleted += new DragCompletedEventHandler(ThumbDragCompleted);
            }
        }

        /// <summary>
        /// Detach events from thumb
        /// </summary>
        /// <param name="thumb">Thumb to detach events</param>
        private void DetachThumb(Thumb thumb) {
            if (thumb != null) {
                // Removing works with a fresh delegate because delegates compare equal when their
                // target and method match.
                thumb.DragStarted -= new DragStartedEventHandler(ThumbDragStarted);
                thumb.DragDelta -= new DragDeltaEventHandler(ThumbDragDelta);
                thumb.DragCompleted -= new DragCompletedEventHandler(ThumbDragCompleted);
            }
        }

        private void ThumbDragStarted(object sender, DragStartedEventArgs e) {
            // The middle Thumb always moves both ends; with IsFixedRange set, either end thumb
            // moves both as well, keeping the width of the range.
            bool isFixedRange = sender == Thumb || IsFixedRange;
            if (sender == DecreaseThumb || isFixedRange) {
                // The drag starts from the committed Range; these copies must be set before any
                // DragDelta, because the later casts throw InvalidOperationException on a null
                // value.
                _DragRangeMin = Range.Min;
                ShowToolTip(_MinToolTip, _DragRangeMin.Value);
            }
            if (sender == IncreaseThumb || isFixedRange) {
                _DragRangeMax = Range.Max;
                ShowToolTip(_MaxToolTip, _DragRangeMax.Value);
            }
            InvalidateArrange();
        }

        private void ThumbDragDelta(object sender, DragDeltaEventArgs e) {
            // Converts pointer movement along the active axis into a value change: on a 200-px
            // track with CurrentExtents spanning 1000, a 20-px move is a change of 100.
            double change = Orientation == Orientation.Vertical ? e.VerticalChange : e.HorizontalChange;
            Size renderSize = RenderSize;
            double rangeSize = GetRangeValueChange(ref renderSize, change);
            RenderSize = renderSize;
            bool isFixedRange = sender == Thumb || IsFixedRange;
            // For a moving pair the change is clamped so neither end leaves the span: with Minimum
            // 0, _DragRangeMin 30 and a change of -100, the change becomes -30 and both ends shift
            // by 30.
            if (isFixedRange) {
                rangeSize = Math.Max(rangeSize, (double)(Minimum - _DragRangeMin));
                rangeSize = Math.Min(rangeSize, (double)(Maximum - _DragRangeMax));
            }
            if (sender == DecreaseThumb || isFixedRange) {
                // Each end is kept inside Minimum and Maximum; a lone end thumb is also kept from
                // passing the other, committed end of Range, so the min never exceeds Range.Max
                // and the max never drops below Range.Min.
                _DragRangeMin = Math.Max((double)_DragRangeMin + rangeSize, Minimum);
                if (sender == DecreaseThumb && !isFixedRange) {
                    _DragRangeMin = Math.Min((double)_DragRangeMin, Range.Max);
                }
                ShowToolTip(_MinToolTip, _DragRangeMin.Value);
            }

            if (sender == IncreaseThumb || isFixedRange) {
                _DragRangeMax = Math.Min((double)_DragRangeMax + rangeSize, Maximum);
                if (sender == IncreaseThumb && !isFixedRange) {
                    _DragRangeMax = Math.Max((double)_DragRangeMax, Range.Min);
                }
                ShowToolTip(_MaxToolTip, _DragRangeMax.Value);
            }
            // Re-arranging repositions the thumbs and the tooltip placement from the drag values.
            InvalidateArrange();
        }

        private void ThumbDragCompleted(object sender, DragCompletedEventArgs e) {
            bool isFixedRange = sender == Thumb || IsFixedRange;
            // Ends that were not dragged keep their committed values; dragged ends take the drag
            // copy, which is then cleared so ArrangeOverride falls back to Range.
            double newRangeMin = Range.Min;
            double newRangeMax = Range.Max;
            if (sender == DecreaseThumb || isFixedRange) {
                CloseToolTip(_MinToolTip);
                newRangeMin = (double)_DragRangeMin;
                _DragRangeMin = null;
            }
            if (sender == IncreaseThumb || isFixedRange) {
                CloseToolTip(_MaxToolTip);
                newRangeMax = (double)_DragRangeMax;
                _DragRangeMax = null;
            }
            // Assigning a new DataRange invalidates arrange and, with the two-way default, updates
            // the bound source.
            Range = new DataRange(newRangeMin, newRangeMax);
        }

        #endregion

        protected override Size MeasureOverride(Size availableSize) {
            Size overridenSize = new Size(0.0, 0.0);
            // Each child is measured with the full available size so its DesiredSize is ready for
            // ArrangeOverride and GetTrackSize, which read the end thumbs' sizes.
            foreach (UIElement child in _Children.OfType<UIElement>()) {
                child.Measure(availableSize);

                if (Orientation == Orientation.Horizontal) {
                    overridenSize.Height = Math.Max(overridenSize.Height, child.DesiredSize.Height);
                    overridenSize.Width = overridenSize.Width + child.DesiredSize.Width;
                } else {
                    overridenSize.Width = Math.Max(overridenSize.Width, child.DesiredSize.Width);
                    overridenSize.Height = overridenSize.Height + child.DesiredSize.Height;
                }
            }
            return base.MeasureOverride(availableSize);
        }

        protected override Size ArrangeOverride(Size finalSize) {
            // Nothing is arranged for an invalid or empty Range or when any of the three thumbs is
            // missing; requiring the end thumbs also keeps GetTrackSize from dereferencing null.
            if (!Range.IsValid() || Range.Min == Range.Max || Thumb == null || IncreaseThumb == null || DecreaseThumb == null) {
                return finalSize;
            }

            Size desiredSize = finalSize;
            double rangeMin = _DragRangeMin != null ? (double)_DragRangeMin : Range.Min;
            double rangeMax = _DragRangeMax != null ? (double)_DragRangeMax : Range.Max;
            // Offsets are measured from the start of the track, which begins after the
            // DecreaseThumb; they are NaN when CurrentExtents has zero range, and then nothing is
            // arranged.
            double left = GetPositionOnTrack(ref finalSize, rangeMin);
            double right = GetPositionOnTrack(ref finalSize, rangeMax);
            if (!(double.IsNaN(left) || double.IsNaN(right))) {
                if (Orientation != Orientation.Vertical) {
                    // Children are positioned only in this non-vertical branch. With both end
                    // thumbs 10 px wide, left 50 and right 150, the middle thumb covers 60 to 160,
                    // DecreaseThumb 50 to 60, IncreaseThumb 160 to 170, DecreaseRepeatButton 0 to
                    // 50 and IncreaseRepeatButton 170 to the full width.
                    Rect thumb = new Rect(new Point(left + DecreaseThumb.DesiredSize.Width, 0), new Point(right + DecreaseThumb.DesiredSize.Width, finalSize.Height));
                    Rect decr = new Rect(new Point(thumb.Left - DecreaseThumb.DesiredSize.Width, 0), new Point(thumb.Left, finalSize.Height));
                    Rect incr = new Rect(new Point(thumb.Right, 0), new Point(thumb.Right + IncreaseThumb.DesiredSize.Width, finalSize.Height));

                    Rect decrRepeat = new Rect(new Point(0, 0), new Point(decr.Left, finalSize.Height));
                    Rect incrRepeat = new Rect(new Point(incr.Left, 0), new Point(finalSize.Width, finalSize.Height));

                    Thumb.Arrange(thumb);
                    DecreaseThumb.Arrange(decr);
                    IncreaseThumb.Arrange(incr);

                    if (DecreaseRepeatButton != null) {
                        DecreaseRepeatButton.Arrange(decrRepeat);
                    }
                    if (IncreaseRepeatButton != null) {
                        IncreaseRepeatButton.Arrange(incrRepeat);
                    }

                    // Adjust position of tooltips
                    if (_MinToolTip.IsOpen) {
                        // The min tooltip is anchored to the DecreaseThumb rectangle unless that
                        // reaches the open max tooltip at the right edge, when it is pinned to a
                        // 1-px strip just left of it; a rectangle past either edge is pinned to a
                        // 1-px strip at that edge.
                        if (_MaxToolTip.IsOpen && decr.Right >= finalSize.Width - _MaxToolTip.ActualWidth - 2) {
                            _MinToolTip.PlacementRectangle = new Rect(finalSize.Width - _MaxToolTip.ActualWidth - 2, 0, 1, finalSize.Height);
                        } else if (decr.Left < 0) {
                            _MinToolTip.PlacementRectangle = new Rect(0, 0, 1, finalSize.Height);
                        } else if (decr.Right > finalSize.Width) {
                            _MinToolTip.PlacementRectangle = new Rect(finalSize.Width - 1, 0, 1, finalSize.Height);
                        } else {
                            _MinToolTip.PlacementRectangle = decr;
                        }
                    }

                    if (_MaxToolTip.IsOpen) {
                        // Mirror of the min case: the max tooltip is pinned just right of an open
                        // min tooltip when IncreaseThumb's left edge falls within it, otherwise
                        // anchored to the IncreaseThumb rectangle or to the edge it crosses.
                        if (_MinToolTip.IsOpen && incr.Left <= _MinToolTip.ActualWidth + 1) {
                            _MaxToolTip.PlacementRectangle = new Rect(_MinToolTip.ActualWidth + 1, 0, 1, finalSize.Height);
                        } else if (incr.Left < 0) {
                            _MaxToolTip.PlacementRectangle = new Rect(0, 0, 1, finalSize.Height);
                        } else if (incr.Right > finalSize.Width) {
                            _MaxToolTip.PlacementRectangle = new Rect(finalSize.Width - 1, 0, 1, finalSize.Height);
                        } else {
                            _MaxToolTip.PlacementRectangle = incr;
                        }
                    }
                }
            }
            return finalSize;
        }

        private void UpdateComponent(Control oldValue, Control newValue) {
            // Assigning the same control again does nothing; a different control that is already a
            // child throws, so one control cannot fill two slots.
            if (oldValue != newValue) {
                if (_Children.Contains(newValue)) {
                    throw new InvalidOperationException("Control already exists");
                }

                // Remove old value from the visual children
                if (oldValue != null) {
                    _Children.Remove(oldValue);
                }

                // Add new value to the visual children
                if (newValue != null) {
                    _Children.Add(newValue);
                }

                // Both passes are invalidated because the set of children and their desired sizes
                // change.
                InvalidateMeasure();
                InvalidateArrange();
            }
        }

        #region Range Calculation

        /// <summary>
        /// Calculates the change in range size based on the change in the locatoin
        /// </summary>
        /// <param name="renderSize">Size the track is rendering in</param>
        /// <param name="change">Change in position</param>
        /// <returns>Change in range</returns>
        protected double GetRangeValueChange(ref Size renderSize, double change) {
            // Scales a pixel change by CurrentExtents.Range over the track length; GetRangeValue
            // and GetPositionOnTrack use the same track length and extents, so the three convert
            // consistently.
            double trackSize = GetTrackSize(ref renderSize);
            double ratio = change / trackSize;
            return CurrentExtents.Range * ratio;
        }

        /// <summary>
        /// Returns the range value under track position
        /// </summary>
        /// <param name="renderSize">Size the track is rendering in</param>
        /// <param name="positionOnTrack">Position on track</param>
        /// <returns>Range value under the position</returns>
        protected double GetRangeValue(ref Size renderSize, double positionOnTrack) {
            double trackSize = GetTrackSize(ref renderSize);
            double ratio = positionOnTrack / trackSize;
            // Maps a track offset to a value and clamps it to Minimum and Maximum: track 200,
            // CurrentExtents 100 to 1100, offset 50 gives 0.25 * 1000 + 100 = 350 if that lies
            // inside the span.
            double value = (CurrentExtents.Range * ratio) + CurrentExtents.Min;
            value = Math.Min(Maximum, value);
            value = Math.Max(Minimum, value);
            return value;
        }

        /// <summary>
        /// Calculates the position of a value on the track. 
        /// </summary>    
        /// <param name="finalSize">Size the track is rendering in</param>
        /// <param name="rangeValue">Value to calculate position based on range</param>
        /// <returns>Position on the track</returns>
        protected double GetPositionOnTrack(ref Size finalSize, double rangeValue) {
            // A zero-length extent returns NaN instead of dividing by zero; ArrangeOverride skips
            // layout on NaN.
            if (CurrentExtents.Range == 0.0) {
                return double.NaN;
            }
            double ratio = (rangeValue - CurrentExtents.Min) / (CurrentExtents.Range);
            // Inverse of GetRangeValue without clamping: value 350 on the same 200-px track with
            // extents 100 to 1100 gives round(200 * 0.25) = 50.
            return Math.Round(GetTrackSize(ref finalSize) * ratio);
        }

        #endregion

        private double GetTrackSize(ref Size renderSize) {
            // Track length is the render size along the axis minus both end thumbs, so both must
            // be set and measured; with width 220 and 10-px thumbs it is 200.
            return Orientation == Orientation.Vertical

                ? renderSize.Height - DecreaseThumb.DesiredSize.Height - IncreaseThumb.DesiredSize.Height
                : renderSize.Width - DecreaseThumb.DesiredSize.Width - IncreaseThumb.DesiredSize.Width;
        }

        #region Tooltip

        /// <summary>
        /// Callback for positioning the tooltips
        /// </summary>
        /// <param name="popupSize">Size of the tooltip popup</param>
        /// <param name="targetSize">Size of the target</param>
        /// <param name="offset">Offset from the target</param>
        /// <returns>Placments of the popup</returns>
        private CustomPopupPlacement[] ToolTipCustomPopupPlacement(Size popupSize, Size targetSize, Point offset) {

            // Offsets are relative to the placement rectangle: TopLeft centres the popup along the
            // axis and puts it above the target when horizontal or left of it when vertical;
            // BottomRight puts it below or to the right.
            switch (AutoToolTipPlacement) {
                case AutoToolTipPlacement.TopLeft:
                    if (Orientation == Orientation.Horizontal) {
                        return new CustomPopupPlacement[] {
                            new CustomPopupPlacement(new Point((targetSize.Width - popupSize.Width) * 0.5, -popupSize.Height), PopupPrimaryAxis.Horizontal)
                        };
                    } else {
                        return new CustomPopupPlacement[] {
                            new CustomPopupPlacement(new Point(-popupSize.Width, (targetSize.Height - popupSize.Height) * 0.5), PopupPrimaryAxis.Vertical)
                        };
                    }
                case AutoToolTipPlacement.BottomRight:
                    if (Orientation == Orientation.Horizontal) {
                        return new CustomPopupPlacement[] {
                            new CustomPopupPlacement(new Point((targetSize.Width - popupSize.Width) * 0.5, targetSize.Height), PopupPrimaryAxis.Horizontal)
                        };
                    } else {
                        return new CustomPopupPlacement[] {
                            new CustomPopupPlacement(new Point(targetSize.Width, (targetSize.Height - popupSize.Height) * 0.5), PopupPrimaryAxis.Vertical)
                        };
                    }
                default:
                    // Any other placement, such as None, returns no candidate positions.
                    return new CustomPopupPlacement[0];
            }
        }

        /// <summary>
        /// Shows the custom tooltip with value
        /// </summary>
        /// <param name="value">Value to display on a time format</param>
        private void ShowToolTip(ToolTip toolTip, double value) {
            toolTip.IsOpen = true;
            // The value is read as DateTime ticks: it is rounded to even (2.5 becomes 2) and
            // converted with overflow checking, so a value outside long throws OverflowException
            // and a negative or too large tick count throws from the DateTime constructor.
            toolTip.Content = new DateTime(checked((long)Math.Round(value)));
        }

        private void CloseToolTip(ToolTip toolTip) {
            // Closing only hides the tooltip; its Content and PlacementRectangle stay until the
            // next show and arrange.
            toolTip.IsOpen = false;
        }

        #endregion

    }

}
