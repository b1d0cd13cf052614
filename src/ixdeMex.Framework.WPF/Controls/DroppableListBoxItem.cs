/*
 * A ListBox container that starts drags from the template part PART_DragTarget by attaching one
 * DragBehavior whose content is the container itself, so a DroppableListBox receiving the drop
 * gets this item and reads its ParentListBox and Item. The behavior's dragging state is copied
 * into IsDragging, which captures the DataContext as Item when a drag starts. The parent list is
 * assigned through PrepareContainer. A class-level binding routes RemoveCommand to the parent's
 * RemoveItem whenever AllowRemove is true. Dragging can only start once OnApplyTemplate has found
 * the drag target and attached the behavior to it.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interactivity;
using ixdeMex.Framework.WPF.Interactivity;
using Microsoft.VisualBasic.CompilerServices;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// ListBoxItem that supports drag and drop.
    /// </summary>

    [TemplatePart(Name = PART_DragTarget, Type = typeof(FrameworkElement))]
    public class DroppableListBoxItem : ListBoxItem
    {

        #region  Constructor 

        static DroppableListBoxItem()
        {
            // Makes WPF use the theme style keyed to this type, which is expected to supply
            // PART_DragTarget.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(DroppableListBoxItem), new FrameworkPropertyMetadata(typeof(DroppableListBoxItem)));
            // Registered once for the class, so every instance handles RemoveCommand without
            // per-instance bindings.
            CommandManager.RegisterClassCommandBinding(typeof(DroppableListBoxItem), new CommandBinding(RemoveCommand, (s, e) => ((DroppableListBoxItem)s).OnExecutedRemove(e), (s, e) => ((DroppableListBoxItem)s).OnCanExecuteRemove(e)));
        }

        public DroppableListBoxItem()
        {
            // Content is set to this container, so drop targets receive the container rather than
            // the bare data item.
            var Behavior = new DragBehavior();
            Behavior.Effects = DragDropEffects.Move;
            Behavior.UseSourceVisual = true;
            Behavior.SourceVisual = this;
            Behavior.Position = DragPosition.AssociatedObject;
            Behavior.Content = this;
            // This is read in the constructor before any style applies, so it takes the default
            // true. Later values reach the behavior through OnAllowReorderUpdated.
            Behavior.IsEnabled = AllowReorder;
            _DragBehavior = Behavior;
            // Every change in the behavior's dragging state is mirrored into IsDragging.
            _DragBehavior.IsDraggingUpdated += (s, e) => _DragBehavior_IsDraggingUpdated();
        }

        #endregion

        #region  Members 

        public const string PART_DragTarget = "PART_DragTarget";
        private FrameworkElement _DragTarget;
        /// <summary>
        /// A single behavior instance per item. OnApplyTemplate moves it from an old drag target to
        /// the new one.
        /// </summary>
        private readonly DragBehavior _DragBehavior;
        private DroppableListBox _ParentListBox;
        /// <summary>
        /// Holds the DataContext captured when a drag starts, and is cleared again when IsDragging
        /// turns false.
        /// </summary>
        private object _Item;
        public static readonly RoutedCommand RemoveCommand = new RoutedCommand("Remove", typeof(DroppableListBoxItem));

        #endregion

        #region  Dependency Properties 

        /// <summary>
        /// The key must stay declared above the field that reads it, because static initializers
        /// run in textual order.
        /// </summary>
        private static DependencyPropertyKey _IsDraggingPropertyKey = DependencyProperty.RegisterReadOnly("IsDragging", typeof(bool), typeof(DroppableListBoxItem), new PropertyMetadata(false, (d, e) => ((DroppableListBoxItem)d).OnIsDraggingUpdated(Conversions.ToBoolean(e.NewValue))));
        private static DependencyProperty _IsDraggingProperty = IsDraggingPropertyKey.DependencyProperty;
        /// <summary>
        /// Defaults to true. The callback enables or disables the drag behavior to match.
        /// </summary>
        public static readonly DependencyProperty AllowReorderProperty = DependencyProperty.Register("AllowReorder", typeof(bool), typeof(DroppableListBoxItem), new PropertyMetadata(true, (d, e) => ((DroppableListBoxItem)d).OnAllowReorderUpdated(Conversions.ToBoolean(e.OldValue), Conversions.ToBoolean(e.NewValue))));
        /// <summary>
        /// Defaults to true, and it is what OnCanExecuteRemove reports.
        /// </summary>
        public static DependencyProperty AllowRemoveProperty = DependencyProperty.Register("AllowRemove", typeof(bool), typeof(DroppableListBoxItem), new FrameworkPropertyMetadata(true));
        private static DependencyPropertyKey _DragTargetIsMouseDownPropertyKey = DependencyProperty.RegisterReadOnly("DragTargetIsMouseDown", typeof(bool), typeof(DroppableListBoxItem), new PropertyMetadata(false));
        private static DependencyProperty _DragTargetIsMouseDownProperty = DragTargetIsMouseDownPropertyKey.DependencyProperty;
        private static DependencyPropertyKey _IsAnyItemDraggingPropertyKey = DependencyProperty.RegisterReadOnly("IsAnyItemDragging", typeof(bool), typeof(DroppableListBoxItem), new PropertyMetadata(false, (d, e) => ((DroppableListBoxItem)d).OnIsAnyItemDraggingUpdated(Conversions.ToBoolean(e.NewValue))));
        private static DependencyProperty _IsAnyItemDraggingProperty = IsAnyItemDraggingPropertyKey.DependencyProperty;

        #endregion
        #region  Properties 

        /// <summary>
    /// The list box this item currently belongs to.
    /// </summary>
        internal DroppableListBox ParentListBox
        {
            get
            {
                return _ParentListBox;
            }
        }

        /// <summary>
    /// The data item captured while this item is being dragged.
    /// </summary>
        internal object Item
        {
            get
            {
                return _Item;
            }
        }

        #endregion
        #region  Allow Reorder 

        /// <summary>
    /// Indicates whether items can be reordered in the control. This is a XAML style, dependency property.
    /// </summary>
        public bool AllowReorder
        {
            get
            {
                return (bool)GetValue(AllowReorderProperty);
            }

            set
            {
                SetValue(AllowReorderProperty, value);
            }
        }

        /// <summary>
    /// Called when the AllowReorder property changes.
    /// </summary>
        private void OnAllowReorderUpdated(bool oldValue, bool newValue)
        {
            // Disabling the behavior stops new drags from this item. The old value is not used.
            _DragBehavior.IsEnabled = newValue;
        }

        #endregion
        #region  Allow Remove 

        /// <summary>
    /// Indicates whether the item can be removed through the remove command. This is a XAML dependency property.
    /// </summary>
        public bool AllowRemove
        {
            get
            {
                return (bool)GetValue(AllowRemoveProperty);
            }

            set
            {
                SetValue(AllowRemoveProperty, value);
            }
        }

        #endregion
        #region  IsDragging 

        private static DependencyPropertyKey IsDraggingPropertyKey
        {
            get
            {
                return _IsDraggingPropertyKey;
            }
        }

        public static DependencyProperty IsDraggingProperty
        {
            get
            {
                return _IsDraggingProperty;
            }
        }

        /// <summary>
    /// Indicates whether that specific item is being dragged.
    /// </summary>
        public bool IsDragging
        {
            get
            {
                return (bool)GetValue(IsDraggingProperty);
            }

            internal set
            {
                SetValue(IsDraggingPropertyKey, value);
            }
        }

        /// <summary>
    /// Called when the IsDragging property changes.
    /// </summary>
        private void OnIsDraggingUpdated(bool value)
        {
            if (value)
            {
                // The data context is captured at drag start, so the DragInfo built on drag-enter
                // can read the item from this container.
                _Item = DataContext;
            }
            else
            {
                // The container currently generated for the captured item may be a different
                // instance after a move, so it is cleared as well. When that container is this
                // one, the value is already false, so no callback runs again.
                var container = ParentListBox?.ItemContainerGenerator.ContainerFromItem(Item) as DroppableListBoxItem;
                if (container is object)
                {
                    container.IsDragging = false;
                }

                _Item = null;
            }
        }

        #endregion

        #region  DragTargetIsMouseDown 

        private static DependencyPropertyKey DragTargetIsMouseDownPropertyKey
        {
            get
            {
                return _DragTargetIsMouseDownPropertyKey;
            }
        }

        public static DependencyProperty DragTargetIsMouseDownProperty
        {
            get
            {
                return _DragTargetIsMouseDownProperty;
            }
        }

        /// <summary>
    /// Indicates if the mouse is down of the drag target.
    /// </summary>
        public bool DragTargetIsMouseDown
        {
            get
            {
                return (bool)GetValue(DragTargetIsMouseDownProperty);
            }

            private set
            {
                SetValue(DragTargetIsMouseDownPropertyKey, value);
            }
        }

        #endregion

        #region  IsAnyItemDragging 

        private static DependencyPropertyKey IsAnyItemDraggingPropertyKey
        {
            get
            {
                return _IsAnyItemDraggingPropertyKey;
            }
        }

        public static DependencyProperty IsAnyItemDraggingProperty
        {
            get
            {
                return _IsAnyItemDraggingProperty;
            }
        }

        /// <summary>
    /// Indicates whether any item is being dragged.
    /// </summary>
        public bool IsAnyItemDragging
        {
            get
            {
                return (bool)GetValue(IsAnyItemDraggingProperty);
            }

            internal set
            {
                SetValue(IsAnyItemDraggingPropertyKey, value);
            }
        }

        /// <summary>
    /// Method handler for when the IsAnyItemDragging property changes.
    /// </summary>
        private void OnIsAnyItemDraggingUpdated(bool value)
        {
        }

        #endregion
        #region  Overrides 

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // Handlers and the behavior are detached from the previous template part first, so
            // reapplying a template never subscribes twice.
            if (_DragTarget is object)
            {
                _DragTarget.PreviewMouseDown -= OnDragTargetPreviewMouseDown;
                _DragTarget.MouseLeave -= OnDragTargetMouseLeave;
                _DragTarget.PreviewMouseUp -= OnDragTargetPreviewMouseUp;
                System.Windows.Interactivity.Interaction.GetBehaviors(_DragTarget).Remove(_DragBehavior);
            }

            // If the template has no element named PART_DragTarget, or it is not a
            // FrameworkElement, nothing is attached and the item cannot start a drag.
            _DragTarget = GetTemplateChild(PART_DragTarget) as FrameworkElement;
            if (_DragTarget is object)
            {
                _DragTarget.PreviewMouseDown += OnDragTargetPreviewMouseDown;
                _DragTarget.MouseLeave += OnDragTargetMouseLeave;
                _DragTarget.PreviewMouseUp += OnDragTargetPreviewMouseUp;
                System.Windows.Interactivity.Interaction.GetBehaviors(_DragTarget).Add(_DragBehavior);
            }
        }

        /// <summary>
    /// Called when the item is added to a ListBox (via PrepareContainerForItemOverride).
    /// </summary>
        internal void PrepareContainer(DroppableListBox parent)
        {
            _ParentListBox = parent;
        }

        /// <summary>
    /// Called when the item is removed from a ListBox (via ClearContainerForItemOverride).
    /// </summary>
        internal void ClearContainer()
        {
        }

        protected void OnDragTargetPreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            // Becomes true on any button press over the drag target. It is reset by button release
            // or by the mouse leaving.
            DragTargetIsMouseDown = true;
        }

        protected void OnDragTargetMouseLeave(object sender, MouseEventArgs e)
        {
            DragTargetIsMouseDown = false;
        }

        private void OnDragTargetPreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            DragTargetIsMouseDown = false;
        }

        protected virtual void OnCanExecuteRemove(CanExecuteRoutedEventArgs e)
        {
            // The remove command is enabled exactly when AllowRemove is true.
            e.CanExecute = AllowRemove;
        }

        protected virtual void OnExecutedRemove(ExecutedRoutedEventArgs e)
        {
            DroppableListBox parent = ParentListBox;
            // Removes by the DataContext through the parent. Nothing happens if PrepareContainer
            // has never run.
            parent?.RemoveItem(DataContext);
        }

        private void _DragBehavior_IsDraggingUpdated()
        {
            // The behavior's current state is copied through the internal setter, which in turn
            // triggers OnIsDraggingUpdated.
            IsDragging = _DragBehavior.IsDragging;
        }

        #endregion

    }
}
