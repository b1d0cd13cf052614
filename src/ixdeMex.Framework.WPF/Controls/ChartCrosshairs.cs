using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Renders an overlay with horizontal and vertical lines.
    /// </summary>
    public class ChartCrosshairs : FrameworkElement
    {
        /// <summary>
        /// Identifies the <see cref="Stroke"/> dependency property.
        /// </summary>
        /// <returns>The identifier for the <see cref="Stroke"/> dependency property.</returns>
        public static readonly DependencyProperty StrokeProperty = DependencyProperty.Register(nameof(Stroke), typeof(Brush), typeof(ChartCrosshairs), new FrameworkPropertyMetadata(null, (d, e) => ((ChartCrosshairs)d).UpdatePen()));

        /// <summary>
        /// Identifies the <see cref="StrokeThickness"/> dependency property.
        /// </summary>
        /// <returns>The identifier for the <see cref="StrokeThickness"/> dependency property.</returns>
        public static readonly DependencyProperty StrokeThicknessProperty = DependencyProperty.Register(nameof(StrokeThickness), typeof(double), typeof(ChartCrosshairs), new FrameworkPropertyMetadata(1d, (d, e) => ((ChartCrosshairs)d).UpdatePen()));

        /// <summary>
        /// Identifies the <see cref="Group"/> dependency property.
        /// </summary>
        /// <returns>The identifier for the <see cref="Group"/> dependency property.</returns>
        public static readonly DependencyProperty GroupProperty = DependencyProperty.Register(nameof(Group), typeof(string), typeof(ChartCrosshairs), new FrameworkPropertyMetadata(null, (d, e) => ((ChartCrosshairs)d).OnGroupChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue))));

        /// <summary>
        /// Identifies the <see cref="Crosshairs"/> dependency property.
        /// </summary>
        /// <returns>The identifier for the <see cref="Crosshairs"/> dependency property.</returns>
        public static readonly DependencyProperty CrosshairsProperty = DependencyProperty.Register(nameof(Crosshairs), typeof(ChartCrosshairsMode), typeof(ChartCrosshairs), new FrameworkPropertyMetadata() { DefaultValue = ChartCrosshairsMode.None });

        /// <summary>
        /// Identifies the <see cref="CrosshairsGroupMode"/> dependency property.
        /// </summary>
        /// <returns>The identifier for the <see cref="CrosshairsGroupMode"/> dependency property.</returns>
        public static readonly DependencyProperty CrosshairsGroupModeProperty = DependencyProperty.Register(nameof(CrosshairsGroupMode), typeof(ChartCrosshairsMode), typeof(ChartCrosshairs), new FrameworkPropertyMetadata() { DefaultValue = ChartCrosshairsMode.None });
        private Pen _Pen;
        private AliasedDrawingVisual _CrosshairsVisual;
        /// <summary>
        /// This registry is static and shared by every instance in the process, keyed by group
        /// name. It holds weak references, so instances that are not unregistered can still be
        /// collected.
        /// </summary>
        private static readonly WeakReferenceDictionary<ChartCrosshairs> _GroupElements = new WeakReferenceDictionary<ChartCrosshairs>();
        private UIElement _GroupScopeElement;
        /// <summary>
        /// This caches the peers that mirror this instance. It is rebuilt lazily on the next mouse
        /// move after being set to null on mouse leave or on a scope change.
        /// </summary>
        private IEnumerable<ChartCrosshairs> _TargetGroupElements;
        private CrosshairsPlacement _Placement;
        /// <summary>
        /// This stays at the origin, so full-size crosshairs span from (0,0) to the render size.
        /// </summary>
        private Point _BoundsTopLeft;

        /// <summary>
        /// Initializes a new instance of the <see cref="ChartCrosshairs"/> class.
        /// </summary>
        public ChartCrosshairs()
        {
            _CrosshairsVisual = new AliasedDrawingVisual();
            _BoundsTopLeft = new Point(0, 0);
            // The visual is registered as the single child that VisualChildrenCount and
            // GetVisualChild report; without this it would never be drawn.
            AddVisualChild(_CrosshairsVisual);

            // The high z-index keeps the overlay above sibling chart content in a Panel, and
            // turning off hit testing lets mouse input reach the parent, which supplies the events
            // this control listens to.
            Panel.SetZIndex(this, 100);
            IsHitTestVisible = false;
        }

        /// <summary>
        /// Gets or sets a brush that describes the stroke of the crosshairs lines.
        /// </summary>
        public Brush Stroke
        {
            get { return (Brush)GetValue(StrokeProperty); }
            set { SetValue(StrokeProperty, value); }
        }

        /// <summary>
        /// Gets or sets the width of the crosshairs lines.
        /// </summary>
        public double StrokeThickness
        {
            get { return (double)GetValue(StrokeThicknessProperty); }
            set { SetValue(StrokeThicknessProperty, value); }
        }

        /// <summary>
        /// Gets or sets a group identifier used to show crosshairs on other ChartCrosshairs with the same group identifier.
        /// </summary>
        public string Group
        {
            // Conversions.ToString turns an unset null into an empty string, so callers see ""
            // rather than null.
            get { return Conversions.ToString(GetValue(GroupProperty)); }
            set { SetValue(GroupProperty, value); }
        }

        private void OnGroupChanged(string oldValue, string newValue)
        {
            // The old group is unregistered before the scope is recomputed, and the new group is
            // registered after, so the registry never lists this instance under two groups.
            if (!string.IsNullOrEmpty(oldValue))
            {
                _GroupElements.Unregister(oldValue, this);
            }

            UpdateGroupScopeElement();

            if (!string.IsNullOrEmpty(newValue))
            {
                _GroupElements.Register(newValue, this);
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="ChartCrosshairsMode"/> of this instance.
        /// </summary>
        public ChartCrosshairsMode Crosshairs
        {
            get { return (ChartCrosshairsMode)GetValue(CrosshairsProperty); }
            set { SetValue(CrosshairsProperty, value); }
        }

        /// <summary>
        /// Gets or sets the <see cref="ChartCrosshairsMode"/> to use when this instance creates group crosshairs.
        /// </summary>
        public ChartCrosshairsMode CrosshairsGroupMode
        {
            get { return (ChartCrosshairsMode)GetValue(CrosshairsGroupModeProperty); }
            set { SetValue(CrosshairsGroupModeProperty, value); }
        }

        /// <summary>
        /// Gets the top left bound rendering crosshairs.
        /// </summary>
        protected Point BoundsTopLeft
        {
            get
            {
                return _BoundsTopLeft;
            }
        }

        /// <summary>
        /// Gets the bottom right bound when rendering crosshairs.
        /// </summary>
        protected Point BoundsBottomRight
        {
            get
            {
                return new Point(RenderSize.Width, RenderSize.Height);
            }
        }

        /// <summary>
        /// Gets a value indicating whether this Crosshairs can render.
        /// </summary>
        protected bool CanRender
        {
            get
            {
                return IsVisible && IsEnabled;
            }
        }

        #region Overrides

        /// <summary>
        /// Gets the number of visual children.
        /// </summary>
        protected override int VisualChildrenCount
        {
            get
            {
                return 1;
            }
        }

        /// <summary>
        /// Gets the visual child at the specified index.
        /// </summary>
        /// <param name="index">Index of the child.</param>
        /// <returns>Visual.</returns>
        protected override Visual GetVisualChild(int index)
        {
            return _CrosshairsVisual;
        }

        /// <summary>
        /// Called when the visual parent changed.
        /// </summary>
        /// <param name="oldParent">The old parent.</param>
        protected override void OnVisualParentChanged(DependencyObject oldParent)
        {
            // Handlers move with the parent. Without unsubscribing, an old parent would keep
            // driving, and keep alive, this instance.
            if (oldParent is UIElement oldUiParent)
            {
                oldUiParent.MouseEnter -= OnParentMouseEnter;
                oldUiParent.MouseMove -= OnParentMouseMove;
                oldUiParent.MouseLeave -= OnParentMouseLeave;
            }

            base.OnVisualParentChanged(oldParent);
            // The group scope depends on the ancestor chain, so it must be recomputed whenever the
            // parent changes.
            UpdateGroupScopeElement();

            if (VisualParent is UIElement newUiParent)
            {
                newUiParent.MouseEnter += OnParentMouseEnter;
                newUiParent.MouseMove += OnParentMouseMove;
                newUiParent.MouseLeave += OnParentMouseLeave;
            }
        }

        private void OnParentMouseEnter(object sender, MouseEventArgs e)
        {
        }

        private void OnParentMouseMove(object sender, MouseEventArgs e)
        {
            if (CanRender)
            {
                // The same local position is passed to every peer, so peers draw at identical
                // coordinates relative to themselves, not at the corresponding data point.
                var mousePosition = e.GetPosition(this);
                RenderCrosshairs(mousePosition, Crosshairs);
                // Peers are resolved after this instance draws, and only while this instance can
                // render.
                UpdateTargetGroupScopeElements();

                if (_TargetGroupElements != null)
                {
                    foreach (var item in _TargetGroupElements)
                    {
                        // Peers draw with their own group mode and pen, and no check is made on
                        // whether the peer itself is visible or enabled.
                        item.RenderCrosshairs(mousePosition, item.CrosshairsGroupMode);
                    }
                }
            }
        }

        private void OnParentMouseLeave(object sender, MouseEventArgs e)
        {
            // The peer cache is dropped so that instances added to the group since the last hover
            // are picked up next time. Peers are not cleared here and keep their last crosshairs.
            _TargetGroupElements = null;
            if (CanRender)
            {
                RenderEmpty();
            }
        }

        private void UpdatePen()
        {
            // A missing brush or a non-positive thickness disables drawing;
            // RenderCrosshairsInternal skips drawing while the pen is null.
            if (Stroke == null || StrokeThickness <= 0)
            {
                _Pen = null;
            }
            else
            {
                // The pen is frozen once here so every redraw can reuse it.
                _Pen = new Pen(Stroke, StrokeThickness).Frozen();
            }
        }

        private class CrosshairsPlacement
        {
            private Point _Point;
            private ChartCrosshairsMode _Mode;

            public CrosshairsPlacement(Point point, ChartCrosshairsMode mode)
            {
                _Point = point;
                _Mode = mode;
            }

            public Point Point
            {
                get
                {
                    return _Point;
                }
            }

            public ChartCrosshairsMode Mode
            {
                get
                {
                    return _Mode;
                }
            }
        }

        /// <summary>
        /// Sets a static crosshairs at the given position relative to the <see cref="Crosshairs"/> objekt.
        /// </summary>
        public void SetPlacementCrosshairs(Point pos, ChartCrosshairsMode mode)
        {
            _Placement = new CrosshairsPlacement(pos, mode);
            // The overlay is redrawn immediately so the static lines appear without waiting for
            // mouse movement, and any moving crosshairs are removed.
            RenderEmpty();
        }

        /// <summary>
        /// Clears the placement crosshairs.
        /// </summary>
        public void ClearPlacementCrosshairs()
        {
            _Placement = null;
            RenderEmpty();
        }

        private void RenderPlacementCrosshairs(DrawingContext dc)
        {
            var placement = _Placement;
            // The pen is read once here, but DrawLine accepts a null pen, so with no pen the
            // placement lines draw nothing.
            var pen = _Pen;

            if (placement != null)
            {
                if (placement.Mode == ChartCrosshairsMode.Both || placement.Mode == ChartCrosshairsMode.Horizontal)
                {
                    dc.DrawLine(pen, new Point(0, placement.Point.Y), new Point(RenderSize.Width, placement.Point.Y));
                }

                if (placement.Mode == ChartCrosshairsMode.Both || placement.Mode == ChartCrosshairsMode.Vertical)
                {
                    dc.DrawLine(pen, new Point(placement.Point.X, 0), new Point(placement.Point.X, RenderSize.Height));
                }
            }
        }

        /// <summary>
        /// Renders crosshairs only within the given bounds.
        /// </summary>
        public void RenderCrosshairsWithin(Point pos, ChartCrosshairsMode mode, Point topLeft, Point bottomRight)
        {
            // Requested bounds are clamped to the control's render area. For example, a
            // bottom-right of (500,300) on a 400x200 control becomes (400,200).
            topLeft.X = Math.Max(0, topLeft.X);
            topLeft.Y = Math.Max(0, topLeft.Y);
            bottomRight.X = Math.Min(RenderSize.Width, bottomRight.X);
            bottomRight.Y = Math.Min(RenderSize.Height, bottomRight.Y);
            RenderCrosshairsInternal(_Pen, pos, mode, topLeft, bottomRight);
        }

        /// <summary>
        /// Renders crosshairs to the given position.
        /// </summary>
        public void RenderCrosshairs(Point pos, ChartCrosshairsMode mode)
        {
            RenderCrosshairsInternal(_Pen, pos, mode, BoundsTopLeft, BoundsBottomRight);
        }

        private void RenderCrosshairsInternal(Pen pen, Point pos, ChartCrosshairsMode mode, Point topLeft, Point bottomRight)
        {
            // With no pen or a None mode, the visual is not reopened, so whatever was drawn last
            // stays visible.
            if (pen != null && mode != ChartCrosshairsMode.None)
            {
                // RenderOpen replaces all previous content of the visual, so the placement lines
                // must be redrawn on every frame.
                using (var dc = _CrosshairsVisual.RenderOpen())
                {
                    RenderPlacementCrosshairs(dc);

                    if (mode == ChartCrosshairsMode.Both || mode == ChartCrosshairsMode.Horizontal)
                    {
                        dc.DrawLine(pen, new Point(topLeft.X, pos.Y), new Point(bottomRight.X, pos.Y));
                    }

                    if (mode == ChartCrosshairsMode.Both || mode == ChartCrosshairsMode.Vertical)
                    {
                        dc.DrawLine(pen, new Point(pos.X, topLeft.Y), new Point(pos.X, bottomRight.Y));
                    }
                }
            }
        }

        /// <summary>
        /// Clears any rendering and shows nothing.
        /// </summary>
        public void RenderEmpty()
        {
            // This keeps the placement crosshairs and drops only the moving ones.
            using (var dc = _CrosshairsVisual.RenderOpen())
            {
                RenderPlacementCrosshairs(dc);
            }
        }
        #endregion

        #region Scope
        private void UpdateTargetGroupScopeElements()
        {
            // Peers are computed only once per cache lifetime, and only when this instance has a
            // group and has found a scope ancestor.
            if (_TargetGroupElements == null && !string.IsNullOrEmpty(Group) && _GroupScopeElement != null)
            {
                // A peer qualifies only when it shares the same scope element and has a group mode
                // other than None. ToList takes a snapshot, so registry changes are not seen until
                // the cache is reset.
                _TargetGroupElements = _GroupElements.GetItems(Group).Where(x => x != this && x._GroupScopeElement == _GroupScopeElement && x.CrosshairsGroupMode!= ChartCrosshairsMode.None).ToList();
            }
        }

        private void UpdateGroupScopeElement()
        {
            // Any scope change invalidates the cached peers, since membership depends on the
            // scope.
            _TargetGroupElements = null;

            if (!string.IsNullOrEmpty(Group) && VisualParent != null)
            {
                // The nearest ancestor marked as a group scope bounds mirroring. Instances in the
                // same group but under different scopes never mirror each other.
                _GroupScopeElement = TreeHelper.FindParent<UIElement>(this, false, x => ChartView.GetIsGroupScope(x));
            }
            else
            {
                _GroupScopeElement = null;
            }
        }
        #endregion
    }
}
