namespace ixdeMex.Framework.WPF.Controls
{
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Input;
    using Microsoft.VisualBasic.CompilerServices;
    using SysColor = System.Windows.Media.Color;
	using ixdeMex.Framework.Core.Media;

	/// <summary>
	/// Represents a gradient stop anchored to a linear gradient slider.
	/// </summary>
	/// <seealso cref="LinearGradientSlider"/>
	[TemplatePart(Name = ThumbName, Type = typeof(Thumb))]
    [TemplatePart(Name = EditorName, Type = typeof(DoubleUpDown))]
    public class LinearGradientStop : Control
    {
        /// <summary>
        /// Identifies the <see cref="ApplyAndAdjustPositionsCommand"/>.
        /// </summary>
        public static readonly RoutedCommand ApplyAndAdjustPositionsCommand = new RoutedCommand(AdjustPositionsCommandName, typeof(LinearGradientStop));

        /// <summary>
        /// Being const, this is fixed at compile time, so the command field above can use it even
        /// though it is declared later.
        /// </summary>
        private const string AdjustPositionsCommandName = "ApplyAndAdjustPositionsCommand";

        /// <summary>
        /// Identifies the <see cref="ApplyAndAdjustValuesCommand"/>.
        /// </summary>
        public static readonly RoutedCommand ApplyAndAdjustValuesCommand = new RoutedCommand(AdjustValuesCommandName, typeof(LinearGradientStop));

        private const string AdjustValuesCommandName = "ApplyAndAdjustValuesCommand";

        /// <summary>
        /// Identifies the <see cref="ThumbName"/> template part.
        /// </summary>
        public const string ThumbName = "PART_Thumb";

        /// <summary>
        /// Identifies the <see cref="EditorName"/> template part.
        /// </summary>
        public const string EditorName = "PART_Editor";

        private Thumb _Thumb;
        private DoubleUpDown _Editor;
        private bool _IsInternalUpdate;

        /// <summary>
        /// Identifies the <see cref="StopChanged"/> routed event.
        /// </summary>
        public static readonly RoutedEvent StopChangedEvent = EventManager.RegisterRoutedEvent("StopChanged", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(LinearGradientStop));

        /// <summary>
        /// Occurs when the <see cref="LinearGradientStop"/> is changed.
        /// </summary>
        public event RoutedEventHandler StopChanged
        {
            add => AddHandler(StopChangedEvent, value);
            remove => RemoveHandler(StopChangedEvent, value);
        }

        /// <summary>
        /// Identifies the <see cref="AdjustOffsetValuesEvent"/> routed event.
        /// </summary>
        public static readonly RoutedEvent AdjustOffsetValuesEvent = EventManager.RegisterRoutedEvent("AdjustOffsetValues", RoutingStrategy.Bubble, typeof(AdjustOffsetValuesRoutedEventHandler), typeof(LinearGradientStop));

        /// <summary>
        /// Occurs when the <see cref="LinearGradientStop"/> numeric value was updated.
        /// </summary>
        public event AdjustOffsetValuesRoutedEventHandler AdjustOffsetValues
        {
            add => AddHandler(AdjustOffsetValuesEvent, value);
            remove => RemoveHandler(AdjustOffsetValuesEvent, value);
        }

