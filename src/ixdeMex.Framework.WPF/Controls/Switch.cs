/*
 * A CheckBox with its own default style key and a CheckedContent property, plus a read-only
 * HasCheckedContent flag that the change callback keeps in step with it, so a template can tell
 * whether checked content was set.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class Switch : CheckBox
    {
        public Switch()
        {
        }

        public static readonly DependencyProperty CheckedContentProperty = DependencyProperty.Register("CheckedContent", typeof(object), typeof(Switch), new PropertyMetadata(null, (d, e) =>
        {
            (d as Switch).OnCheckedContentChanged(e.OldValue, e.NewValue);
        }));

        static Switch()
        {
            // Makes WPF look up the default template keyed by Switch instead of the CheckBox one.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(
                typeof(Switch),
                new FrameworkPropertyMetadata(typeof(Switch))
                );
        }

        public object CheckedContent
        {
            get { return GetValue(CheckedContentProperty); }
            set { SetValue(CheckedContentProperty, value); }
        }

        private void OnCheckedContentChanged(object oldValue, object newValue)
        {
            // Clearing CheckedContent to null clears the flag, and any non-null value sets it.
            HasCheckedContent = newValue != null;
        }

        /// <summary>
        /// Only this class holds the key, so only it can set the flag, while callers read it
        /// through HasCheckedContentProperty.
        /// </summary>
        private static readonly DependencyPropertyKey HasCheckedContentPropertyKey =
            DependencyProperty.RegisterReadOnly("HasCheckedContent",
                    typeof(bool), typeof(Switch), new FrameworkPropertyMetadata(false));

        public static DependencyProperty HasCheckedContentProperty = HasCheckedContentPropertyKey.DependencyProperty;

        public bool HasCheckedContent
        {
            get { return (bool)GetValue(HasCheckedContentProperty); }
            private set { SetValue(HasCheckedContentPropertyKey, value); }
        }
    }
}
