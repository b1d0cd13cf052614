/*
 * Exposes a read-only attached IsMouseDown flag, false by default. Any code can read it, but only
 * this assembly can set it, through the internal key and SetIsMouseDown. The private constructor
 * keeps the class from being instantiated.
 */
using System.Windows;
using System.Windows.Controls.Primitives;

using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{

    public sealed class MouseAction
    {

        internal static readonly DependencyPropertyKey IsMouseDownPropertyKey = DependencyProperty.RegisterAttachedReadOnly(
            "IsMouseDown",
            typeof( bool ),
            typeof( MouseAction ),
            new FrameworkPropertyMetadata( false )
        );

        public static readonly DependencyProperty IsMouseDownProperty = IsMouseDownPropertyKey.DependencyProperty;

        private MouseAction()
        {
        }

        internal static void SetIsMouseDown( UIElement element, bool value ) => element.SetValue( IsMouseDownPropertyKey, value );

        public static bool GetIsMouseDown( UIElement element ) => Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean( element.GetValue( IsMouseDownProperty ) );

    }
}
