/*
 * Adds attached properties to a PasswordBox: a string that mirrors Password in both directions so
 * it can be bound, a watermark with a read-only flag that is true while the box is empty, a
 * template slot, and an option to clear the box on focus. Each feature subscribes static handlers
 * to the box's PasswordChanged or GotFocus events from a property change callback. The two-way
 * password sync depends on a private UpdatingPassword flag, set around every write back to the
 * bound property, so the two directions do not feed each other.
 */
using System;
using System.Security;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public sealed class PasswordBoxBehavior
    {
        #region BoundPassword

        /// <summary>
        /// The default is an empty string and the callback only runs on a change, so
        /// HandlePasswordChanged is not subscribed until the bound value first changes; before
        /// that, typed text is not copied back.
        /// </summary>
        public static readonly DependencyProperty PasswordBindingProperty = DependencyProperty.RegisterAttached("PasswordBinding", typeof(string), typeof(PasswordBoxBehavior),
                                                                                                                 new PropertyMetadata(string.Empty, PasswordBindingChanged));

        // Used to set ignore the change in Password  
        // to be blocked when the PasswordChanged event is triggered.
        private static readonly DependencyProperty UpdatingPasswordProperty = DependencyProperty.RegisterAttached("UpdatingPassword",
                                                                                                                   typeof(bool),
                                                                                                                   typeof(PasswordBoxBehavior),
                                                                                                                   new PropertyMetadata(false));

        private PasswordBoxBehavior()
        {
        }

        public static string GetPasswordBinding(DependencyObject dp)
        {
            return (string)dp.GetValue(PasswordBindingProperty);
        }

        public static void SetPasswordBinding(DependencyObject dp, string value)
        {
            dp.SetValue(PasswordBindingProperty, value);
        }

        /// <summary>
        /// Unhooks HandlePasswordChanged while writing Password, so the PasswordChanged raised by
        /// this write is not echoed back; the -= before += keeps exactly one subscription.
        /// Convert.ToString turns a null new value into an empty string.
        /// </summary>
        private static void PasswordBindingChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = d as PasswordBox;
            // The flag is true only while HandlePasswordChanged is copying the box's own text out,
            // so that copy is not written back into the box.
            if (passwordBox != null && !GetUpdatingPassword(passwordBox))
            {
                passwordBox.PasswordChanged -= HandlePasswordChanged;
                passwordBox.Password = Convert.ToString(e.NewValue);
                passwordBox.PasswordChanged += HandlePasswordChanged;
            }
        }

        /// <summary>
        /// Copies the typed password into PasswordBinding, which updates any binding on it.
        /// Example: typing makes Password "ab"; the flag goes true, PasswordBinding becomes "ab",
        /// PasswordBindingChanged sees the flag and returns, then the flag is cleared.
        /// </summary>
        private static void HandlePasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;
            // Set a flag to indicate that we're updating the password
            // to prevent the password changed callback in avoid an endless
            // cycle.
            SetUpdatingPassword(passwordBox, true);
            SetPasswordBinding(passwordBox, passwordBox.Password);
            SetUpdatingPassword(passwordBox, false);
        }

        private static bool GetUpdatingPassword(DependencyObject dp)
        {
            return Convert.ToBoolean(dp.GetValue(UpdatingPasswordProperty));
        }

        private static void SetUpdatingPassword(DependencyObject dp, bool value)
        {
            dp.SetValue(UpdatingPasswordProperty, value);
        }

        #endregion

        #region Watermark

        public static readonly DependencyProperty WatermarkProperty = DependencyProperty.RegisterAttached("Watermark", typeof(object), typeof(PasswordBoxBehavior), new PropertyMetadata(null, WatermarkChanged));

        public static object GetWatermark(DependencyObject dp)
        {
            return dp.GetValue(WatermarkProperty);
        }

        public static void SetWatermark(DependencyObject dp, object value)
        {
            dp.SetValue(WatermarkProperty, value);
        }

        /// <summary>
        /// Always removes the handler first; a non-null watermark sets DisplayWatermark from the
        /// current text and resubscribes, while null leaves DisplayWatermark at its last value and
        /// stops tracking.
        /// </summary>
        private static void WatermarkChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = d as PasswordBox;
            if (c != null)
            {
                c.PasswordChanged -= UpdateDisplayWatermark;
                if (e.NewValue != null)
                {
                    var isEmpty = string.IsNullOrEmpty(c.Password);
                    SetDisplayWatermark(c, isEmpty);
                    c.PasswordChanged += UpdateDisplayWatermark;
                }
            }
        }

        /// <summary>
        /// Re-evaluated on every password change: empty or null text gives true, any character
        /// gives false.
        /// </summary>
        private static void UpdateDisplayWatermark(object sender, RoutedEventArgs e)
        {
            var c = sender as PasswordBox;
            var isEmpty = string.IsNullOrEmpty(c.Password);
            SetDisplayWatermark(c, isEmpty);
        }

        /// <summary>
        /// Read-only attached property: the key stays private, so only this class can set
        /// DisplayWatermark, while XAML can still read it and trigger on it.
        /// </summary>
        private static readonly DependencyPropertyKey DisplayWatermarkPropertyKey = DependencyProperty.RegisterAttachedReadOnly(
            "DisplayWatermark",
            typeof(bool),
            typeof(PasswordBoxBehavior),
            new PropertyMetadata(false)
            );

        public static DependencyProperty DisplayWatermarkProperty = DisplayWatermarkPropertyKey.DependencyProperty;

        /// <summary>
        /// Returns the boxed bool as object; it stays false on boxes where no watermark was ever
        /// set.
        /// </summary>
        public static object GetDisplayWatermark(DependencyObject dp)
        {
            return dp.GetValue(DisplayWatermarkProperty);
        }

        private static void SetDisplayWatermark(DependencyObject dp, object value)
        {
            dp.SetValue(DisplayWatermarkPropertyKey, value);
        }

        #endregion

        #region WatermarkTemplate


        /// <summary>
        /// Stores the template only; there is no callback, so changing it touches neither the
        /// password nor the watermark flag.
        /// </summary>
        public static readonly DependencyProperty WatermarkTemplateProperty = DependencyProperty.RegisterAttached("WatermarkTemplate", typeof(DataTemplate), typeof(PasswordBoxBehavior), new PropertyMetadata(null));

        public static DataTemplate GetWatermarkTemplate(DependencyObject dp)
        {
            return (DataTemplate)dp.GetValue(WatermarkTemplateProperty);
        }

        public static void SetWatermarkTemplate(DependencyObject dp, DataTemplate value)
        {
            dp.SetValue(WatermarkTemplateProperty, value);
        }

        #endregion

        #region Clear On Focus

        public static readonly DependencyProperty ClearOnFocusProperty = DependencyProperty.RegisterAttached("ClearOnFocus", typeof(bool), typeof(PasswordBoxBehavior), new PropertyMetadata(false, ClearOnFocusChanged));

        public static bool GetClearOnFocus(DependencyObject dp)
        {
            return Convert.ToBoolean(dp.GetValue(ClearOnFocusProperty));
        }

        public static void SetClearOnFocus(DependencyObject dp, bool value)
        {
            dp.SetValue(ClearOnFocusProperty, value);
        }

        /// <summary>
        /// Runs on any change, including a change to false; the -= before += keeps a single
        /// GotFocus subscription, and HandleGotFocus reads the current value each time.
        /// </summary>
        private static void ClearOnFocusChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var pw = d as PasswordBox;
            if (pw != null)
            {
                pw.GotFocus -= HandleGotFocus;
                pw.GotFocus += HandleGotFocus;
            }
        }

        private static void HandleGotFocus(object sender, RoutedEventArgs e)
        {
            var box = sender as PasswordBox;
            // The handler stays subscribed after ClearOnFocus becomes false, so this check is what
            // stops the clearing.
            if (GetClearOnFocus(box))
            {
                box.Password = null;
            }
        }

        #endregion
    }
}
