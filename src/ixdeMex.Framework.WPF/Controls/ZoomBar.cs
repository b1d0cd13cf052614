/*
 * A WPF zoom-and-pan bar that keeps two data ranges, Range and CurrentExtents, inside the
 * Minimum..Maximum bounds and feeds them to two ZoomBarTrack template parts. When an IAxis is
 * assigned, Minimum, Maximum and CurrentExtents are bound to it, so axis changes arrive through
 * the property-changed callbacks. Those callbacks re-coerce Range, refresh the scroll bar part and
 * its computed visibility, and ask WPF to re-query the routed commands. Class-level command
 * bindings page either range toward a bound, and the mouse wheel zooms the axis around the
 * pointer.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Reactive.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Input;
    using Converters;
    using Core.Charting;

    /// <summary>
    /// Implements a zooming / panning control.
    /// </summary>
    [TemplatePart(Name = TrackName, Type = typeof(ZoomBarTrack))]
    [TemplatePart(Name = ScrollBarName, Type = typeof(ZoomBarTrack))]
    public class ZoomBar : ContentControl
    {
        /// <summary>
        /// Template part names looked up in OnApplyTemplate; a template without them still works,
        /// it just has no track or scroll bar to drive.
        /// </summary>
        public const string TrackName = "PART_Track";
        public const string ScrollBarName = "PART_ScrollBar";

        /// <summary>
        /// Held so its bindings can be cleared when the template is applied again.
        /// </summary>
        private ZoomBarTrack _Track;
        /// <summary>
        /// Held both for clearing its bindings and for pushing Minimum..Maximum into its
        /// CurrentExtents from UpdateScrollBarCurrentExtents.
        /// </summary>
        private ZoomBarTrack _ScrollBar;

        #region Dependency Registration

        /// <summary>
        /// The Range commands move the Range value, while the CurrentExtents commands below move
        /// CurrentExtents; all eight share one execute handler and one can-execute handler.
        /// </summary>
        public static readonly RoutedCommand RangePageIncreaseCommand = new RoutedCommand("RangePageIncrease", typeof(ZoomBar));
        public static readonly RoutedCommand RangePageDecreaseCommand = new RoutedCommand("RangePageDecrease", typeof(ZoomBar));

        public static readonly RoutedCommand RangeLineIncreaseCommand = new RoutedCommand("RangeLineIncrease", typeof(ZoomBar));
        public static readonly RoutedCommand RangeLineDecreaseCommand = new RoutedCommand("RangeLineDecrease", typeof(ZoomBar));

        public static readonly RoutedCommand CurrentExtentsPageIncreaseCommand = new RoutedCommand("CurrentExtentsPageIncrease", typeof(ZoomBar));
        public static readonly RoutedCommand CurrentExtentsPageDecreaseCommand = new RoutedCommand("CurrentExtentsPageDecrease", typeof(ZoomBar));

        public static readonly RoutedCommand CurrentExtentsLineIncreaseCommand = new RoutedCommand("CurrentExtentsLineIncrease", typeof(ZoomBar));
        public static readonly RoutedCommand CurrentExtentsLineDecreaseCommand = new RoutedCommand("CurrentExtentsLineDecrease", typeof(ZoomBar));

        public static readonly DependencyProperty OrientationProperty
            = DependencyProperty.Register(
                "Orientation",
                typeof(Orientation),
                typeof(ZoomBar),
                new FrameworkPropertyMetadata(Orientation.Horizontal));

        public static readonly DependencyProperty MinimumProperty
            = DependencyProperty.Register(
                "Minimum",
                typeof(double),
                typeof(ZoomBar),
                new PropertyMetadata(0.0, (d, e) => ((ZoomBar)d).OnMinimumChanged((double)e.OldValue, (double)e.NewValue)));

        public static readonly DependencyProperty MaximumProperty
            = DependencyProperty.Register(
                "Maximum",
                typeof(double),
                typeof(ZoomBar),
                new PropertyMetadata(1.0, (d, e) => ((ZoomBar)d).OnMaximumChanged((double)e.OldValue, (double)e.NewValue)));

        /// <summary>
        /// Two-way by default so a binding to Range writes user changes back; every value passes
        /// through CoerceRange before it is stored.
        /// </summary>
        public static readonly DependencyProperty RangeProperty
            = DependencyProperty.Register(
                "Range",
                typeof(DataRange),
                typeof(ZoomBar),
                new FrameworkPropertyMetadata(DataRange.Invalid, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((ZoomBar)d).OnRangeChanged((DataRange)e.OldValue, (DataRange)e.NewValue), CoerceRange));

        /// <summary>
        /// Limits the range to the minimum and maximum value.
        /// </summary>
        private static object CoerceRange(DependencyObject d, object baseValue)
        {
            var zb = (ZoomBar)d;
            var value = (DataRange)baseValue;

            // Coercion reuses the same clamping rules that the FixedRange callbacks apply.
            return zb.GetValidRange(value);
        }

        public static readonly DependencyProperty FixedRangeProperty
            = DependencyProperty.Register(
                "FixedRange",
                typeof(double),
                typeof(ZoomBar),
                new PropertyMetadata(0.0, (d, e) => ((ZoomBar)d).OnFixedRangeChanged((double)e.OldValue, (double)e.NewValue)));

        public static readonly DependencyProperty IsFixedRangeProperty
            = DependencyProperty.Register(
                "IsFixedRange",
                typeof(bool),
                typeof(ZoomBar),
                new PropertyMetadata(false, (d, e) => ((ZoomBar)d).OnIsFixedRangeChanged((bool)e.OldValue, (bool)e.NewValue)));

        /// <summary>
        /// Two-way by default, so the binding made in OnAxisChanged sends changes made here back to
        /// the axis.
        /// </summary>
        public static readonly DependencyProperty CurrentExtentsProperty
            = DependencyProperty.Register(
                "CurrentExtents",
                typeof(DataRange),
                typeof(ZoomBar),
                new FrameworkPropertyMetadata(DataRange.Invalid, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((ZoomBar)d).OnCurrentExtentsChanged((DataRange)e.OldValue, (DataRange)e.NewValue)));

        public static readonly DependencyProperty SmallChangeProperty
            = DependencyProperty.Register(
                "SmallChange",
                typeof(double),
                typeof(ZoomBar),
                new PropertyMetadata(0.1));

        public static readonly DependencyProperty LargeChangeProperty
            = DependencyProperty.Register(
                "LargeChange",
                typeof(double),
                typeof(ZoomBar),
                new PropertyMetadata(0.2));

        public static readonly DependencyProperty ShowLineArrowsProperty
            = DependencyProperty.Register(
                "ShowLineArrows",
                typeof(bool),
                typeof(ZoomBar),
                new PropertyMetadata(true));

        public static readonly DependencyProperty AxisProperty
            = DependencyProperty.Register(
                "Axis",
                typeof(IAxis),
                typeof(ZoomBar),
                new PropertyMetadata(null, (d, e) => ((ZoomBar)d).OnAxisChanged((IAxis)e.OldValue, (IAxis)e.NewValue)));

        /// <summary>
        /// Read-only: only the private setter, through this key, can change it;
        /// UpdateScrollBarVisibility is its one writer.
        /// </summary>
        private static readonly DependencyPropertyKey ComputedScrollBarVisibilityPropertyKey
            = DependencyProperty.RegisterReadOnly(
                "ComputedScrollBarVisibility",
                typeof(Visibility),
                typeof(ZoomBar),
                new PropertyMetadata(Visibility.Hidden));

        public static readonly DependencyProperty ComputedScrollBarVisibilityProperty
            = ComputedScrollBarVisibilityPropertyKey.DependencyProperty;

        public static readonly DependencyProperty SliderBrushProperty
            = DependencyProperty.Register(
                "SliderBrush",
                typeof(System.Windows.Media.Brush),
                typeof(ZoomBar),
                new FrameworkPropertyMetadata(propertyChangedCallback: null));

        #endregion

        #region Constructors

        public ZoomBar()
        {
        }

        static ZoomBar()
        {
            // Points the default style lookup at this type so the theme template supplying the
            // PART_ names is found.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ZoomBar), new FrameworkPropertyMetadata(typeof(ZoomBar)));

            // Class command bindings are registered once per type, so every ZoomBar instance
            // handles these commands without per-instance setup.
            RegisterCommand(RangePageIncreaseCommand);
            RegisterCommand(RangePageDecreaseCommand);
            RegisterCommand(RangeLineIncreaseCommand);
            RegisterCommand(RangeLineDecreaseCommand);

            RegisterCommand(CurrentExtentsPageIncreaseCommand);
            RegisterCommand(CurrentExtentsPageDecreaseCommand);
            RegisterCommand(CurrentExtentsLineIncreaseCommand);
            RegisterCommand(CurrentExtentsLineDecreaseCommand);
        }

        #endregion

        private static void RegisterCommand(RoutedCommand command)
        {
            CommandManager.RegisterClassCommandBinding(
                typeof(ZoomBar),
                new CommandBinding(command, (s, e) => ((ZoomBar)s).OnZoomBarCommand(e), (s, e) => ((ZoomBar)s).OnQueryZoomBarCommand(e)));
        }

        protected bool IsFineZoom
        {
            // Either Ctrl key makes wheel zoom ten times finer in OnMouseWheel.
            get { return Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl); }
        }

        #region Dependency Properties

        [Bindable(true), Category("Common")]
        public Orientation Orientation
        {
            get { return (Orientation)GetValue(OrientationProperty); }
            set { SetValue(OrientationProperty, value); }
        }

        public double Minimum
        {
            get { return (double)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        private void OnMinimumChanged(double oldValue, double newValue)
        {
            // A new lower bound changes what the scroll bar spans, whether the extents still fill
            // the bounds, and which Range values are allowed, so all three are refreshed.
            UpdateScrollBarCurrentExtents();
            UpdateScrollBarVisibility();
            // Re-runs CoerceRange on the stored base value, so a Range that was clipped earlier
            // can widen again when the bound moves back.
            CoerceValue(RangeProperty);

            // Command availability depends on the bounds, so WPF is told to call
            // OnQueryZoomBarCommand again.
            CommandManager.InvalidateRequerySuggested();
        }

        public double Maximum
        {
            get { return (double)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }

        /// <summary>
        /// When the maximum value for the Range changes.
        /// </summary>
        private void OnMaximumChanged(double oldValue, double newValue)
        {
            // Same refresh sequence as OnMinimumChanged, for the upper bound.
            UpdateScrollBarCurrentExtents();
            UpdateScrollBarVisibility();
            CoerceValue(RangeProperty);

            CommandManager.InvalidateRequerySuggested();
        }

        public DataRange Range
        {
            get { return (DataRange)GetValue(RangeProperty); }
            set { SetValue(RangeProperty, value); }
        }

        /// <summary>
        /// When the range of the ZoomBar changes.
        /// </summary>
        private void OnRangeChanged(DataRange oldValue, DataRange newValue)
        {
            // Page commands compare Range against the bounds, so their enabled state must be
            // re-queried.
            CommandManager.InvalidateRequerySuggested();
        }

        public double FixedRange
        {
            get { return (double)GetValue(FixedRangeProperty); }
            set { SetValue(FixedRangeProperty, value); }
        }

        /// <summary>
        /// When the fixed range of the ZoomBar changes.
        /// </summary>
        private void OnFixedRangeChanged(double oldValue, double newValue)
        {
            // Assigning through the setter also runs CoerceRange, so the new span is applied to
            // the current Range right away.
            Range = GetValidRange(Range);
        }

        public bool IsFixedRange
        {
            get { return (bool)GetValue(IsFixedRangeProperty); }
            set { SetValue(IsFixedRangeProperty, value); }
        }

        /// <summary>
        /// When the fixed range mode of the ZoomBar changes.
        /// </summary>
        private void OnIsFixedRangeChanged(bool oldValue, bool newValue)
        {
            // Turning fixed mode on reshapes Range to FixedRange; turning it off leaves Range as
            // it is, since GetValidRange then only clamps to the bounds.
            Range = GetValidRange(Range);
        }

        public DataRange CurrentExtents
        {
            get { return (DataRange)GetValue(CurrentExtentsProperty); }
            set { SetValue(CurrentExtentsProperty, value); }
        }

        /// <summary>
        /// When the current extents of the ZoomBar changes.
        /// </summary>
        private void OnCurrentExtentsChanged(DataRange oldValue, DataRange newValue)
        {
            // Moving the extents can make the scroll bar needed or unneeded, and changes whether
            // the CurrentExtents page commands can run.
            UpdateScrollBarVisibility();

            CommandManager.InvalidateRequerySuggested();
        }

        public double SmallChange
        {
            get { return (double)GetValue(SmallChangeProperty); }
            set { SetValue(SmallChangeProperty, value); }
        }

        public double LargeChange
        {
            get { return (double)GetValue(LargeChangeProperty); }
            set { SetValue(LargeChangeProperty, value); }
        }

        public bool ShowLineArrows
        {
            get { return (bool)GetValue(ShowLineArrowsProperty); }
            set { SetValue(ShowLineArrowsProperty, value); }
        }

        public IAxis Axis
        {
            get { return (IAxis)GetValue(AxisProperty); }
            set { SetValue(AxisProperty, value); }
        }

        private void OnAxisChanged(IAxis oldAxis, IAxis newAxis)
        {
            // Only the bindings this method created are cleared; a binding set on these properties
            // by other code is also removed when the axis changes.
            if (oldAxis != null)
            {
                BindingOperations.ClearBinding(this, MinimumProperty);
                BindingOperations.ClearBinding(this, MaximumProperty);
                BindingOperations.ClearBinding(this, CurrentExtentsProperty);
            }

            if (newAxis != null)
            {
                // Minimum and Maximum both come from the axis ActualBounds, split by converters,
                // so one change to the bounds fires OnMinimumChanged and OnMaximumChanged
                // separately.
                SetBinding(
                    MinimumProperty,
                    new Binding("ActualBounds")
                    {
                        Source = newAxis,
                        Converter = new DelegateConverter<AxisBounds>(x => x.MinValue),
                    });
                SetBinding(
                    MaximumProperty,
                    new Binding("ActualBounds")
                    {
                        Source = newAxis,
                        Converter = new DelegateConverter<AxisBounds>(x => x.MaxValue),
                    });
                // No mode is given, so the two-way default of CurrentExtentsProperty applies and
                // page commands move the axis extents.
                SetBinding(
                    CurrentExtentsProperty,
                    new Binding("CurrentExtents")
                    {
                        Source = newAxis,
                    });
            }
        }

        public Visibility ComputedScrollBarVisibility
        {
            get { return (Visibility)GetValue(ComputedScrollBarVisibilityProperty); }
            private set { SetValue(ComputedScrollBarVisibilityPropertyKey, value); }
        }

        public System.Windows.Media.Brush SliderBrush
        {
            get { return (System.Windows.Media.Brush)GetValue(SliderBrushProperty); }
            set { SetValue(SliderBrushProperty, value); }
        }

        #endregion

        /// <summary>
        /// Example with Minimum 0, Maximum 10, FixedRange 2 in fixed mode: 3..8 becomes 6..8; 9..12
        /// becomes 10..12, then the Max clamp gives 10..10, because clamping runs after the reshape
        /// and can leave a span shorter than FixedRange.
        /// </summary>
        private DataRange GetValidRange(DataRange value)
        {
            // In fixed-range mode the span is reset to FixedRange, keeping its Max and moving Min.
            // This is checked against the incoming value, so a value is reshaped when it is valid
            // and off its fixed span.
            if (IsFixedRange && FixedRange > 0.0 && value.IsValid()
                && value.Range != FixedRange)
            {
                value = new DataRange(value.Max - FixedRange, value.Max);
            }

            // Max and Min are clamped one at a time, each keeping the other end unchanged.
            if (value.Max > Maximum)
            {
                value = new DataRange(value.Min, Maximum);
            }

            if (value.Min < Minimum)
            {
                value = new DataRange(Minimum, value.Max);
            }

            return value;
        }

        public override void OnApplyTemplate()
        {
            // Runs whenever the template is (re)applied, so the old parts are released before the
            // new ones are looked up.
            base.OnApplyTemplate();

            // Update Range Track
            if (_Track != null)
                BindingOperations.ClearAllBindings(_Track);

            // The as cast leaves the field null when the part is missing or of another type, and
            // later code checks for null.
            _Track = GetTemplateChild(TrackName) as ZoomBarTrack;
            if (_Track != null)
            {
                _Track.BindTo(ZoomBarTrack.OrientationProperty, this, OrientationProperty);
                _Track.BindTo(ZoomBarTrack.MinimumProperty, this, MinimumProperty);
                _Track.BindTo(ZoomBarTrack.MaximumProperty, this, MaximumProperty);
                // The track edits the zoom Range and is also given CurrentExtents and the
                // fixed-range flag.
                _Track.BindTo(ZoomBarTrack.RangeProperty, this, RangeProperty);
                _Track.BindTo(ZoomBarTrack.CurrentExtentsProperty, this, CurrentExtentsProperty);
                _Track.BindTo(ZoomBarTrack.IsFixedRangeProperty, this, IsFixedRangeProperty);
            }

            // Update Extents ScrollBar
            if (_ScrollBar != null)
                BindingOperations.ClearAllBindings(_ScrollBar);

            _ScrollBar = GetTemplateChild(ScrollBarName) as ZoomBarTrack;
            if (_ScrollBar != null)
            {
                _ScrollBar.BindTo(ZoomBarTrack.OrientationProperty, this, OrientationProperty);
                _ScrollBar.BindTo(ZoomBarTrack.MinimumProperty, this, MinimumProperty);
                _ScrollBar.BindTo(ZoomBarTrack.MaximumProperty, this, MaximumProperty);
                // Here the part's Range is the ZoomBar's CurrentExtents, so the scroll bar thumb
                // shows the visible window while its own CurrentExtents, set below, covers the
                // full Minimum..Maximum.
                _ScrollBar.BindTo(ZoomBarTrack.RangeProperty, this, CurrentExtentsProperty);
            }

            // The part's CurrentExtents and the visibility are set by hand rather than bound, so
            // they are refreshed once the new parts exist.
            UpdateScrollBarCurrentExtents();
            UpdateScrollBarVisibility();
        }

        private void UpdateScrollBarCurrentExtents()
        {
            if (_ScrollBar != null)
                _ScrollBar.CurrentExtents = new DataRange(Minimum, Maximum);
        }

        private void UpdateScrollBarVisibility()
        {
            Visibility visible = Visibility.Hidden;

            // Visible only when valid extents leave part of the bounds uncovered: with bounds
            // 0..10, extents 0..10 stay hidden while 2..10 or 0..8 show the bar.
            if (CurrentExtents.IsValid()
                && (CurrentExtents.Min > Minimum || CurrentExtents.Max < Maximum))
            {
                visible = Visibility.Visible;
            }

            ComputedScrollBarVisibility = visible;
        }

        private void OnQueryZoomBarCommand(CanExecuteRoutedEventArgs e)
        {
            // Starts disabled, so commands stay unavailable while either range is invalid.
            e.CanExecute = false;

            if (Range.IsValid() && CurrentExtents.IsValid())
            {
                bool isMatch = true;

                // Since isMatch is true, each test reduces to a plain check of which command is
                // being queried.
                if (isMatch == (e.Command == RangeLineIncreaseCommand)
                    || isMatch == (e.Command == RangeLineDecreaseCommand))
                {
                }
                else if (isMatch == (e.Command == RangePageIncreaseCommand))
                {
                    // Paging up is offered only while there is room above Range.Max; paging down
                    // only while there is room below Range.Min.
                    e.CanExecute = Range.Max < Maximum;
                }
                else if (isMatch == (e.Command == RangePageDecreaseCommand))
                {
                    e.CanExecute = Range.Min > Minimum;
                }
                else if (isMatch == (e.Command == CurrentExtentsLineIncreaseCommand)
                    || isMatch == (e.Command == CurrentExtentsLineDecreaseCommand))
                {
                }
                else if (isMatch == (e.Command == CurrentExtentsPageIncreaseCommand))
                {
                    // The same room-left checks, applied to CurrentExtents.
                    e.CanExecute = CurrentExtents.Max < Maximum;
                }
                else if (isMatch == (e.Command == CurrentExtentsPageDecreaseCommand))
                {
                    e.CanExecute = CurrentExtents.Min > Minimum;
                }
            }
        }

        private void OnZoomBarCommand(ExecutedRoutedEventArgs e)
        {
            bool isMatch = true;

            if (isMatch == (e.Command == RangeLineIncreaseCommand)
                || isMatch == (e.Command == RangeLineDecreaseCommand))
            {
            }
            else if (isMatch == (e.Command == RangePageIncreaseCommand))
            {
                // The step is the smaller of the room left up to Maximum and the span of Range:
                // with bounds 0..10, Range 2..4 gets a step of 2 and Range 7..9 only 1, so a page
                // never passes the bound. The result still goes through CoerceRange.
                Range = Range + Math.Min(Maximum - Range.Max, Range.Range);
            }
            else if (isMatch == (e.Command == RangePageDecreaseCommand))
            {
                // Mirror of the increase case: the step is capped by the room down to Minimum, so
                // Range 1..3 is moved by 1, not 2.
                Range = Range - Math.Min(Range.Min - Minimum, Range.Range);
            }
            else if (isMatch == (e.Command == CurrentExtentsLineIncreaseCommand)
                || isMatch == (e.Command == CurrentExtentsLineDecreaseCommand))
            {
            }
            else if (isMatch == (e.Command == CurrentExtentsPageIncreaseCommand))
            {
                // Same capped step for CurrentExtents; with no coercion on that property, the cap
                // is what keeps it inside the bounds, and the new value flows back to the axis
                // through the two-way binding.
                CurrentExtents = CurrentExtents + Math.Min(Maximum - CurrentExtents.Max, CurrentExtents.Range);
            }
            else if (isMatch == (e.Command == CurrentExtentsPageDecreaseCommand))
            {
                CurrentExtents = CurrentExtents - Math.Min(CurrentExtents.Min - Minimum, CurrentExtents.Range);
            }
        }

        private double GetRangeValueChange(double changePercent)
        {
            // Converts a fraction of the full Minimum..Maximum span into data units, for example
            // 0.1 of 0..50 gives 5.
            return (Maximum - Minimum) * changePercent;
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            // A standard notch of 120 gives 0.12, or 0.012 with Ctrl held; after the 1 minus step
            // below that is a scale of 0.88 or 0.988, and a notch of -120 gives 1.12.
            double scale = e.Delta * 0.001;
            if (IsFineZoom)
                scale /= 10;

            scale = 1 - scale;

            Point zoomCenter = e.GetPosition(this);

            Zoom(zoomCenter, scale);

            // Marked handled so the wheel does not also scroll an enclosing control.
            e.Handled = true;

            base.OnMouseWheel(e);
        }

        internal void Zoom(Point zoomCenter, double scale)
        {
            if (Axis == null)
                return;

            // A scale above 1 is ignored once the axis reports it is zoomed to extents, so wheel
            // steps in that direction stop there.
            if (scale > 1 && Axis.IsZoomedToExtents())
                return;

            // The pointer coordinate and control size are taken along the axis direction, so the
            // zoom is centered where the pointer sits on the bar.
            var center = Axis.IsHorizontal() ? zoomCenter.X : zoomCenter.Y;
            var size = Axis.IsHorizontal() ? ActualWidth : ActualHeight;

            Axis.ZoomAt(scale, size, center);
        }
    }
}
