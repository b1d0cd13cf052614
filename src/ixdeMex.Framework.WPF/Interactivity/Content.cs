/*
 * Declares four attached properties, all defaulting to null, so any DependencyObject can carry
 * extra content pieces for styles, templates or bindings to read: Header, Footer and Icon of type
 * object, and Info of type string. Each property has a static Get and Set pair that reads or
 * writes the value on the given object. None of them has a change callback or value inheritance.
 */
using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{

    public sealed class Content
    {

        public static readonly DependencyProperty HeaderProperty = DependencyProperty.RegisterAttached(
            "Header",
            typeof( object ),
            typeof( Content ),
            new FrameworkPropertyMetadata( null )
        );

        public static readonly DependencyProperty FooterProperty = DependencyProperty.RegisterAttached(
            "Footer",
            typeof( object ),
            typeof( Content ),
            new FrameworkPropertyMetadata( null )
        );

        public static readonly DependencyProperty IconProperty = DependencyProperty.RegisterAttached(
            "Icon",
            typeof( object ),
            typeof( Content ),
            new FrameworkPropertyMetadata( null )
        );

        /// <summary>
        /// Because Info is registered as string, the property system rejects a value of any other
        /// type passed through SetInfo with an ArgumentException, even though that accessor takes
        /// an object.
        /// </summary>
        public static readonly DependencyProperty InfoProperty = DependencyProperty.RegisterAttached(
            "Info",
            typeof( string ),
            typeof( Content ),
            new FrameworkPropertyMetadata( null )
        );

        public static object GetHeader( DependencyObject d ) => d.GetValue( HeaderProperty );

        public static void SetHeader( DependencyObject d, object value ) => d.SetValue( HeaderProperty, value );

        public static object GetFooter( DependencyObject d ) => d.GetValue( FooterProperty );

        public static void SetFooter( DependencyObject d, object value ) => d.SetValue( FooterProperty, value );

        public static object GetIcon( DependencyObject d ) => d.GetValue( IconProperty );

        public static void SetIcon( DependencyObject d, object value ) => d.SetValue( IconProperty, value );

        public static object GetInfo( DependencyObject d ) => d.GetValue( InfoProperty );

        public static void SetInfo( DependencyObject d, object value ) => d.SetValue( InfoProperty, value );

    }
}
