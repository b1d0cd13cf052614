/*
 * A tree item container that records its nesting depth and carries loading and loadable-children
 * flags. Each item generates children of the same type. While preparing a child container it sets
 * the child's Level to its own Level plus one. Items created directly by the tree keep Level 0,
 * their children get 1, and so on.
 */
#region

using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

#endregion

namespace ixdeMex.Framework.WPF.Controls
{
    public class TreeViewItem : System.Windows.Controls.TreeViewItem
    {
        #region Level
        /// <summary>
        /// Static initializers run in text order. This key must be registered before LevelProperty
        /// reads it through LevelPropertyKey.
        /// </summary>
        private static DependencyPropertyKey _LevelPropertyKey = DependencyProperty.RegisterReadOnly(nameof(Level),
            typeof(int), typeof(TreeViewItem), new FrameworkPropertyMetadata(0));

        public static DependencyProperty LevelProperty = LevelPropertyKey.DependencyProperty;

        private static DependencyPropertyKey LevelPropertyKey => _LevelPropertyKey;

        public int Level
        {
            get => Conversions.ToInteger(GetValue(LevelProperty));
            private set => SetValue(LevelPropertyKey, value);
        }
        #endregion

        #region IsLoading

        /// <summary>
        ///     DependencyProperty for IsLoading
        /// </summary>
        public static readonly DependencyProperty IsLoadingProperty = TreeView.IsLoadingProperty.AddOwner(typeof(TreeViewItem));

        public bool IsLoading
        {
            get => Conversions.ToBoolean(GetValue(IsLoadingProperty));
            set => SetValue(IsLoadingProperty, value);
        }

        #endregion

        /// <summary>
        ///     DependencyProperty HasLoadableChildrenProperty
        /// </summary>
        private static DependencyProperty _HasLoadableChildrenProperty = DependencyProperty.Register(nameof(HasLoadableChildren), typeof(bool), typeof(TreeViewItem));

        /// <summary>
        /// The property is registered without metadata, so HasLoadableChildren defaults to false.
        /// </summary>
        public static DependencyProperty HasLoadableChildrenProperty => _HasLoadableChildrenProperty;

        public bool HasLoadableChildren
        {
            get => Conversions.ToBoolean(GetValue(HasLoadableChildrenProperty));
            set => SetValue(HasLoadableChildrenProperty, value);
        }

        /// <summary>
        /// Runs after the static field initializers and points the default style key at this type.
        /// </summary>
        static TreeViewItem()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TreeViewItem), new FrameworkPropertyMetadata(typeof(TreeViewItem)));
        }

        #region Own Overrided Methods

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new TreeViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is TreeViewItem;
        }

        /// <summary>
        /// The base preparation runs first, then the child's Level is set from this item.
        /// </summary>
        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            ((TreeViewItem)element).PrepareContainer(this);
        }

        public void PrepareContainer(TreeViewItem parent)
        {
            // checked makes an overflow at int.MaxValue throw rather than wrap. For example, a
            // parent at Level 2 gives a child Level 3.
            Level = checked(parent.Level + 1);
        }

        #endregion

    }
}
