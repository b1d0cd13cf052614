/*
 * Declares attached brush and transform properties that any element can carry, each with a static
 * Get/Set pair in the WPF attached-property pattern so it can be set in XAML and read back through
 * bindings. Every property defaults to null and registers no change callback, so the class only
 * stores values and nothing here reacts when they change. The brushes come in primary and
 * secondary variants, and the inset values pair a foreground brush and a border brush with a
 * render transform.
 */
using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Sealed and given only a private constructor, so it serves as a static holder; the properties
    /// live on other objects, not on instances of this class.
    /// </summary>
    public sealed class BrushBehavior 
    {
        /// <summary>
        /// UIPropertyMetadata without flags means the value is not inherited by child elements;
        /// each element has to set or bind its own.
        /// </summary>
        public static readonly DependencyProperty PrimaryBrushProperty = DependencyProperty.RegisterAttached("PrimaryBrush",
                                                                                                              typeof(Brush),
                                                                                                              typeof(BrushBehavior),
                                                                                                              new UIPropertyMetadata(null));

        /// <summary>
        /// Same shape as PrimaryBrush: a Brush slot that defaults to null and has no callback.
        /// </summary>
        public static readonly DependencyProperty SecondaryBrushProperty = DependencyProperty.RegisterAttached("SecondaryBrush",
                                                                                                                typeof(Brush),
                                                                                                                typeof(BrushBehavior),
                                                                                                                new UIPropertyMetadata(null));

        /// <summary>
        /// Registered under the name InsetForeground; XAML finds the accessors by this name, so the
        /// Get/Set method names must keep matching it.
        /// </summary>
        public static readonly DependencyProperty InsetForegroundProperty = DependencyProperty.RegisterAttached("InsetForeground",
                                                                                                                 typeof(Brush),
                                                                                                                 typeof(BrushBehavior),
                                                                                                                 new UIPropertyMetadata(null));

        /// <summary>
        /// Typed as Transform rather than Brush, so SetValue rejects a brush assigned here, just as
        /// the brush properties reject a transform.
        /// </summary>
        public static readonly DependencyProperty InsetRenderTransformProperty = DependencyProperty.RegisterAttached("InsetRenderTransform",
                                                                                                                     typeof(Transform),
                                                                                                                     typeof(BrushBehavior),
                                                                                                                     new UIPropertyMetadata(null));

        /// <summary>
        /// Secondary counterpart of InsetForeground, stored independently, so setting one leaves
        /// the other at its own value.
        /// </summary>
        public static readonly DependencyProperty SecondaryInsetForegroundProperty = DependencyProperty.RegisterAttached("SecondaryInsetForeground",
                                                                                                                          typeof(Brush),
                                                                                                                          typeof(BrushBehavior),
                                                                                                                          new UIPropertyMetadata(null));

        /// <summary>
        /// Secondary counterpart of InsetRenderTransform, also defaulting to null.
        /// </summary>
        public static readonly DependencyProperty SecondaryInsetRenderTransformProperty = DependencyProperty.RegisterAttached("SecondaryInsetRenderTransform",
                                                                                                                               typeof(Transform),
                                                                                                                               typeof(BrushBehavior),
                                                                                                                               new UIPropertyMetadata(null));

        /// <summary>
        /// Border brush for the primary inset; unlike the other inset names, its registered name
        /// carries an explicit Primary prefix.
        /// </summary>
        public static readonly DependencyProperty PrimaryInsetBorderBrushProperty = DependencyProperty.RegisterAttached("PrimaryInsetBorderBrush",
                                                                                                                        typeof(Brush),
                                                                                                                        typeof(BrushBehavior),
                                                                                                                        new UIPropertyMetadata(null));

        /// <summary>
        /// Border brush for the secondary inset, registered as SecondaryInsetBorderBrush.
        /// </summary>
        public static readonly DependencyProperty SecondaryInsetBorderBrushProperty = DependencyProperty.RegisterAttached("SecondaryInsetBorderBrush",
                                                                                                                          typeof(Brush),
                                                                                                                          typeof(BrushBehavior),
                                                                                                                          new UIPropertyMetadata(null));

        /// <summary>
        /// Private so the class cannot be instantiated; all access goes through the static fields
        /// and methods.
        /// </summary>
        private BrushBehavior()
        {
        }

        #region Brush Properties

        /// <summary>
        /// Reads the effective value through the dependency system, so a local value, style setter
        /// or binding all count; with none of these it returns null.
        /// </summary>
        public static Brush GetPrimaryBrush(DependencyObject d)
        {
            return (Brush)d.GetValue(PrimaryBrushProperty);
        }

        /// <summary>
        /// Stores the brush as a local value on d, which takes precedence over a style setter for
        /// the same property.
        /// </summary>
        public static void SetPrimaryBrush(DependencyObject d, Brush value)
        {
            d.SetValue(PrimaryBrushProperty, value);
        }

        /// <summary>
        /// The cast also works on the null default, because null converts to any reference type.
        /// </summary>
        public static Brush GetSecondaryBrush(DependencyObject d)
        {
            return (Brush)d.GetValue(SecondaryBrushProperty);
        }

        public static void SetSecondaryBrush(DependencyObject d, Brush value)
        {
            d.SetValue(SecondaryBrushProperty, value);
        }

        #endregion

        #region Inset Brush Property

        /// <summary>
        /// Returns null when no value has been set locally or applied through a style.
        /// </summary>
        public static Brush GetInsetForeground(DependencyObject d)
        {
            return (Brush)d.GetValue(InsetForegroundProperty);
        }

        public static void SetInsetForeground(DependencyObject d, Brush value)
        {
            d.SetValue(InsetForegroundProperty, value);
        }

        #endregion

        #region Inset Render Transform

        /// <summary>
        /// The cast matches the registered type, so any Transform subclass comes back as it was
        /// stored.
        /// </summary>
        public static Transform GetInsetRenderTransform(DependencyObject d)
        {
            return (Transform)d.GetValue(InsetRenderTransformProperty);
        }

        public static void SetInsetRenderTransform(DependencyObject d, Transform value)
        {
            d.SetValue(InsetRenderTransformProperty, value);
        }

        #endregion

        #region Secondary Inset Brush Property

        /// <summary>
        /// Reads only the secondary slot; it does not fall back to InsetForeground when unset.
        /// </summary>
        public static Brush GetSecondaryInsetForeground(DependencyObject d)
        {
            return (Brush)d.GetValue(SecondaryInsetForegroundProperty);
        }

        public static void SetSecondaryInsetForeground(DependencyObject d, Brush value)
        {
            d.SetValue(SecondaryInsetForegroundProperty, value);
        }

        #endregion

        #region Secondary Inset Render Transform

        /// <summary>
        /// Independent of InsetRenderTransform as well; an unset value returns null, not the
        /// primary transform.
        /// </summary>
        public static Transform GetSecondaryInsetRenderTransform(DependencyObject d)
        {
            return (Transform)d.GetValue(SecondaryInsetRenderTransformProperty);
        }

        public static void SetSecondaryInsetRenderTransform(DependencyObject d, Transform value)
        {
            d.SetValue(SecondaryInsetRenderTransformProperty, value);
        }

        #endregion

        #region Primary Inset Border Brush

        /// <summary>
        /// The accessor names keep the Primary prefix to match the registered name
        /// PrimaryInsetBorderBrush.
        /// </summary>
        public static Brush GetPrimaryInsetBorderBrush(DependencyObject d)
        {
            return (Brush)d.GetValue(PrimaryInsetBorderBrushProperty);
        }

        public static void SetPrimaryInsetBorderBrush(DependencyObject d, Brush value)
        {
            d.SetValue(PrimaryInsetBorderBrushProperty, value);
        }   
     
        #endregion

        #region Secondary Inset Border Brush

        /// <summary>
        /// Returns null when unset, with no fallback to the primary border brush.
        /// </summary>
        public static Brush GetSecondaryInsetBorderBrush(DependencyObject d)
        {
            return (Brush)d.GetValue(SecondaryInsetBorderBrushProperty);
        }

        public static void SetSecondaryInsetBorderBrush(DependencyObject d, Brush value)
        {
            d.SetValue(SecondaryInsetBorderBrushProperty, value);
        }
        
        #endregion
    }
}
