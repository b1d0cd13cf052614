/*
 * An ItemsControl for comments that wraps each item in a CommentsViewItem unless the item already
 * is one. CreateItem, AddCommand, Watermark and WatermarkTemplate are stored as dependency
 * properties with null defaults. Nothing in this class reads them, so their use lies with the
 * control template found through the default style key set in the static constructor.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class CommentsView : ItemsControl
    {
        #region Construction

        public CommentsView()
        {
        }

        static CommentsView()
        {
            CreateItemProperty =
                DependencyProperty.Register(
                    "CreateItem",
                    typeof(Object), typeof(CommentsView),
                    new FrameworkPropertyMetadata(null));

            AddCommandProperty =
                DependencyProperty.Register(
                    "AddCommand",
                    typeof(ICommand), typeof(CommentsView),
                    new FrameworkPropertyMetadata(null));

            // Watermark and WatermarkTemplate form a content and template pair: any object, plus a
            // DataTemplate that can render it.
            WatermarkProperty =
                DependencyProperty.Register(
                    "Watermark",
                    typeof(object), typeof(CommentsView),
                    new UIPropertyMetadata(null));

            WatermarkTemplateProperty =
                DependencyProperty.Register(
                    "WatermarkTemplate",
                    typeof(DataTemplate), typeof(CommentsView),
                    new UIPropertyMetadata(null));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(CommentsView), new FrameworkPropertyMetadata(typeof(CommentsView)));
        }

        #endregion
        #region Properties

        public static readonly DependencyProperty CreateItemProperty;

        public Object CreateItem
        {
            get { return (Object)GetValue(CreateItemProperty); }
            set { SetValue(CreateItemProperty, value); }
        }

        public static readonly DependencyProperty AddCommandProperty;

        public ICommand AddCommand
        {
            get { return (ICommand)GetValue(AddCommandProperty); }
            set { SetValue(AddCommandProperty, value); }
        }

        public static readonly DependencyProperty WatermarkProperty;

        public object Watermark
        {
            get { return (object)GetValue(WatermarkProperty); }
            set { SetValue(WatermarkProperty, value); }
        }

        public static readonly DependencyProperty WatermarkTemplateProperty;

        public DataTemplate WatermarkTemplate
        {
            get { return (DataTemplate)GetValue(WatermarkTemplateProperty); }
            set { SetValue(WatermarkTemplateProperty, value); }
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Creates a fresh CommentsViewItem as the container for each item that is not its own
        /// container.
        /// </summary>
        protected override DependencyObject GetContainerForItemOverride() => new CommentsViewItem();

        /// <summary>
        /// Items that are already CommentsViewItem instances are shown directly without an extra
        /// wrapper; any other item, including null, gets one from GetContainerForItemOverride.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item) => (item is CommentsViewItem);

        #endregion
    }
}