        /// <summary>
        /// Defaults to true, so stops made with the public constructor are fixed; only the internal
        /// constructor makes a movable stop.
        /// </summary>
        private static readonly DependencyPropertyKey IsFixedPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsFixed), typeof(bool), typeof(LinearGradientStop), new FrameworkPropertyMetadata(true));
        /// <summary>
        /// Identifies the <see cref="IsFixed"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsFixedProperty = IsFixedPropertyKey.DependencyProperty;

        /// <summary>
        /// Returns a value indicating whether the <see cref="LinearGradientStop"/> can be moved.
        /// </summary>
        public bool IsFixed
        {
            get
            {
                return (bool)GetValue(IsFixedProperty);
            }
            private set
            {
                SetValue(IsFixedPropertyKey, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="IsDualColor"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsDualColorProperty = DependencyProperty.Register(nameof(IsDualColor), typeof(bool), typeof(LinearGradientStop), new PropertyMetadata(false, (d, e) => ((LinearGradientStop)d).OnIsDualColorChanged((bool)e.OldValue, (bool)e.NewValue)));

        /// <summary>
        /// Gets or sets whether multiple colors are associated with this stop.
        /// </summary>
        public bool IsDualColor
        {
            get
            {
                return (bool)GetValue(IsDualColorProperty);
            }
            set
            {
                SetValue(IsDualColorProperty, value);
            }
        }

        /// <summary>
        /// The internal constructor sets IsDualColor outside an internal update, so a dual-colour
        /// stop raises StopChanged while it is being built.
        /// </summary>
        private void OnIsDualColorChanged(bool oldValue, bool newValue)
        {
            if (!_IsInternalUpdate)
            {
                RaiseStopChangedEvent();
            }
        }

        /// <summary>
        /// Identifies the <see cref="Offset"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty OffsetProperty = DependencyProperty.Register(nameof(Offset), typeof(double), typeof(LinearGradientStop), new FrameworkPropertyMetadata(0.0, (d, e) => ((LinearGradientStop)d).OnOffsetChanged(Conversions.ToDouble(e.OldValue), Conversions.ToDouble(e.NewValue))));

        /// <summary>
        /// Gets or sets the offset of the gradient stop.
        /// </summary>
        public double Offset
        {
            get
            {
                return Conversions.ToDouble(GetValue(OffsetProperty));
            }
            set
            {
                SetValue(OffsetProperty, value);
            }
        }

        /// <summary>
        /// Internal updates still push the value into the editor and clear IsUncommitted, but raise
        /// no StopChanged and do not invalidate the parent's arrange.
        /// </summary>
        private void OnOffsetChanged(double oldValue, double newValue)
        {
            // Update the editor value
            if (_Editor is object)
            {
                _Editor.Value = newValue;
            }

            // Cleared after the editor is synced, so the flag ends false whatever the editor's
            // change handler computed.
            IsUncommitted = false;

            if (_IsInternalUpdate is false)
            {
                RaiseStopChangedEvent();
                InvalidateParentArrange();
            }
        }

        private static readonly DependencyPropertyKey IsUncommittedPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsUncommitted), typeof(bool), typeof(LinearGradientStop), new FrameworkPropertyMetadata(false));
        /// <summary>
        /// Identifies the <see cref="IsUncommitted"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsUncommittedProperty = IsUncommittedPropertyKey.DependencyProperty;

        /// <summary>
        /// Returns a value indicating whether the editor holds an offset value that is not yet committed.
        /// </summary>
        public bool IsUncommitted
        {
            get
            {
                return (bool)GetValue(IsUncommittedProperty);
            }
            private set
            {
                SetValue(IsUncommittedPropertyKey, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="Color"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ColorProperty = DependencyProperty.Register(nameof(Color), typeof(SysColor), typeof(LinearGradientStop), new FrameworkPropertyMetadata(default(SysColor), (d, e) => ((LinearGradientStop)d).OnColorChanged((SysColor)e.OldValue, (SysColor)e.NewValue)));

        /// <summary>
        /// Gets the color of the gradient stop.
        /// </summary>
        public SysColor Color
        {
            get
            {
                return (SysColor)GetValue(ColorProperty);
            }
            private set
            {
                SetValue(ColorProperty, value);
            }
        }

        private void OnColorChanged(SysColor oldValue, SysColor newValue)
        {
            if (_IsInternalUpdate is false)
            {
                RaiseStopChangedEvent();
            }
        }

        /// <summary>
        /// Identifies the <see cref="Color2"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty Color2Property = DependencyProperty.Register(nameof(Color2), typeof(SysColor), typeof(LinearGradientStop), new FrameworkPropertyMetadata(default(SysColor), (d, e) => ((LinearGradientStop)d).OnColor2Changed((SysColor)e.OldValue, (SysColor)e.NewValue)));

        /// <summary>
        /// Gets the second color of the gradient stop.
        /// </summary>
        public SysColor Color2
        {
            get
            {
                return (SysColor)GetValue(Color2Property);
            }
            private set
            {
                SetValue(Color2Property, value);
            }
        }

        private void OnColor2Changed(SysColor oldValue, SysColor newValue)
        {
            if (_IsInternalUpdate is false)
            {
                RaiseStopChangedEvent();
            }
        }

        /// <summary>
        /// Identifies the <see cref="Formatter"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty FormatterProperty = LinearGradientSlider.FormatterProperty.AddOwner(typeof(LinearGradientStop), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));

        /// <summary>
        /// Gets or sets the format string that was specified for the offset editor.
        /// </summary>
        public string Formatter
        {
            get
            {
                return (string)GetValue(FormatterProperty);
            }
            set
            {
                SetValue(FormatterProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="Units"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty UnitsProperty = LinearGradientSlider.UnitsProperty.AddOwner(typeof(LinearGradientStop), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));

        /// <summary>
        /// Gets or sets the text that indicates the unit in the format string.
        /// </summary>
        public string Units
        {
            get
            {
                return (string)GetValue(UnitsProperty);
            }
            set
            {
                SetValue(UnitsProperty, value);
            }
        }

        /// <summary>
        /// Written only in MeasureOverride, from the parent's ActualWidth; stays at its last value
        /// (zero at first) when there is no FrameworkElement parent.
        /// </summary>
        private static readonly DependencyPropertyKey TrackSizePropertyKey = DependencyProperty.RegisterReadOnly(nameof(TrackSize), typeof(double), typeof(LinearGradientStop), new FrameworkPropertyMetadata(0.0));
        /// <summary>
        /// Identifies the <see cref="TrackSize"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty TrackSizeProperty = TrackSizePropertyKey.DependencyProperty;

        /// <summary>
        /// Returns the track size of the parent slider control or zero.
        /// </summary>
        public double TrackSize
        {
            get
            {
                return (double)GetValue(TrackSizeProperty);
            }
            private set
            {
                SetValue(TrackSizePropertyKey, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="HorizontalOffset"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty HorizontalOffsetProperty = DependencyProperty.Register(nameof(HorizontalOffset), typeof(double), typeof(LinearGradientStop), new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsArrange));

        /// <summary>
        /// Gets or sets a transformation amount to be applied in arrange.
        /// </summary>
        public double HorizontalOffset
        {
            get
            {
                return (double)GetValue(HorizontalOffsetProperty);
            }
            set
            {
                SetValue(HorizontalOffsetProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="BackgroundSource"/> dependency property.
        /// </summary>
        public static DependencyProperty BackgroundSourceProperty = LinearGradientSlider.BackgroundSourceProperty.AddOwner(typeof(LinearGradientStop), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));

        /// <summary>
        /// Gets or sets the source of the background brush.
        /// </summary>
        public FrameworkElement BackgroundSource
        {
            get
            {
                return (FrameworkElement)GetValue(BackgroundSourceProperty);
            }
            set
            {
                SetValue(BackgroundSourceProperty, value);
            }
        }

        static LinearGradientStop()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(LinearGradientStop), new FrameworkPropertyMetadata(typeof(LinearGradientStop)));

            // Class bindings give every instance both commands; both share the same CanExecute and
            // Executed handlers, which tell them apart by reference.
            CommandManager.RegisterClassCommandBinding(typeof(LinearGradientStop), new CommandBinding(ApplyAndAdjustPositionsCommand, (s, e) => ((LinearGradientStop)s).OnExecutedCommand(e), (s, e) => ((LinearGradientStop)s).OnCanExecuteCommand(e)));
            CommandManager.RegisterClassCommandBinding(typeof(LinearGradientStop), new CommandBinding(ApplyAndAdjustValuesCommand, (s, e) => ((LinearGradientStop)s).OnExecutedCommand(e), (s, e) => ((LinearGradientStop)s).OnCanExecuteCommand(e)));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LinearGradientStop"/> class.
        /// </summary>
        public LinearGradientStop()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LinearGradientStop"/> class.
        /// </summary>
        internal LinearGradientStop(bool isDualColor) : this()
        {
            IsFixed = false;
            IsDualColor = isDualColor;
        }
        #region Template

        /// <summary>
        /// A missing part, or one of the wrong type, leaves the field null; every use of the editor
        /// checks for null first.
        /// </summary>
        private void SetTemplatePart<T>(ref T target, string name) where T : DependencyObject
        {
            target = GetTemplateChild(name) as T;
        }

        /// <summary>
        /// When overridden in a derived class, is invoked whenever application code or internal processes (such as a rebuilding layout pass) call <see cref="Control.ApplyTemplate"/>.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Unhook the old editor before the template parts are looked up again, so a re-applied
            // template never leaves this stop subscribed to a discarded editor.
            if (_Editor is object)
            {
                _Editor.ValueChanged -= EditorValueChanged;
                _Editor.IsKeyboardFocusWithinChanged -= EditorIsKeyboardFocusWithinChanged;
            }

            SetTemplatePart(ref _Thumb, ThumbName);
            SetTemplatePart(ref _Editor, EditorName);

            if (_Editor is object)
            {
                // Seeded before subscribing, so the initial value does not mark the stop as
                // uncommitted.
                _Editor.Value = Offset;
                _Editor.ValueChanged += EditorValueChanged;
                _Editor.IsKeyboardFocusWithinChanged += EditorIsKeyboardFocusWithinChanged;
            }
        }

        private void EditorIsKeyboardFocusWithinChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
        }

        private void EditorValueChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            // An empty editor counts as uncommitted, as does any value that differs from Offset.
            IsUncommitted = !_Editor.Value.HasValue || _Editor.Value.Value != Offset;
        }

        /// <summary>
        /// Reverts an uncommitted editor value when the focus has moved out of the element and its child elements.
        /// </summary>
        protected override void OnIsKeyboardFocusWithinChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnIsKeyboardFocusWithinChanged(e);

            // Any editor value that was not applied is discarded once focus leaves the stop and
            // all its children.
            if (IsKeyboardFocusWithin is false)
            {
                // Focus leaving the thumb, restore uncommitted value
                RevertEditorValue();
            }
        }

        /// <summary>
        /// Called before the <see cref="UIElement.KeyDown" /> event occurs.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Return:
                    // Return on a fixed stop asks the slider to shift the other stops; on a
                    // movable stop it sets Offset directly.
                    TryApplyEditorValue(LinearGradientStopUpdateMode.AdjustValues);
                    // Focus moves onto the stop itself, so it stays within the control and the
                    // focus-leave revert does not run.
                    Focus();
                    e.Handled = true;
                    break;

                case Key.Escape:
                    RevertEditorValue();
                    Focus();
                    e.Handled = true;
                    break;

                // Case added for adjusting positions
                case Key.P:
                    // P always sets Offset directly, whether or not the stop is fixed.
                    TryApplyEditorValue(LinearGradientStopUpdateMode.AdjustPositions);
                    Focus();
                    e.Handled = true;
                    break;
            }
            base.OnKeyDown(e);
        }

        private enum LinearGradientStopUpdateMode
        {
            AdjustPositions,
            AdjustValues
        }

        private void TryApplyEditorValue(LinearGradientStopUpdateMode mode)
        {
            // Make sure the value is committed, otherwise ignore it
            if (_Editor is object && Offset != _Editor.Value)
            {
                if (_Editor.Value.HasValue)
                {
                    // A fixed stop does not move itself in AdjustValues mode. It reports the old
                    // and requested offsets and leaves Offset unchanged for the handler to deal
                    // with.
                    if (IsFixed && mode == LinearGradientStopUpdateMode.AdjustValues)
                    {
                        RaiseAdjustOffsetValuesEvent(_Editor.Value.Value);
                    }
                    else
                    {
                        // Setting Offset raises StopChanged and, for a movable stop, invalidates
                        // the parent's arrange.
                        Offset = _Editor.Value.Value;
                    }
                }
                else
                {
                    // An emptied editor cannot be applied, so the current Offset is restored.
                    RevertEditorValue();
                }
            }
        }

        private void RevertEditorValue()
        {
            // Also runs when the editor is empty, because null compares unequal to Offset.
            if (_Editor is object && Offset != _Editor.Value)
            {
                _Editor.Value = Offset;
                IsUncommitted = false;
            }
        }

        private void InvalidateParentArrange()
        {
            // Fixed stops never ask the parent to re-arrange; a parent that is not a
            // FrameworkElement is ignored.
            if (IsFixed is false && Parent is FrameworkElement fe)
            {
                fe.InvalidateArrange();
            }
        }
        #endregion //Template
        #region Layout

        /// <summary>
        /// Measures the child elements and uses the track size of the parent as the desired width.
        /// </summary>
        protected override Size MeasureOverride(Size availableSize)
        {
            // The stop's desired width is the whole track, so the track width is read from the
            // parent on every measure.
            if (Parent is FrameworkElement parent)
            {
                TrackSize = parent.ActualWidth;
            }

            var size = default(Size);
            foreach (UIElement child in GetChildren())
            {
                // Children get unbounded width, so their natural width shows up in DesiredSize.
                // Only the last child's desired size is kept.
                child.Measure(new Size(double.MaxValue, availableSize.Height));
                size = child.DesiredSize;
            }

            // The width reported is always the track size, whatever the children want.
            size.Width = TrackSize;
            return size;
        }

        /// <summary>
        /// When implementing ArrangeOverride, implementers should call Arrange on each visible child (children).
        /// </summary>
        protected override Size ArrangeOverride(Size finalSize)
        {
            foreach (UIElement child in GetChildren())
            {
                // A child wider than the slot is right-aligned and then shifted by
                // HorizontalOffset. For example, a width of 100, a child of 120 and an offset of
                // 10 give x = 100 - 120 + 10 = -10. Narrower children fill the whole slot.
                if (child.DesiredSize.Width > finalSize.Width)
                {
                    child.Arrange(new Rect(finalSize.Width - child.DesiredSize.Width + HorizontalOffset, 0.0, child.DesiredSize.Width, finalSize.Height));
                }
                else
                {
                    child.Arrange(new Rect(finalSize));
                }
            }

            return finalSize;
        }

        private IEnumerable<UIElement> GetChildren()
        {
            int lastIndex = VisualChildrenCount - 1;
            for (int i = 0, loopTo = lastIndex; i <= loopTo; i++)
            {
                if (GetVisualChild(i) is UIElement child)
                {
                    yield return child;
                }
            }
        }
        #endregion //Layout

        /// <summary>
        /// Updates the <see cref="Offset"/>.
        /// </summary>
        public void Update(double offset)
        {
            // Suppresses StopChanged and parent re-arrange while the value is set from outside, so
            // the caller's own update does not echo back as a user change.
            _IsInternalUpdate = true;

            Offset = offset;

            _IsInternalUpdate = false;
        }

        /// <summary>
        /// A single stop gives both colours the same value, so switching to dual colour starts with
        /// no visible split.
        /// </summary>
        public void Update(GradientStop gradientStop)
        {
            _IsInternalUpdate = true;

            Offset = gradientStop.Offset;
            Color = gradientStop.Color.ToWindowsColor();
            Color2 = gradientStop.Color.ToWindowsColor();

            _IsInternalUpdate = false;
        }

        /// <summary>
        /// Offset comes only from the first stop; the second stop's offset is ignored.
        /// </summary>
        public void Update(GradientStop gradientStop1, GradientStop gradientStop2)
        {
            _IsInternalUpdate = true;

            Offset = gradientStop1.Offset;
            Color = gradientStop1.Color.ToWindowsColor();
            Color2 = gradientStop2.Color.ToWindowsColor();

            _IsInternalUpdate = false;
        }

        public GradientStop GetGradientStop() => new GradientStop(Color.ToArgbColor(), Offset);

        /// <summary>
        /// Both stops share this stop's Offset and differ only in colour, which produces a hard
        /// colour change at that point.
        /// </summary>
        public (GradientStop gradientStop1, GradientStop gradientStop2) GetDualGradientStops() => (new GradientStop(Color.ToArgbColor(), Offset), new GradientStop(Color2.ToArgbColor(), Offset));

        private void RaiseStopChangedEvent()
        {
            var e = new RoutedEventArgs(StopChangedEvent, this);
            RaiseEvent(e);
        }

        /// <summary>
        /// Raises the <see cref="AdjustOffsetValuesEvent"/> event.
        /// </summary>
        /// <param name="offset">The new offset value.</param>
        private void RaiseAdjustOffsetValuesEvent(double offset)
        {
            // Old is the current Offset and new is the requested value; Offset itself is left as
            // it was.
            var e = new AdjustOffsetValuesRoutedEventArgs(AdjustOffsetValuesEvent, Offset, offset);
            RaiseEvent(e);
        }

        /// <summary>
        /// Positions can always be applied; values can only be applied when the stop is fixed,
        /// matching the only case in which a value request is raised.
        /// </summary>
        protected virtual void OnCanExecuteCommand(CanExecuteRoutedEventArgs e)
        {
            if (ReferenceEquals(e.Command, ApplyAndAdjustPositionsCommand))
            {
                e.CanExecute = true;
            }
            else if (ReferenceEquals(e.Command, ApplyAndAdjustValuesCommand))
            {
                e.CanExecute = IsFixed;
            }
        }

        protected virtual void OnExecutedCommand(ExecutedRoutedEventArgs e)
        {
            if (ReferenceEquals(e.Command, ApplyAndAdjustPositionsCommand))
            {
                TryApplyEditorValue(LinearGradientStopUpdateMode.AdjustPositions);
                // Brings focus back from the editor to the stop so focus stays within the control.
                Focus();
            }
            else if (ReferenceEquals(e.Command, ApplyAndAdjustValuesCommand))
            {
                TryApplyEditorValue(LinearGradientStopUpdateMode.AdjustValues);
                Focus();
            }
        }
    }
}
