/*
 * Turns a ListBoxItem into a tile that its hosting TilePanel sizes and places in whole grid cells,
 * and lets the user move it by dragging. Cell counts (GridWidth, GridHeight) become pixel Width
 * and Height through the panel, while the panel reads GridX and GridY when it arranges. A left
 * press on an element flagged IsDragTarget records the start point and captures the mouse. Mouse
 * moves then shift the tile with a TranslateTransform kept inside the panel, and release snaps the
 * tile to the nearest cell and clears the offset. Selection follows keyboard focus, and the panel
 * reference is refreshed whenever the visual parent changes.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
namespace ixdeMex.Framework.WPF.Controls
{
  public class TileViewItem : ListBoxItem
  {
    /// <summary>
    /// Pointer position relative to the panel at the press that may start a drag; mouse moves
    /// measure both the drag threshold and the translation from it.
    /// </summary>
    private Point _InitialDragPosition;
    /// <summary>
    /// Set only while OnSelected moves focus, so the focus events raised by that call do not
    /// re-evaluate IsSelected.
    /// </summary>
    private bool _IsUpdatingFocus;
    /// <summary>
    /// The visual parent when it is a TilePanel, otherwise null; the sizing and drag code returns
    /// early or skips its work without it.
    /// </summary>
    private TilePanel _Panel;
    /// <summary>
    /// One transform reused for every drag: UpdateDrag installs it as RenderTransform, and
    /// CancelDrag zeroes it rather than removing it.
    /// </summary>
    private readonly TranslateTransform _Transform;
    public static readonly DependencyProperty GridWidthProperty;
    public static readonly DependencyProperty GridHeightProperty;
    public static readonly DependencyProperty GridXProperty;
    public static readonly DependencyProperty GridYProperty;
    /// <summary>
    /// The read-only keys let only this class set IsDragging, IsSiblingDragging and IsResizing,
    /// while the public fields expose them to styles and bindings.
    /// </summary>
    private static DependencyPropertyKey IsDraggingPropertyKey;
    public static DependencyProperty IsDraggingProperty;
    private static DependencyPropertyKey IsSiblingDraggingPropertyKey;
    public static DependencyProperty IsSiblingDraggingProperty;
    public static readonly DependencyProperty CanDragProperty;
    public static readonly DependencyProperty CanResizeProperty;
    private static DependencyPropertyKey IsResizingPropertyKey;
    public static DependencyProperty IsResizingProperty;
    public static readonly DependencyProperty CanClickProperty;
    public static readonly DependencyProperty IsEditingProperty;
    /// <summary>
    /// Attached flag marking which element inside the tile may start a drag when pressed.
    /// </summary>
    public static readonly DependencyProperty IsDragTargetProperty;
    internal TilePanel Panel
    {
      get
      {
        return this._Panel;
      }
    }
    static TileViewItem()
    {
      // The default size is 4 by 4 cells. The change callback converts cells to pixels through the
      // panel, so the pixel size is applied once the tile is hosted in a TilePanel.
      TileViewItem.GridWidthProperty = DependencyProperty.Register("GridWidth", typeof (int), typeof (TileViewItem), new FrameworkPropertyMetadata(4, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback((d, e) => ((TileViewItem) d).OnGridWidthChanged(Conversions.ToInteger(e.OldValue), Conversions.ToInteger(e.NewValue)))));
      TileViewItem.GridHeightProperty = DependencyProperty.Register("GridHeight", typeof (int), typeof (TileViewItem), new FrameworkPropertyMetadata(4, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback((d, e) => ((TileViewItem) d).OnGridHeightChanged(Conversions.ToInteger(e.OldValue), Conversions.ToInteger(e.NewValue)))));
      // GridX and GridY have no change callback; AffectsParentArrange makes the panel re-arrange
      // when they change, which is how a drop or a resize actually moves the tile.
      TileViewItem.GridXProperty = DependencyProperty.Register("GridX", typeof (int), typeof (TileViewItem), new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.AffectsParentArrange | FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
      TileViewItem.GridYProperty = DependencyProperty.Register("GridY", typeof (int), typeof (TileViewItem), new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.AffectsParentArrange | FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
      // Its callback passes the drag state on to the panel and to the sibling tiles.
      TileViewItem.IsDraggingPropertyKey = DependencyProperty.RegisterReadOnly(nameof (IsDragging), typeof (bool), typeof (TileViewItem), new FrameworkPropertyMetadata(false, new PropertyChangedCallback(TileViewItem.OnIsDraggingChanged)));
      TileViewItem.IsDraggingProperty = TileViewItem.IsDraggingPropertyKey.DependencyProperty;
      TileViewItem.IsSiblingDraggingPropertyKey = DependencyProperty.RegisterReadOnly("IsSiblingDragging", typeof (bool), typeof (TileViewItem), new FrameworkPropertyMetadata(false));
      TileViewItem.IsSiblingDraggingProperty = TileViewItem.IsSiblingDraggingPropertyKey.DependencyProperty;
      TileViewItem.CanDragProperty = DependencyProperty.Register(nameof (CanDrag), typeof (bool), typeof (TileViewItem), new PropertyMetadata(false));
      TileViewItem.CanResizeProperty = DependencyProperty.Register(nameof (CanResize), typeof (bool), typeof (TileViewItem), new PropertyMetadata(false));
      TileViewItem.IsResizingPropertyKey = DependencyProperty.RegisterReadOnly(nameof (IsResizing), typeof (bool), typeof (TileViewItem), new FrameworkPropertyMetadata(false, new PropertyChangedCallback((d, e) => ((TileViewItem) d).OnIsResizingChanged(Conversions.ToBoolean(e.OldValue), Conversions.ToBoolean(e.NewValue)))));
      TileViewItem.IsResizingProperty = TileViewItem.IsResizingPropertyKey.DependencyProperty;
      TileViewItem.CanClickProperty = DependencyProperty.Register(nameof (CanClick), typeof (bool), typeof (TileViewItem), new PropertyMetadata(false));
      TileViewItem.IsEditingProperty = DependencyProperty.Register("IsEditing", typeof (bool), typeof (TileViewItem), new PropertyMetadata(false));
      // Attached to any DependencyObject and not inherited, so OnMouseLeftButtonDown sees it only
      // on the exact element under the pointer.
      TileViewItem.IsDragTargetProperty = DependencyProperty.RegisterAttached("IsDragTarget", typeof (bool), typeof (TileViewItem), new PropertyMetadata(false));
      // Points the default style lookup at this type so a theme can supply the tile's template.
      FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof (TileViewItem), new FrameworkPropertyMetadata(typeof (TileViewItem)));
    }
    public TileViewItem()
    {
      this._Transform = new TranslateTransform();
      this.Loaded += new RoutedEventHandler(this.OnLoaded);
    }
    public int GridWidth
    {
      get
      {
        return Conversions.ToInteger(this.GetValue(TileViewItem.GridWidthProperty));
      }
      set
      {
        int newValue = value;
        this.SetValue(TileViewItem.GridWidthProperty, newValue);
      }
    }
    private void OnGridWidthChanged(int oldValue, int newValue)
    {
      if (this._Panel == null)
        return;
      this.Width = this._Panel.GetTileSize(newValue);
    }
    public int GridHeight
    {
      get
      {
        return Conversions.ToInteger(this.GetValue(TileViewItem.GridHeightProperty));
      }
      set
      {
        int newValue = value;
        this.SetValue(TileViewItem.GridHeightProperty, newValue);
      }
    }
    private void OnGridHeightChanged(int oldValue, int newValue)
    {
      if (this._Panel == null)
        return;
      this.Height = this._Panel.GetTileSize(newValue);
    }
    public int GridX
    {
      get
      {
        return Conversions.ToInteger(this.GetValue(TileViewItem.GridXProperty));
      }
      set
      {
        int newValue = value;
        this.SetValue(TileViewItem.GridXProperty, newValue);
      }
    }
    public int GridY
    {
      get
      {
        return Conversions.ToInteger(this.GetValue(TileViewItem.GridYProperty));
      }
      set
      {
        int newValue = value;
        this.SetValue(TileViewItem.GridYProperty, newValue);
      }
    }
    public bool IsDragging
    {
      get
      {
        return Conversions.ToBoolean(this.GetValue(TileViewItem.IsDraggingProperty));
      }
      private set
      {
        this.SetValue(TileViewItem.IsDraggingPropertyKey, value);
      }
    }
    private static void OnIsDraggingChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
      TileViewItem tileViewItem = (TileViewItem) d;
      tileViewItem.OnIsDraggingChanged(Conversions.ToBoolean(e.OldValue), Conversions.ToBoolean(e.NewValue));
    }
    /// <summary>
    /// Tells the panel that a drag started or ended, and sets IsSiblingDragging on every other
    /// child so styles can react while a neighbour moves. Each child of the panel is cast to
    /// TileViewItem.
    /// </summary>
    protected virtual void OnIsDraggingChanged(bool oldValue, bool newValue)
    {
      if (this._Panel == null)
        return;
      this._Panel.SetIsDragging(newValue);
      foreach (object child in this._Panel.Children)
      {
        TileViewItem tileViewItem = (TileViewItem) child;
        if (tileViewItem != null && tileViewItem != this)
          tileViewItem.IsSiblingDragging = newValue;
      }
    }
    public bool IsSiblingDragging
    {
      get
      {
        return Conversions.ToBoolean(this.GetValue(TileViewItem.IsSiblingDraggingProperty));
      }
      private set
      {
        this.SetValue(TileViewItem.IsSiblingDraggingPropertyKey, value);
      }
    }
    public bool CanDrag
    {
      get
      {
        return Conversions.ToBoolean(this.GetValue(TileViewItem.CanDragProperty));
      }
      set
      {
        this.SetValue(TileViewItem.CanDragProperty, value);
      }
    }
    public bool CanResize
    {
      get
      {
        return Conversions.ToBoolean(this.GetValue(TileViewItem.CanResizeProperty));
      }
      set
      {
        this.SetValue(TileViewItem.CanResizeProperty, value);
      }
    }
    public bool IsResizing
    {
      get
      {
        return Conversions.ToBoolean(this.GetValue(TileViewItem.IsResizingProperty));
      }
      private set
      {
        this.SetValue(TileViewItem.IsResizingPropertyKey, value);
      }
    }
    /// <summary>
    /// Empty hook for subclasses; the callback on IsResizingProperty calls it when the resize thumb
    /// toggles the state.
    /// </summary>
    protected virtual void OnIsResizingChanged(bool oldValue, bool newValue)
    {
    }
    public bool CanClick
    {
      get
      {
        return Conversions.ToBoolean(this.GetValue(TileViewItem.CanClickProperty));
      }
      set
      {
        this.SetValue(TileViewItem.CanClickProperty, value);
      }
    }
    public bool IsEditing
    {
      get
      {
        return Conversions.ToBoolean(this.GetValue(TileViewItem.IsEditingProperty));
      }
      set
      {
        this.SetValue(TileViewItem.IsEditingProperty, value);
      }
    }
    public static bool GetIsDragTarget(DependencyObject target)
    {
      return Conversions.ToBoolean(target.GetValue(TileViewItem.IsDragTargetProperty));
    }
    public static void SetIsDragTarget(DependencyObject target, bool value)
    {
      target.SetValue(TileViewItem.IsDragTargetProperty, value);
    }
    /// <summary>
    /// When CanClick is false, selecting a tile also focuses it. The guard keeps the focus events
    /// raised inside Focus from recomputing IsSelected during the selection.
    /// </summary>
    protected override void OnSelected(RoutedEventArgs e)
    {
      base.OnSelected(e);
      if (this.CanClick)
        return;
      this._IsUpdatingFocus = true;
      this.Focus();
      this._IsUpdatingFocus = false;
    }
    private void OnLoaded(object sender, RoutedEventArgs e)
    {
    }
    protected override void OnGotFocus(RoutedEventArgs e)
    {
      base.OnGotFocus(e);
      this.UpdateSelection();
    }
    protected override void OnLostFocus(RoutedEventArgs e)
    {
      base.OnLostFocus(e);
      this.UpdateSelection();
    }
    protected override void OnIsKeyboardFocusWithinChanged(DependencyPropertyChangedEventArgs e)
    {
      base.OnIsKeyboardFocusWithinChanged(e);
      this.UpdateSelection();
    }
    /// <summary>
    /// Keeps IsSelected equal to "the tile or something inside it has keyboard focus".
    /// SetCurrentValue changes the value without discarding a binding or style setter on
    /// IsSelected.
    /// </summary>
    private void UpdateSelection()
    {
      if (this._IsUpdatingFocus)
        return;
      bool flag = this.IsFocused || this.IsKeyboardFocusWithin;
      this.SetCurrentValue(ListBoxItem.IsSelectedProperty, flag);
    }
    /// <summary>
    /// Only arms a drag: it records the start point, focuses the tile and captures the mouse.
    /// IsDragging stays false until OnMouseMove sees the pointer pass the system drag distance. The
    /// press is marked handled, and the base handler still runs afterwards.
    /// </summary>
    protected override void OnMouseLeftButtonDown(System.Windows.Input.MouseButtonEventArgs e)
    {
      if (this.CanDrag && !this.IsDragging && this._Panel != null)
      {
        switch (e.OriginalSource)
        {
          case DependencyObject target when TileViewItem.GetIsDragTarget(target):
            // Measured against the panel, not the tile, because the tile itself moves under the
            // pointer during the drag.
            this._InitialDragPosition = e.GetPosition((IInputElement) this._Panel);
            this.Focus();
            this.CaptureMouse();
            e.Handled = true;
            break;
        }
      }
      base.OnMouseLeftButtonDown(e);
    }
    /// <summary>
    /// The drop must come before CancelDrag, because PerformDrop reads the tile's translated
    /// position and CancelDrag zeroes the translation. A press that never became a drag only
    /// releases the capture here.
    /// </summary>
    protected override void OnMouseLeftButtonUp(System.Windows.Input.MouseButtonEventArgs e)
    {
      if (this.IsDragging)
      {
        this.PerformDrop();
        this.CancelDrag();
        e.Handled = true;
      }
      else if (System.Windows.Input.Mouse.Captured == this)
        this.ReleaseMouseCapture();
      base.OnMouseLeftButtonUp(e);
    }
    protected override void OnMouseMove(System.Windows.Input.MouseEventArgs e)
    {
      base.OnMouseMove(e);
      // Moves that come from a Thumb, such as the resize handles, are ignored so that resizing
      // does not also start a move.
      if (this._Panel == null || e.Source is System.Windows.Controls.Primitives.Thumb)
        return;
      Point currentPosition = e.GetPosition((IInputElement) this._Panel);
      // Continues only while this tile holds the capture from the press and CanDrag is set, and
      // either a drag is running or the pointer has passed the threshold. The first move past the
      // threshold starts the drag through UpdateDrag.
      if (!this.IsMouseCaptured || !this.CanDrag || !this.IsDragging && !this.IsDragGesture(this._InitialDragPosition, currentPosition))
        return;
      // If the button was released without a mouse-up reaching this tile, the next move cancels
      // the drag instead of dropping it.
      if (e.MouseDevice.LeftButton == System.Windows.Input.MouseButtonState.Pressed)
        this.UpdateDrag(currentPosition);
      else
        this.CancelDrag();
      e.Handled = true;
    }
    /// <summary>
    /// Calls CancelDrag whenever capture ends up anywhere but this tile; CancelDrag returns at once
    /// unless a drag is in progress.
    /// </summary>
    protected override void OnLostMouseCapture(System.Windows.Input.MouseEventArgs e)
    {
      if (System.Windows.Input.Mouse.Captured != this)
        this.CancelDrag();
      base.OnLostMouseCapture(e);
    }
    /// <summary>
    /// The panel origin seen from the tile is minus the tile's top-left within the panel, including
    /// the drag translation. Dividing by one cell pitch (GridSize plus GridSpacing) and rounding
    /// gives the nearest cell. Example: with GridSize 50, GridSpacing 10 and a tile 130 px from the
    /// left, -130 / 60 = -2.17 rounds to -2 and is negated to column 2. Negative results are
    /// clamped to 0.
    /// </summary>
    private Point GetTileGridPosition()
    {
      Point point = this._Panel.TransformToVisual((Visual) this).Transform(new Point(0.0, 0.0));
      double cellSize = this._Panel.GridSize + this._Panel.GridSpacing;
      double x = -Math.Round(point.X / cellSize);
      double y = -Math.Round(point.Y / cellSize);
      x = Math.Max(0.0, x);
      y = Math.Max(0.0, y);
      return new Point(x, y);
    }
    /// <summary>
    /// Sets IsDragging, then moves the tile by the pointer's total offset from the press, kept
    /// inside the panel. point holds minus the current top-left including the existing translation,
    /// and num1 and num2 are the step since the last move. Each edge check replaces the offset with
    /// one that puts that edge exactly on the panel border.
    /// </summary>
    private void UpdateDrag(Point currentPosition)
    {
      this.IsDragging = true;
      this.RenderTransform = (Transform) this._Transform;
      Vector vector1 = currentPosition - this._InitialDragPosition;
      Point point = this._Panel.TransformToVisual((Visual) this).Transform(new Point(0.0, 0.0));
      double num1 = vector1.X - this._Transform.X;
      double num2 = vector1.Y - this._Transform.Y;
      // Example: the left edge is at 20 (point.X = -20), there is no translation, and the pointer
      // moves 50 left. Because 20 - 50 < 0, the offset becomes 0 + (-20) and the left edge stops
      // at 0.
      if (-point.X + num1 < 0.0)
        vector1.X = this._Transform.X + point.X;
      double actualWidth1 = this.ActualWidth;
      double x = point.X;
      double num3 = -x;
      // num4 is the tile's current right edge within the panel.
      double num4 = actualWidth1 + num3;
      double actualWidth2 = this._Panel.ActualWidth;
      if (num4 + num1 > actualWidth2)
        vector1.X = this._Transform.X + (actualWidth2 - num4);
      if (-point.Y + num2 < 0.0)
        vector1.Y = this._Transform.Y + point.Y;
      double actualHeight1 = this.ActualHeight;
      double num5 = -point.Y;
      // num6 is the tile's current bottom edge within the panel.
      double num6 = actualHeight1 + num5;
      double actualHeight2 = this._Panel.ActualHeight;
      if (num6 + num2 > actualHeight2)
        vector1.Y = this._Transform.Y + (actualHeight2 - num6);
      this._Transform.X = vector1.X;
      this._Transform.Y = vector1.Y;
    }
    private void PerformDrop()
    {
      Point tileGridPosition = this.GetTileGridPosition();
      this.GridX = Convert.ToInt32(Math.Round(tileGridPosition.X));
      this.GridY = Convert.ToInt32(Math.Round(tileGridPosition.Y));
    }
    /// <summary>
    /// Releases the capture and zeroes the translation, so the tile returns to its arranged slot;
    /// after a drop, that slot is the new GridX and GridY. It then clears IsDragging, which
    /// notifies the panel and siblings, and resets the start point.
    /// </summary>
    private void CancelDrag()
    {
      if (!this.IsDragging)
        return;
      if (System.Windows.Input.Mouse.Captured == this)
        this.ReleaseMouseCapture();
      this._Transform.X = 0.0;
      this._Transform.Y = 0.0;
      this.IsDragging = false;
      this._InitialDragPosition = new Point();
    }
    /// <summary>
    /// Only a TilePanel parent enables sizing and dragging; any other parent sets _Panel to null.
    /// When the tile is hosted, the cell counts are converted to pixels at once.
    /// </summary>
    protected override void OnVisualParentChanged(DependencyObject oldParent)
    {
      base.OnVisualParentChanged(oldParent);
      DependencyObject parent = VisualTreeHelper.GetParent((DependencyObject) this);
      this._Panel = parent as TilePanel;
      if (this._Panel != null)
        this.RefreshDimensions();
    }
    /// <summary>
    /// Entry point the resize thumb uses to set the read-only IsResizing.
    /// </summary>
    public void IsResizingUpdated(bool resizing)
    {
      this.IsResizing = resizing;
    }
    /// <summary>
    /// Reads _Panel without a null check, so it needs a hosting panel.
    /// </summary>
    internal void RefreshDimensions()
    {
      this.Width = this._Panel.GetTileSize(this.GridWidth);
      this.Height = this._Panel.GetTileSize(this.GridHeight);
    }
    /// <summary>
    /// Movement on either axis beyond the system minimum drag distance is enough; a pointer that
    /// stays inside both limits never starts a drag.
    /// </summary>
    private bool IsDragGesture(Point initialPosition, Point currentPosition)
    {
      bool movedX = Math.Abs(currentPosition.X - initialPosition.X) > SystemParameters.MinimumHorizontalDragDistance;
      bool movedY = Math.Abs(currentPosition.Y - initialPosition.Y) > SystemParameters.MinimumVerticalDragDistance;
      if (movedX)
        return true;
      return movedY;
    }
    /// <summary>
    /// With no ScrollViewer on the panel, the tile counts as visible. Otherwise the tile's bounds
    /// are mapped into the viewer's coordinates and tested against the viewer's own rectangle, and
    /// any overlap counts as visible.
    /// </summary>
    internal bool IsVisibleWithinContainer()
    {
      ScrollViewer scrollViewer = this.Panel?.ScrollViewer;
      if (scrollViewer == null)
        return true;
      Rect bounds = this.TransformToAncestor((Visual) scrollViewer).TransformBounds(new Rect(new Point(0.0, 0.0), this.RenderSize));
      return !Rect.Intersect(new Rect(new Point(0.0, 0.0), scrollViewer.RenderSize), bounds).IsEmpty;
    }
  }
}
