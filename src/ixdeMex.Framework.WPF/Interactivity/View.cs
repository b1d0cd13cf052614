/*
 * Declares an attached string property, Context, defaulting to null, that any DependencyObject can
 * carry and that bindings or code read and write through GetContext and SetContext.
 */
using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{

    public sealed class View
    {

        public static readonly DependencyProperty ContextProperty = DependencyProperty.RegisterAttached(
            "Context",
            typeof( string ),
            typeof( View ),
            new FrameworkPropertyMetadata( null )
        );

        public static string GetContext( DependencyObject d ) => (string) d.GetValue( ContextProperty );

        public static void SetContext( DependencyObject d, string value ) => d.SetValue( ContextProperty, value );

    }
}
