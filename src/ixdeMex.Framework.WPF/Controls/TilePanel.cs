using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    // represents a custom panel that supports the absolutely positioning of its children
    // children are of type TileViewItem and where each the panel automatically grows and shrinks 
    // as children are added and resized to restrict excess space.
    public class TilePanel : Panel
    {
        // represents the size of each grid cell used for internal measuring and layout between children
        public static readonly DependencyProperty GridSizeProperty = DependencyProperty.Register("GridSize", typeof(double), typeof(TilePanel)
            , new FrameworkPropertyMetadata(48.0, FrameworkPropertyMetadataOptions.AffectsMeasure, OnUpdateGridSize));

        // represents the spacing each child should use between other children
        public static readonly DependencyProperty GridSpacingProperty = DependencyProperty.Register("GridSpacing", typeof(double), typeof(TilePanel)
            , new FrameworkPropertyMetadata(5.0, FrameworkPropertyMetadataOptions.AffectsMeasure));

        // represents the number of grid cells to restrict the panel's width
        public static readonly DependencyProperty GridWidthProperty = DependencyProperty.Register("GridWidth", typeof(double), typeof(TilePanel)
            , new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsMeasure));

        // represents the number of grid cells to restrict the panel's height
        public static readonly DependencyProperty GridHeightProperty = DependencyProperty.Register("GridHeight", typeof(double), typeof(TilePanel)
            , new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsMeasure));

        // represents the brush to apply to the background of each grid cell
        public static readonly DependencyProperty GridBackgroundProperty = DependencyProperty.Register("GridBackground", typeof(Brush), typeof(TilePanel), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender, OnGridBackgroundUpdated));

        // represents whether the grid cells should be made visible to the user
        public static readonly DependencyProperty ShowGridProperty = DependencyProperty.Register("ShowGrid", typeof(bool), typeof(TilePanel), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender));

        private static DependencyPropertyKey IsDraggingPropertyKey = DependencyProperty.RegisterReadOnly("IsDragging", typeof(bool), typeof(TilePanel), new FrameworkPropertyMetadata(false));

        // represents whether or not the user is dragging to change the panel's dimensions
        public static DependencyProperty IsDraggingProperty = IsDraggingPropertyKey.DependencyProperty;

        private ScrollViewer _ScrollViewer;

        static TilePanel()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(TilePanel), new FrameworkPropertyMetadata(typeof(TilePanel)));
        }

        public TilePanel()
        {
            Loaded += OnLoaded;
        }

        public double GridSize
        {
            get
            {
                return (double)GetValue(GridSizeProperty);
            }
            set
            {
                SetValue(GridSizeProperty, value);
            }
        }

        static void OnUpdateGridSize(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TilePanel)d).OnUpdateGridSize((double)e.OldValue, (double)e.NewValue);

        }

        protected virtual void OnUpdateGridSize(double oldValue, double newValue)
        {
            RefreshTileDimensions();
        }

        public double GridSpacing
        {
            get
            {
                return (double)GetValue(GridSpacingProperty);
            }
            set
            {
                SetValue(GridSpacingProperty, value);
            }
        }

        static void OnUpdateGridSpacing(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TilePanel)d).OnUpdateGridSpacing((double)e.OldValue, (double)e.NewValue);
        }

        protected virtual void OnUpdateGridSpacing(double oldValue, double newValue)
        {
            RefreshTileDimensions();
        }

        public double GridWidth
        {
            get
            {
                return (double)GetValue(GridWidthProperty);
            }
            set
            {
                SetValue(GridWidthProperty, value);
            }
        }

        public double GridHeight
        {
            get
            {
                return (double)GetValue(GridHeightProperty);
            }
            set
            {
                SetValue(GridHeightProperty, value);
            }
        }

        public Brush GridBackground
        {
            get
            {
                return (Brush)GetValue(GridBackgroundProperty);
            }
            set
            {
                SetValue(GridBackgroundProperty, value);
            }
        }

        static void OnGridBackgroundUpdated(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {

        }

        public bool ShowGrid
        {
            get
            {
                return (bool)GetValue(ShowGridProperty);
            }
            set
            {
                SetValue(ShowGridProperty, value);
            }
        }

        public bool IsDragging
        {
            get
            {
                return (bool)GetValue(IsDraggingProperty);
            }
            private set
            {
                SetValue(IsDraggingPropertyKey, value);
            }
        }

        internal ScrollViewer ScrollViewer
        {
            get
            {
                return _ScrollViewer;
            }
        }

        // recalculates a dimension to adjust for grid spacing
        private double GetGridActualDimension(double size)
        {
            // calculate the normalizing size of the grid in total (cell size and spacing)
            double GridTotalSize = GridSize + GridSpacing;

            // Counts whole cell+spacing units that fit in size. With GridSize 48 and spacing 5,
            // size 110 gives 106.
            double GridUnits = Math.Floor(size / GridTotalSize) * GridTotalSize;

            double ReturnValue;

            // A remainder holding a full cell adds one more cell (106 + 48 = 154 for size 160);
            // otherwise the trailing spacing is dropped (106 - 5 = 101 for size 110).
            if ((size - GridUnits) >= GridSize)
            {
                ReturnValue = GridUnits + GridSize;
            }
            else
            {
                ReturnValue = GridUnits - GridSpacing;
            }

            return ReturnValue;
        }

        protected override void OnRender(DrawingContext dc)
        {
            if (ShowGrid && GridBackground is object)
            {
                if (RenderSize.Width > 0 && RenderSize.Height > 0)
                {
                    // keep the grid tile size separate from the grid size
                    Size TileSize = new Size(GridSize, GridSize);
                    Point CurrentPoint = new Point(0, 0);

                    // Draws cells row by row, wrapping when the next cell would pass the right
                    // edge and stopping when a row would pass the bottom edge.
                    while (true)
                    {
                        // figure out if the grid cell is horizontally there
                        if ((CurrentPoint.X + GridSize) > RenderSize.Width)
                        {
                            // reset to the beginning of the next row
                            CurrentPoint = new Point(0, CurrentPoint.Y + GridSize + GridSpacing);
                        }

                        // figure out if the grid cell is vertically there
                        if ((CurrentPoint.Y + GridSize) > RenderSize.Height)
                            break;


                        // draw the grid cell
                        dc.DrawRectangle(GridBackground, null, new Rect(CurrentPoint, TileSize));

                        // move to the next grid cell
                        CurrentPoint = new Point(CurrentPoint.X + GridSize + GridSpacing, CurrentPoint.Y);
                    }
                }
            }

            // renders children
            base.OnRender(dc);
        }

        /// <summary>
        /// The panel's size comes only from GridWidth and GridHeight, not from availableSize or the
        /// children. With 4 cells of 48 and spacing 5 that is 4 * 53 - 5 = 207; a count of 0 gives
        /// 0.
        /// </summary>
        protected override Size MeasureOverride(Size availableSize)
        {
            double total_grid_size = GridSize + GridSpacing;

            // determine the max size of the panel given the number of cells available and subtracting the spacing on the edges
            double GridMaxWidth = Math.Max(GridWidth * total_grid_size - GridSpacing, 0);
            double GridMaxHeight = Math.Max(GridHeight * total_grid_size - GridSpacing, 0);

            Size GridMaxSize = new Size(GridMaxWidth, GridMaxHeight);

            // layout existing children
            foreach (var child in InternalChildren.OfType<TileViewItem>())
            {
                // make sure child can not go outside of the panel
                RestrictTileDimensionsToGrid(child, GridWidth, GridHeight);

                // Each child is measured against the whole grid size, and its DesiredSize is then
                // used as-is when arranging.
                child.Measure(GridMaxSize);
            }

            return GridMaxSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            // position each child in the appropriate position in the grid
            foreach (TileViewItem child in InternalChildren.OfType<TileViewItem>())
            {
                // Grid coordinates become pixels as pos * (GridSize + GridSpacing); GridX 2 with
                // the defaults sits at 106.
                double TilePositionX = GetTilePosition(child.GridX);
                double TilePositionY = GetTilePosition(child.GridY);

                Rect TileBounds = new Rect(new Point(TilePositionX, TilePositionY), child.DesiredSize);

                child.Arrange(TileBounds);
            }

            return finalSize;
        }

        /// <summary>
        /// Shrinks the tile to fit first and then shifts it back inside, so a tile too wide for the
        /// grid ends up at GridX 0. A limit of 0 or less means that axis is unbounded.
        /// </summary>
        private void RestrictTileDimensionsToGrid(TileViewItem child, double tilesWide, double tilesHigh)
        {
            int maxWidth = 0;
            if (tilesWide > 0)
            {
                // check if child is larger than the container is allowed
                if (child.GridWidth > tilesWide)
                {
                    // restrict the child's width to the container's allowable width
                    child.GridWidth = (int)Math.Round(tilesWide);
                }

                maxWidth = child.GridX + child.GridWidth;
                // check if the child is out of the grid bounds horizontally
                if (maxWidth > tilesWide)
                {
                    // restrict the child to the grid bounds
                    child.GridX += (int)Math.Round(tilesWide) - maxWidth;
                }
            }

            if (tilesHigh > 0)
            {
                // check if child is larger than the container is allowed
                if (child.GridHeight > tilesHigh)
                {
                    // restrict the child's height to the container's allowable height
                    child.GridHeight = (int)Math.Round(tilesHigh);
                }

                int maxHeight = child.GridY + child.GridHeight;
                // check if the child is out of the grid bounds vertically
                if (maxHeight > tilesHigh)
                {
                    // restrict the child to the grid bounds
                    child.GridY += (int)Math.Round(tilesHigh) - maxHeight;
                }
            }
        }

        /// <summary>
        /// Pixel extent of a span of cells, with spacing only between the cells: 3 cells at 48/5
        /// gives 144 + 10 = 154. Spans below 1 get no spacing.
        /// </summary>
        public double GetTileSize(double size)
        {
            double gridSpacingSize = Math.Max(size - 1, 0) * GridSpacing;
            return (GridSize * size) + gridSpacingSize;
        }

        /// <summary>
        /// Always rounds up, so any fraction of a cell+spacing unit counts as a whole cell; 54
        /// pixels with the defaults gives 2.
        /// </summary>
        public int GetSnappedTileSize(double size)
        {
            // calculate the normalizing size of the grid in total (cell size and spacing)
            double GridTotalSize = GridSize + GridSpacing;

            return (int)Math.Ceiling(size / GridTotalSize);
        }

        private double GetTilePosition(double pos)
        {
            double tileSpacing = pos * GridSpacing; 
            return (GridSize * pos) + tileSpacing;
        }

        // sets whether the control is being dragged by the user
        public void SetIsDragging(bool isDragging)
        {
            IsDragging = isDragging;
        }

        public void RefreshTileDimensions()
        {
            foreach (TileViewItem child in InternalChildren.OfType<TileViewItem>())
            {
                child.RefreshDimensions();
            }
        }

        protected override void OnVisualParentChanged(DependencyObject oldParent)
        {
            base.OnVisualParentChanged(oldParent);

            // lookup the scrollviewer
            UpdateScrollViewer();
        }

        /// <summary>
        /// Rounds up only when the remainder of a unit is larger than the spacing's share of it
        /// (5/53 with the defaults); 110 pixels gives 2.08 units, so 2, and 120 gives 2.26, so 3.
        /// </summary>
        public int GetGridTileSize(double size)
        {
            double SnappedSize = GridSize + GridSpacing;
            double TileCount = size / SnappedSize;
            double IntegralCount = Math.Floor(TileCount);
            double DecimalCount = GridSpacing / SnappedSize;

            if (TileCount - IntegralCount > DecimalCount)
            {
                // round up if decimal is over the spacing
                IntegralCount += 1;
            }

            return (int)Math.Round(IntegralCount);
        }

        /// <summary>
        /// The ScrollViewer is looked up again when the panel loads, in case no ScrollViewer
        /// ancestor was found when the visual parent changed.
        /// </summary>
        private void OnLoaded(object sender, EventArgs e)
        {
            UpdateScrollViewer();
        }

        private void UpdateScrollViewer()
        {
            _ScrollViewer = TreeHelper.FindParent<ScrollViewer>(this, false, null);
        }
    }
}
