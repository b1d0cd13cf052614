/*
 * A WPF control that edits an ordered list of gradient stops through three template parts: a max
 * stop, a min stop and a track holding the stops in between. A new Gradient value updates the
 * track's offset range, the read-only GradientBrush preview and the stop parts built from it. When
 * a stop part raises its change or offset-adjust routed event, class handlers build a new
 * LinearGradient from the parts and assign it back to Gradient. The _IsInternalUpdate flag keeps
 * that write-back from recreating the parts that produced it. Header and Footer are kept as
 * logical children, and HasHeader and HasFooter record whether each is set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using ixdeMex;
using ixdeMex.Framework.Core.Media;
using ixdeMex.Framework.WPF.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Every method that touches the stop parts first checks _HasTemplateParts or a null track. A
    /// template without the parts therefore still works, and Gradient then drives only
    /// GradientBrush.
    /// </summary>
    public class LinearGradientSlider : System.Windows.Controls.Control
    {
        public LinearGradientSlider()
        {
        }

        // control parts
        public const string MaxStopName = "PART_MaxStop";
        public const string MinStopName = "PART_MinStop";
        public const string TrackName = "PART_Track";
        /// <summary>
        /// Resolved in OnApplyTemplate; each stays null when the template has no element of that
        /// name and type.
        /// </summary>
        LinearGradientStop _MaxStop;
        LinearGradientStop _MinStop;
        LinearGradientTrack _Track;

        /// <summary>
        /// True only during the rebuild in OnStopChanged. While it is set, UpdatePartsFromGradient
        /// keeps the existing parts instead of recreating them from the gradient they just
        /// produced.
        /// </summary>
        bool _IsInternalUpdate = false;
        /// <summary>
        /// True only when all three parts were found. OnAdjustOffsetValues, UpdatePartsFromGradient
        /// and UpdateGradientFromParts do nothing while it is false.
        /// </summary>
        bool _HasTemplateParts = false;

        #region Constructors
        static LinearGradientSlider()
        {
            // Makes the control look up its default style keyed by its own type rather than by
            // Control's.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(typeof(LinearGradientSlider)));
            // Gives this control the inheriting BackgroundSource property, so a value set here
            // flows down to elements inside its template.
            BackgroundSourceProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, System.Windows.FrameworkPropertyMetadataOptions.Inherits));
            // Class handlers run for StopChanged events that reach any instance, before its
            // instance handlers; d is the slider the handler belongs to, so the cast holds.
            System.Windows.EventManager.RegisterClassHandler(typeof(LinearGradientSlider), LinearGradientStop.StopChangedEvent, new System.Windows.RoutedEventHandler((d, e) => ((LinearGradientSlider)d).OnStopChanged((System.Windows.RoutedEventArgs)e)));

            // The cast assumes AdjustOffsetValues is always raised with
            // AdjustOffsetValuesRoutedEventArgs.
            System.Windows.EventManager.RegisterClassHandler(typeof(LinearGradientSlider), LinearGradientStop.AdjustOffsetValuesEvent, new System.Windows.RoutedEventHandler((d, e) => ((LinearGradientSlider)d).OnAdjustOffsetValues((AdjustOffsetValuesRoutedEventArgs)e)));
        }
        #endregion

        /// <summary>
        /// Ten colors in adjacent pairs, each pairing an opaque color with the same RGB at alpha
        /// 127; White is paired with Transparent.
        /// </summary>
        static IEnumerable<System.Windows.Media.Color> _DefaultStandardColors = new System.Windows.Media.Color[] { System.Windows.Media.Color.FromRgb(196, 58, 0), System.Windows.Media.Color.FromArgb(127, 196, 58, 0), System.Windows.Media.Color.FromRgb(255, 255, 51), System.Windows.Media.Color.FromArgb(127, 255, 255, 51), System.Windows.Media.Colors.White, System.Windows.Media.Colors.Transparent, System.Windows.Media.Color.FromArgb(127, 51, 255, 255), System.Windows.Media.Color.FromRgb(51, 255, 255), System.Windows.Media.Color.FromArgb(127, 189, 65, 255), System.Windows.Media.Color.FromRgb(189, 65, 255) };

        /// <summary>
        /// Shared by all instances; each call returns the same static sequence.
        /// </summary>
        public static IEnumerable<System.Windows.Media.Color> DefaultStandardColors
        {
            get
            {
                return _DefaultStandardColors;
            }
        }

        #region Logical children
        /// <summary>
        /// Yields Header, then Footer, then the base's logical children. This keeps the objects
        /// added as logical children in OnHeaderChanged and OnFooterChanged visible to logical tree
        /// walks.
        /// </summary>
        protected override System.Collections.IEnumerator LogicalChildren
        {
            get
            {
                if (Header is not null)
                    yield return Header;
                if (Footer is not null)
                    yield return Footer;
                {
                    // The base enumerator may be null, so it is checked before enumerating.
                    var withBlock = base.LogicalChildren;
                    if (withBlock is not null)
                    {
                        while (withBlock.MoveNext())
                            yield return withBlock.Current;
                    }
                }
            }
        }
        #endregion

        #region Dependency properties

        #region Orientation
        /// <summary>
        /// Defaults to Vertical. A change rebuilds only the preview brush, because only the brush
        /// angle depends on orientation.
        /// </summary>
        public static readonly System.Windows.DependencyProperty OrientationProperty = System.Windows.DependencyProperty.Register("Orientation", typeof(System.Windows.Controls.Orientation), typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(System.Windows.Controls.Orientation.Vertical, (d, e) => ((LinearGradientSlider)d).OnOrientationChanged((System.Windows.Controls.Orientation)e.OldValue, (System.Windows.Controls.Orientation)e.NewValue)));

        [System.ComponentModel.Bindable(true), System.ComponentModel.Category("Common")]
        public System.Windows.Controls.Orientation Orientation
        {
            get
            {
                return (System.Windows.Controls.Orientation)GetValue(OrientationProperty);
            }

            set
            {
                SetValue(OrientationProperty, value);
            }
        }

        /// <summary>
        /// The parts and track range do not depend on orientation, so only the brush is redone.
        /// </summary>
        void OnOrientationChanged(System.Windows.Controls.Orientation oldValue, System.Windows.Controls.Orientation newValue)
        {
            UpdateGradientBrush();
        }
        #endregion

        #region Gradient
        /// <summary>
        /// Binds two-way by default, so the gradient rebuilt from the parts is written back to a
        /// bound source even without Mode=TwoWay.
        /// </summary>
        public static readonly System.Windows.DependencyProperty GradientProperty = System.Windows.DependencyProperty.Register("Gradient", typeof(LinearGradient), typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, System.Windows.FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((LinearGradientSlider)d).OnGradientChanged((LinearGradient)e.OldValue, (LinearGradient)e.NewValue)));

        public LinearGradient Gradient
        {
            get
            {
                return (LinearGradient)GetValue(GradientProperty);
            }

            set
            {
                SetValue(GradientProperty, value);
            }
        }

        /// <summary>
        /// Runs the range first, then the brush, then the parts. During an internal update the
        /// parts step is skipped, but the range and brush still follow the new gradient.
        /// </summary>
        void OnGradientChanged(LinearGradient oldValue, LinearGradient newValue)
        {
            UpdateRange();

            UpdateGradientBrush();
            UpdatePartsFromGradient();
        }
        #endregion

        #region Format
        /// <summary>
        /// Attached and inheriting, so a string set on the slider or on any ancestor reaches the
        /// elements inside it.
        /// </summary>
        public static readonly System.Windows.DependencyProperty FormatterProperty = System.Windows.DependencyProperty.RegisterAttached("Formatter", typeof(string), typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, System.Windows.FrameworkPropertyMetadataOptions.Inherits));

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
        #endregion

        #region Units
        public static readonly System.Windows.DependencyProperty UnitsProperty = System.Windows.DependencyProperty.RegisterAttached("Units", typeof(string), typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, System.Windows.FrameworkPropertyMetadataOptions.Inherits));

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
        #endregion

        #region GradientBrush

        /// <summary>
        /// The key stays private so only UpdateGradientBrush can set the brush. Templates bind to
        /// the public property below.
        /// </summary>
        static readonly System.Windows.DependencyPropertyKey GradientBrushPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly("GradientBrush", typeof(System.Windows.Media.Brush), typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null));

        public static readonly System.Windows.DependencyProperty GradientBrushProperty = GradientBrushPropertyKey.DependencyProperty;

        public System.Windows.Media.Brush GradientBrush
        {
            get
            {
                return (System.Windows.Media.Brush)GetValue(GradientBrushProperty);
            }

            private set
            {
                SetValue(GradientBrushPropertyKey, value);
            }
        }
        #endregion

        #region Background Source
        /// <summary>
        /// Attached, inheriting and owned by FrameworkElement, so it can be set on any ancestor and
        /// flow down; the static constructor adds this control as an owner.
        /// </summary>
        public static System.Windows.DependencyProperty BackgroundSourceProperty = System.Windows.DependencyProperty.RegisterAttached("BackgroundSource", typeof(System.Windows.FrameworkElement), typeof(System.Windows.FrameworkElement), new System.Windows.FrameworkPropertyMetadata(null, System.Windows.FrameworkPropertyMetadataOptions.Inherits));

        public static System.Windows.FrameworkElement GetBackgroundSource(System.Windows.DependencyObject target)
        {
            return (System.Windows.FrameworkElement)target.GetValue(BackgroundSourceProperty);
        }

        public static void SetBackgroundSource(System.Windows.DependencyObject target, System.Windows.FrameworkElement value)
        {
            target.SetValue(BackgroundSourceProperty, value);
        }

        public System.Windows.FrameworkElement BackgroundSource
        {
            get
            {
                return (System.Windows.FrameworkElement)GetValue(BackgroundSourceProperty);
            }

            set
            {
                SetValue(BackgroundSourceProperty, value);
            }
        }
        #endregion

        #region Header
        /// <summary>
        /// Reuses HeaderedContentControl's Header property through AddOwner, so it is the same
        /// property identity with this control's change callback.
        /// </summary>
        public static readonly System.Windows.DependencyProperty HeaderProperty = System.Windows.Controls.HeaderedContentControl.HeaderProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnHeaderChanged));

        private static readonly System.Windows.DependencyPropertyKey HasHeaderPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(false));

        /// <summary>
        /// Read-only to callers; its value is set only from the Header change callback.
        /// </summary>
        public static System.Windows.DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

        public static readonly System.Windows.DependencyProperty HeaderTemplateProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));

        public static readonly System.Windows.DependencyProperty HeaderTemplateSelectorProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));

        public static readonly System.Windows.DependencyProperty HeaderStringFormatProperty = System.Windows.Controls.HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));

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

        /// <summary>
        /// HasHeader becomes true whenever the new header is non-null, so a template can hide the
        /// header area when none is set.
        /// </summary>
        private static void OnHeaderChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            var ctl = (LinearGradientSlider)d;
            ctl.SetValue(HasHeaderPropertyKey, e.NewValue is not null);
            ctl.OnHeaderChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Moves the header from the old logical parent registration to the new one. An override
        /// should call this base method to keep the registration in step with LogicalChildren.
        /// </summary>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(oldHeader);
            AddLogicalChild(newHeader);
        }

        public bool HasHeader
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasHeaderProperty));
            }

            private set
            {
                SetValue(HasHeaderPropertyKey, value);
            }
        }

        public System.Windows.DataTemplate HeaderTemplate
        {
            get
            {
                return (System.Windows.DataTemplate)GetValue(HeaderTemplateProperty);
            }

            set
            {
                SetValue(HeaderTemplateProperty, value);
            }
        }

        private static void OnHeaderTemplateChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((LinearGradientSlider)d).OnHeaderTemplateChanged((System.Windows.DataTemplate)e.OldValue, (System.Windows.DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses; the new template is already stored by the property system
        /// before this runs.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(System.Windows.DataTemplate oldHeaderTemplate, System.Windows.DataTemplate newHeaderTemplate)
        {
        }

        public System.Windows.Controls.DataTemplateSelector HeaderTemplateSelector
        {
            get
            {
                return (System.Windows.Controls.DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
            }

            set
            {
                SetValue(HeaderTemplateSelectorProperty, value);
            }
        }

        private static void OnHeaderTemplateSelectorChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((LinearGradientSlider)d).OnHeaderTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnHeaderTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldHeaderTemplateSelector, System.Windows.Controls.DataTemplateSelector newHeaderTemplateSelector)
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

        private static void OnHeaderStringFormatChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((LinearGradientSlider)d).OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }
        #endregion

        #region Footer
        /// <summary>
        /// Taken over from ContentControl's Footer property through AddOwner, in the same way
        /// Header comes from HeaderedContentControl.
        /// </summary>
        public static readonly System.Windows.DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnFooterChanged));

        private static readonly System.Windows.DependencyPropertyKey HasFooterPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(false));

        public static System.Windows.DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

        public static readonly System.Windows.DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnFooterTemplateChanged));

        public static readonly System.Windows.DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));

        public static readonly System.Windows.DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(LinearGradientSlider), new System.Windows.FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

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

        private static void OnFooterChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            var ctl = (LinearGradientSlider)d;
            // Mirrors the header callback: HasFooter follows whether the new footer is non-null.
            ctl.SetValue(HasFooterPropertyKey, e.NewValue is not null);
            ctl.OnFooterChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Like OnHeaderChanged, this keeps the footer registered as a logical child; an override
        /// should call the base.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(oldFooter);
            AddLogicalChild(newFooter);
        }

        public bool HasFooter
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasFooterProperty));
            }

            private set
            {
                SetValue(HasFooterPropertyKey, value);
            }
        }

        public System.Windows.DataTemplate FooterTemplate
        {
            get
            {
                return (System.Windows.DataTemplate)GetValue(FooterTemplateProperty);
            }

            set
            {
                SetValue(FooterTemplateProperty, value);
            }
        }

        private static void OnFooterTemplateChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((LinearGradientSlider)d).OnFooterTemplateChanged((System.Windows.DataTemplate)e.OldValue, (System.Windows.DataTemplate)e.NewValue);
        }

        protected virtual void OnFooterTemplateChanged(System.Windows.DataTemplate oldFooterTemplate, System.Windows.DataTemplate newFooterTemplate)
        {
        }

        public System.Windows.Controls.DataTemplateSelector FooterTemplateSelector
        {
            get
            {
                return (System.Windows.Controls.DataTemplateSelector)GetValue(FooterTemplateSelectorProperty);
            }

            set
            {
                SetValue(FooterTemplateSelectorProperty, value);
            }
        }

        private static void OnFooterTemplateSelectorChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((LinearGradientSlider)d).OnFooterTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnFooterTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldFooterTemplateSelector, System.Windows.Controls.DataTemplateSelector newFooterTemplateSelector)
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

        private static void OnFooterStringFormatChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((LinearGradientSlider)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }
        #endregion

        #endregion

        #region Template parts
        /// <summary>
        /// The as cast yields null when the part is missing or of another type, so an incomplete
        /// template throws nothing here.
        /// </summary>
        private void SetTemplatePart<T>(ref T target, string name) where T : System.Windows.DependencyObject
        {
            target = GetTemplateChild(name) as T;
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            SetTemplatePart(ref _MaxStop, MaxStopName);
            SetTemplatePart(ref _MinStop, MinStopName);
            SetTemplatePart(ref _Track, TrackName);
            // Only a complete set of all three parts enables the part-based updates.
            _HasTemplateParts = _MaxStop is not null && _MinStop is not null && _Track is not null;

            // Gradient may be set before the template exists, so the range and parts are synced
            // here. UpdateRange runs first because it needs only the track.
            UpdateRange();
            UpdatePartsFromGradient();
        }
        #endregion

        #region Event handler
        /// <summary>
        /// Assigning Gradient inside UpdateGradientFromParts re-enters OnGradientChanged
        /// synchronously. The flag makes UpdatePartsFromGradient keep the parts during that call.
        /// </summary>
        private void OnStopChanged(System.Windows.RoutedEventArgs e)
        {
            _IsInternalUpdate = true;
            UpdateGradientFromParts();
            _IsInternalUpdate = false;

            // Marking the event handled stops it from reaching the handlers of an enclosing
            // slider.
            e.Handled = true;
        }

        private void OnAdjustOffsetValues(AdjustOffsetValuesRoutedEventArgs e)
        {
            if (_HasTemplateParts)
            {
                // Whichever end stop sits at the old offset takes the new one. Example: min 0.0,
                // max 1.0, OldOffset 0.0, NewOffset 0.2 gives min 0.2 and max 1.0; if both ends
                // sat at the old offset, both move.
                double min = e.OldOffset == _MinStop.Offset ? e.NewOffset : _MinStop.Offset;
                double max = e.OldOffset == _MaxStop.Offset ? e.NewOffset : _MaxStop.Offset;

                // The track receives the new range before the end stops move. It is then
                // re-arranged, and the gradient is rebuilt from the moved parts.
                _Track.AdjustStopOffsets(min, max);
                _MinStop.Update(min);
                _MaxStop.Update(max);
                _Track.InvalidateArrange();
                UpdateGradientFromParts();

                // Handled only when the parts exist; otherwise the event keeps routing.
                e.Handled = true;
            }
        }
        #endregion

        #region Helper methods
        /// <summary>
        /// MaxOffset comes from the first stop and MinOffset from the last. With one stop,
        /// MaxOffset is its offset and MinOffset is 0; with no gradient or no stops, both are 0.
        /// </summary>
        private void UpdateRange()
        {
            if (_Track is not null)
            {
                _Track.MaxOffset = Gradient is null || Gradient.Count < 1 ? 0 : Gradient.Select(x => x.Offset).First();

                _Track.MinOffset = Gradient is null || Gradient.Count < 2 ? 0 : Gradient.Select(x => x.Offset).Last();
            }
        }

        private void UpdatePartsFromGradient()
        {
            // Skipped while the gradient came from the parts themselves, and whenever any part is
            // missing.
            if (Gradient is not null && !_IsInternalUpdate && _HasTemplateParts)
            {
                // update max and min
                if (Gradient.Count >= 1)
                {
                    // The first stop drives the max part and the last stop drives the min part;
                    // with a single stop only the max part changes.
                    _MaxStop.Update(Gradient.First());
                }
                if (Gradient.Count >= 2)
                {
                    _MinStop.Update(Gradient.Last());
                }

                // remove the track stops
                ClearTrackStops();

                // create track stops
                if (Gradient.Count >= 3)
                {
                    GradientStop nextStop = default;
                    var loopTo = Gradient.Count - 2;
                    // Walks the inner stops from index 1 to Count-2. Two adjacent stops with equal
                    // offsets become one dual-color part, and the extra i += 1 skips the second.
                    // Example: offsets [1.0, 0.6, 0.6, 0.3, 0.0]: at i=1 the two 0.6 stops pair
                    // and i moves on to 3, where 0.3 becomes a single part; 1.0 and 0.0 stay with
                    // the max and min parts.
                    for (int i = 1; i <= loopTo; i++)
                    {
                        var prevStop = Gradient.ElementAtOrDefault(i);
                        // checked makes an overflowing index throw rather than wrap.
                        nextStop = Gradient.ElementAtOrDefault(checked(i + 1));

                        LinearGradientStop item;
                        if (prevStop.Offset == nextStop.Offset)
                        {
                            item = new LinearGradientStop(true);
                            item.Update(prevStop, nextStop);

                            i += 1;
                        }
                        else
                        {
                            item = new LinearGradientStop(false);
                            item.Update(prevStop);
                        }

                        // Parts are added to the track in gradient order.
                        _Track.Children.Add(item);
                    }
                }
            }
        }

        /// <summary>
        /// Called before recreating the inner stops, so parts from an earlier gradient do not
        /// remain beside the new ones.
        /// </summary>
        private void ClearTrackStops()
        {
            _Track.RemoveChildren<LinearGradientStop>();
        }

        /// <summary>
        /// Reverses the split made by UpdatePartsFromGradient: the max part first, then the track's
        /// stops in the order GetOrderedGradientStops returns, then the min part. A dual-color part
        /// contributes two stops, which later become one dual part again when their offsets match.
        /// </summary>
        private void UpdateGradientFromParts()
        {
            if (_HasTemplateParts)
            {
                var stops = new List<GradientStop>();

                stops.Add(_MaxStop.GetGradientStop());
                foreach (var item in _Track.GetOrderedGradientStops())
                {
                    if (item.IsDualColor)
                    {
                        var stopsItem = item.GetDualGradientStops();

                        stops.Add(stopsItem.Item1);
                        stops.Add(stopsItem.Item2);
                    }
                    else
                    {
                        stops.Add(item.GetGradientStop());
                    }
                }
                stops.Add(_MinStop.GetGradientStop());

                // A new LinearGradient is assigned. It then passes through OnGradientChanged and,
                // because of the two-way default, out to any bound source.
                Gradient = new LinearGradient(stops);
            }
        }

        private void UpdateGradientBrush()
        {
            // No gradient or no stops clears the brush.
            if (Gradient is null || Gradient.Count == 0)
            {
                GradientBrush = null;
            }
            else if (Gradient.Count == 1)
            {
                // A single stop gives a solid brush of its color, since a gradient brush needs two
                // ends.
                var gstop = Gradient.ElementAtOrDefault(0);

                GradientBrush = (new System.Windows.Media.SolidColorBrush(gstop.Color.ToWindowsColor())).Frozen();
            }
            else
            {
                // minStop is the first stop and maxStop is the last; CreateGradientStop measures
                // each offset from the last one.
                var minStop = Gradient.First();
                var maxStop = Gradient.Last();

                var rawStops = Gradient.Select(x => CreateGradientStop(x, minStop, maxStop));

                // At 90 degrees the brush runs top to bottom for Vertical; at 0 degrees it runs
                // left to right for Horizontal.
                var angle = Orientation == System.Windows.Controls.Orientation.Vertical ? 90.0 : 0.0;
                GradientBrush = (new System.Windows.Media.LinearGradientBrush(new System.Windows.Media.GradientStopCollection(rawStops), angle)).Frozen();
            }
        }

        /// <summary>
        /// Maps a stop's offset to a brush offset: its distance from max.Offset divided by the span
        /// between the two ends. Example: first offset 1.0, last 0.0, source 0.25 gives range 1.0
        /// and percent |(0.0 - 0.25) / 1.0| = 0.25. Ends at 2.0 and 0.0 with a source of 0.5 also
        /// give 0.25.
        /// </summary>
        private System.Windows.Media.GradientStop CreateGradientStop(GradientStop source, GradientStop min, GradientStop max)
        {
            var range = Math.Abs(max.Offset - min.Offset);
            var percent = Math.Abs((max.Offset - source.Offset) / range);

            return new System.Windows.Media.GradientStop(source.Color.ToWindowsColor(), percent);
        }
        #endregion
    }
}
