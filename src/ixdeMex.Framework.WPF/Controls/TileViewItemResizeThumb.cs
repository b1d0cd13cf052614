/*
 * Lets the user resize the enclosing TileViewItem by dragging an edge or corner handle, then snaps
 * the result to whole grid cells. When placed in the visual tree, the thumb finds its owner tile
 * and hooks its own DragStarted, DragDelta and DragCompleted events. During the drag the owner's
 * Width and Height change directly, limited by the panel bounds and a minimum of one cell. Left
 * and top moves are shown through a TranslateTransform so that the opposite edge stays put. On
 * completion the cell position and size are recomputed, the pixel size is reapplied and the
 * transform is removed.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
namespace ixdeMex.Framework.WPF.Controls
{
  public class TileViewItemResizeThumb : Thumb
  {
    /// <summary>
    /// Nearest TileViewItem ancestor; the drag handlers are attached only while it is non-null.
    /// </summary>
    private TileViewItem _Owner;
    /// <summary>
    /// Shift applied to the owner while a left or top edge moves; a non-zero value at the end tells
    /// OnDragCompleted that the tile's origin changed.
    /// </summary>
    private readonly TranslateTransform _Transform;
    public static readonly DependencyProperty PositionProperty;
    protected bool IsShiftDown
    {
      get
      {
        return Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift);
      }
    }
    protected bool IsCornerPosition
    {
      get
      {
        return this.Position == ResizePosition.TopLeft || this.Position == ResizePosition.TopRight || this.Position == ResizePosition.BottomLeft || this.Position == ResizePosition.BottomRight;
      }
    }
    public ResizePosition Position
    {
      get
      {
        return (ResizePosition) this.GetValue(TileViewItemResizeThumb.PositionProperty);
      }
      set
      {
        ResizePosition newValue = value;
        this.SetValue(TileViewItemResizeThumb.PositionProperty, newValue);
      }
    }
    public TileViewItemResizeThumb()
    {
      this._Transform = new TranslateTransform();
    }
    static TileViewItemResizeThumb()
    {
      TileViewItemResizeThumb.PositionProperty = DependencyProperty.Register(nameof (Position), typeof (ResizePosition), typeof (TileViewItemResizeThumb), new FrameworkPropertyMetadata(ResizePosition.TopLeft));
      FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof (TileViewItemResizeThumb), new FrameworkPropertyMetadata(typeof (TileViewItemResizeThumb)));
    }
    /// <summary>
    /// Starts from a zero offset and installs this transform as the owner's RenderTransform,
    /// replacing any it had, then raises IsResizing on the owner.
    /// </summary>
    private void OnDragStarted(object sender, DragStartedEventArgs e)
    {
      this._Transform.X = 0.0;
      this._Transform.Y = 0.0;
      this._Owner.RenderTransform = (Transform) this._Transform;
      this._Owner.IsResizingUpdated(true);
    }
    /// <summary>
    /// point is the panel origin in owner coordinates, that is, minus the owner's current top-left
    /// including the resize shift. Each position moves its own edges, and corners move two.
    /// </summary>
    private void OnDragDelta(object sender, DragDeltaEventArgs e)
    {
      Point point = this._Owner.Panel.TransformToVisual((Visual) this._Owner).Transform(new Point(0.0, 0.0));
      double horizontalChange = e.HorizontalChange;
      double verticalChange = e.VerticalChange;
      switch (this.Position)
      {
        case ResizePosition.TopLeft:
          this.AdjustLeft(point, horizontalChange);
          this.AdjustTop(point, verticalChange);
          break;
        case ResizePosition.Top:
          this.AdjustTop(point, verticalChange);
          break;
        case ResizePosition.TopRight:
          this.AdjustRight(point, horizontalChange);
          this.AdjustTop(point, verticalChange);
          break;
        case ResizePosition.CenterRight:
          this.AdjustRight(point, horizontalChange);
          break;
        case ResizePosition.BottomRight:
          this.AdjustRight(point, horizontalChange);
          this.AdjustBottom(point, verticalChange);
          break;
        case ResizePosition.Bottom:
          this.AdjustBottom(point, verticalChange);
          break;
        case ResizePosition.BottomLeft:
          this.AdjustLeft(point, horizontalChange);
          this.AdjustBottom(point, verticalChange);
          break;
        case ResizePosition.CenterLeft:
          this.AdjustLeft(point, horizontalChange);
          break;
      }
    }
    /// <summary>
    /// topLeft.X - change &gt;= 0 means the pointer moved left by at least the gap to the panel
    /// edge, so the change is clamped to minus that gap. Example: with the left edge at 30
    /// (topLeft.X = -30) and a change of -50, -30 + 50 = 20 &gt;= 0, so the change becomes -30. The
    /// width grows by 30, never dropping below GridSize, and the transform shifts left by the same
    /// amount so the right edge stays fixed.
    /// </summary>
    private void AdjustLeft(Point topLeft, double horizontalChange)
    {
      if (topLeft.X - horizontalChange >= 0.0)
        horizontalChange = topLeft.X;
      double actualWidth = this._Owner.ActualWidth;
      this._Owner.Width = Math.Max(this._Owner.ActualWidth - horizontalChange, this._Owner.Panel.GridSize);
      // The growth is taken from the Width just set, because ActualWidth only updates after the
      // next layout pass.
      this._Transform.X = this._Transform.X - (this._Owner.Width - actualWidth);
    }
    /// <summary>
    /// num2 is the current right edge; a change that would reach the panel width is cut so the edge
    /// lands on the border. The width never drops below one cell.
    /// </summary>
    private void AdjustRight(Point topLeft, double horizontalChange)
    {
      TileViewItem owner = this._Owner;
      double num1 = -topLeft.X;
      double actualWidth = owner.ActualWidth;
      double num2 = num1 + actualWidth;
      double num3 = horizontalChange;
      double num4 = num2 + num3;
      double actualWidth1 = this._Owner.Panel.ActualWidth;
      if (num4 >= actualWidth1)
        horizontalChange = actualWidth1 - num2;
      this._Owner.Width = Math.Max(this._Owner.ActualWidth + horizontalChange, this._Owner.Panel.GridSize);
    }
    /// <summary>
    /// The vertical counterpart of AdjustLeft: the top edge stops at the panel's top and the
    /// transform moves up by the height gained, so the bottom edge stays fixed.
    /// </summary>
    private void AdjustTop(Point topLeft, double verticalChange)
    {
      if (topLeft.Y - verticalChange >= 0.0)
        verticalChange = topLeft.Y;
      double actualHeight = this._Owner.ActualHeight;
      this._Owner.Height = Math.Max(this._Owner.ActualHeight - verticalChange, this._Owner.Panel.GridSize);
      this._Transform.Y = this._Transform.Y - (this._Owner.Height - actualHeight);
    }
    private void AdjustBottom(Point topLeft, double verticalChange)
    {
      TileViewItem owner = this._Owner;
      double num1 = -topLeft.Y;
      double actualHeight = owner.ActualHeight;
      double num2 = num1 + actualHeight;
      double num3 = verticalChange;
      double num4 = num2 + num3;
      double actualHeight1 = this._Owner.Panel.ActualHeight;
      if (num4 >= actualHeight1)
        verticalChange = actualHeight1 - num2;
      this._Owner.Height = Math.Max(this._Owner.ActualHeight + verticalChange, this._Owner.Panel.GridSize);
    }
    /// <summary>
    /// A non-zero shift means a left or top edge moved, so the new GridX and GridY come from the
    /// panel origin as seen from the thumb. The size is snapped through GetGridTileSize and
    /// converted back to pixels. The explicit Width and Height assignments matter because setting
    /// GridWidth to the value it already has raises no change callback, which would leave the
    /// dragged pixel size in place.
    /// </summary>
    private void OnDragCompleted(object sender, DragCompletedEventArgs e)
    {
      if (this._Transform.X != 0.0 || this._Transform.Y != 0.0)
      {
        Point point = this._Owner.Panel.TransformToVisual((Visual) this).Transform(new Point(0.0, 0.0));
        if (this._Transform.X != 0.0)
          this._Owner.GridX = this.GetTileGridPosition(point.X);
        if (this._Transform.Y != 0.0)
          this._Owner.GridY = this.GetTileGridPosition(point.Y);
      }
      this._Owner.GridWidth = this._Owner.Panel.GetGridTileSize(this._Owner.ActualWidth);
      this._Owner.GridHeight = this._Owner.Panel.GetGridTileSize(this._Owner.ActualHeight);
      this._Owner.Width = this._Owner.Panel.GetTileSize(this._Owner.GridWidth);
      this._Owner.Height = this._Owner.Panel.GetTileSize(this._Owner.GridHeight);
      this._Owner.RenderTransform = (Transform) null;
      this._Owner.IsResizingUpdated(false);
    }
    /// <summary>
    /// Rounds a pixel size to whole cells minus the spacing after the last cell, then adds one
    /// GridSize if the input still exceeds the result by a full cell. Example: with GridSize 50,
    /// GridSpacing 10 and size 100, 100 / 60 rounds to 2, and 2 * 60 - 10 = 110; 100 - 110 is
    /// negative, so the result is 110.
    /// </summary>
    private double GetTileSize(double size)
    {
      double gridSize = this._Owner.Panel.GridSize;
      TilePanel panel = this._Owner.Panel;
      double gridSpacing = panel.GridSpacing;
      double val1 = Math.Round(size / (gridSize + gridSpacing)) * (gridSize + gridSpacing) - gridSpacing;
      if (size - val1 >= this._Owner.Panel.GridSize)
        val1 += this._Owner.Panel.GridSize;
      return val1;
    }
    /// <summary>
    /// Same rule as TileViewItem.GetTileGridPosition but without the clamp at zero: pos -130 with a
    /// 60 px pitch gives 2.
    /// </summary>
    private int GetTileGridPosition(double pos)
    {
      double gridSize = this._Owner.Panel.GridSize;
      double gridSpacing = this._Owner.Panel.GridSpacing;
      return Convert.ToInt32(-Math.Round(pos / (gridSize + gridSpacing)));
    }
    /// <summary>
    /// Handlers are detached before the owner is looked up again, so re-parenting never subscribes
    /// them twice.
    /// </summary>
    protected override void OnVisualParentChanged(DependencyObject oldParent)
    {
      base.OnVisualParentChanged(oldParent);
      if (this._Owner != null)
      {
        this.DragStarted -= new DragStartedEventHandler(this.OnDragStarted);
        this.DragDelta -= new DragDeltaEventHandler(this.OnDragDelta);
        this.DragCompleted -= new DragCompletedEventHandler(this.OnDragCompleted);
      }
      this._Owner = TreeHelper.FindParent<TileViewItem>((DependencyObject) this, false, (Func<TileViewItem, bool>) null);
      if (this._Owner == null)
        return;
      this.DragStarted += new DragStartedEventHandler(this.OnDragStarted);
      this.DragDelta += new DragDeltaEventHandler(this.OnDragDelta);
      this.DragCompleted += new DragCompletedEventHandler(this.OnDragCompleted);
    }
  }
}
