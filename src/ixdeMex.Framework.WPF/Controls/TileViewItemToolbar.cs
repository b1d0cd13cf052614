/*
 * Defines a toolbar that sits inside a TileViewItem and picks which corner of it to occupy. When
 * the toolbar is loaded or reparented, it walks up the tree to find its owning TileViewItem, and
 * it clears the owner on unload. UpdatePosition chooses one of four corners from the owner's grid
 * coordinates, the panel's GridSize and GridSpacing, and the rendered size of the template's
 * "container" element. Position is recomputed when IsOpen turns true, when PositionTolerance
 * changes, and when the container resizes.
 */
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TileViewItemToolbar : ItemsControl
    {
        static TileViewItemToolbar()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TileViewItemToolbar), new FrameworkPropertyMetadata(typeof(TileViewItemToolbar)));
        }

        public TileViewItemToolbar()
        {
            Loaded += OnLoaded;
            Unloaded += OnUnLoaded;
        }

        #region Owner

        /// <summary>
        /// The key is private, so only this class can set Owner. A change of owner does not
        /// recompute Position by itself.
        /// </summary>
        private static readonly DependencyPropertyKey OwnerPropertyKey = DependencyProperty.RegisterReadOnly("Owner", typeof(TileViewItem), typeof(TileViewItemToolbar), new PropertyMetadata((object)null, (d, e) => ((TileViewItemToolbar)d).OnOwnerChanged((TileViewItem)e.OldValue, (TileViewItem)e.NewValue)));

        public static readonly DependencyProperty OwnerProperty = OwnerPropertyKey.DependencyProperty;

        public TileViewItem Owner
        {
            get => (TileViewItem)GetValue(OwnerProperty);
            private set => SetValue(OwnerPropertyKey, value);
        }

        private void OnOwnerChanged(TileViewItem oldValue, TileViewItem newValue)
        {
        }

        #endregion // Owner

        #region Is Open

        public static readonly DependencyProperty IsOpenProperty = DependencyProperty.Register(nameof(IsOpen), typeof(bool), typeof(TileViewItemToolbar), new PropertyMetadata(false, (d, e) => ((TileViewItemToolbar)d).OnIsOpenChanged((bool)e.OldValue, (bool)e.NewValue)));

        public bool IsOpen
        {
            get => (bool)GetValue(IsOpenProperty);
            set => SetValue(IsOpenProperty, value);
        }

        /// <summary>
        /// Only opening recomputes the position. Closing keeps the last corner.
        /// </summary>
        private void OnIsOpenChanged(bool oldValue, bool newValue)
        {
            if (newValue)
            {
                UpdatePosition();
            }
        }

        #endregion // Is Open

        #region Position

        /// <summary>
        /// Read-only and written only by UpdatePosition. Starts at TopLeft.
        /// </summary>
        private static readonly DependencyPropertyKey PositionPropertyKey = DependencyProperty.RegisterReadOnly(nameof(Position), typeof(TileViewItemToolbarPosition), typeof(TileViewItemToolbar), new PropertyMetadata(TileViewItemToolbarPosition.TopLeft, (d, e) => ((TileViewItemToolbar)d).OnPositionChanged((TileViewItemToolbarPosition)e.OldValue, (TileViewItemToolbarPosition)e.NewValue)));

        public static readonly DependencyProperty PositionProperty = PositionPropertyKey.DependencyProperty;

        public TileViewItemToolbarPosition Position
        {
            get => (TileViewItemToolbarPosition)GetValue(PositionProperty);
            private set => SetValue(PositionPropertyKey, value);
        }

        private void OnPositionChanged(TileViewItemToolbarPosition oldValue, TileViewItemToolbarPosition newValue)
        {
        }

        #endregion // Position

        #region PositionTolerance

        /// <summary>
        /// Defaults to 0. Any change recomputes the position at once, and the value widens both
        /// edge tests in UpdatePosition.
        /// </summary>
        public static readonly DependencyProperty PositionToleranceProperty = DependencyProperty.Register(nameof(PositionTolerance), typeof(double), typeof(TileViewItemToolbar), new FrameworkPropertyMetadata(0d, (d, e) => ((TileViewItemToolbar)d).UpdatePosition()));

        public double PositionTolerance
        {
            get => Conversions.ToDouble(GetValue(PositionToleranceProperty));
            set => SetValue(PositionToleranceProperty, value);
        }

        #endregion // PositionTolerance

        #region Active Mode

        public static readonly DependencyProperty ActiveModeProperty = DependencyProperty.Register(nameof(ActiveMode), typeof(TileViewItemToolbarActiveMode), typeof(TileViewItemToolbar), new PropertyMetadata(TileViewItemToolbarActiveMode.Explicit));

        public TileViewItemToolbarActiveMode ActiveMode
        {
            get => (TileViewItemToolbarActiveMode)GetValue(ActiveModeProperty);
            set => SetValue(ActiveModeProperty, value);
        }

        #endregion // Active Mode

        private FrameworkElement _Canvas;
        private FrameworkElement _Container;

        /// <summary>
        /// The template must contain a FrameworkElement named "container", or the SizeChanged
        /// hookup below throws NullReferenceException.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _Canvas = GetTemplateChild("canvas") as FrameworkElement;
            _Container = GetTemplateChild("container") as FrameworkElement;
            // A resize of the container can change the outcome of both edge tests, so the corner
            // is recomputed.
            _Container.SizeChanged += (s, e) => UpdatePosition();
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            UpdateOwner();
        }

        private void OnUnLoaded(object sender, RoutedEventArgs e)
        {
            // While unloaded, Owner is null, so UpdatePosition leaves Position unchanged.
            Owner = null;
        }

        protected override void OnVisualParentChanged(DependencyObject oldParent)
        {
            base.OnVisualParentChanged(oldParent);

            // Reparenting before load is skipped because OnLoaded sets the owner anyway.
            if (IsLoaded)
            {
                UpdateOwner();
            }
        }

        private void UpdateOwner()
        {
            Owner = this.FindParent<TileViewItem>();
        }

        /// <summary>
        /// Does nothing when there is no owner or the owner has no Panel. Example: GridSize 100,
        /// GridSpacing 10, GridX 3 gives posX = 300 + 20 = 320. With a container 200 wide, a panel
        /// 500 wide and tolerance 0, 520 &gt; 500 selects TopRight. Then GridY 1 gives posY = 100,
        /// and a container 120 high gives 100 - 120 &lt; 0, so the result becomes BottomRight.
        /// </summary>
        private void UpdatePosition()
        {
            var panel = Owner?.Panel;

            if (!(panel is null))
            {
                var pos = TileViewItemToolbarPosition.TopLeft;

                // X
                var x = Owner.GridX;
                var posX = x * panel.GridSize + (x - 1) * panel.GridSpacing;

                if (posX + _Container.RenderSize.Width > (panel.ActualWidth + PositionTolerance))
                {
                    pos = TileViewItemToolbarPosition.TopRight;
                }

                // Y
                var y = Owner.GridY;
                var posY = y * panel.GridSize + (y - 1) * panel.GridSpacing;

                // The vertical test keeps the horizontal side chosen above and only flips to the
                // matching bottom corner.
                if (posY - _Container.RenderSize.Height + PositionTolerance < 0d)
                {
                    switch (pos)
                    {
                        case TileViewItemToolbarPosition.TopRight:
                            {
                                pos = TileViewItemToolbarPosition.BottomRight;
                                break;
                            }

                        default:
                            {
                                pos = TileViewItemToolbarPosition.BottomLeft;
                                break;
                            }
                    }
                }

                // Assigned once at the end, so the change callback fires at most once per call.
                Position = pos;
            }
        }
    }
}
