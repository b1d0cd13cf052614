/*
 * Copies the string held in the Target property to the Windows clipboard when the trigger fires; a
 * Target of any other type, or null, is ignored.
 */
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{

    public class CopyToClipboardAction : TriggerAction<UIElement>
    {

        public static readonly DependencyProperty TargetProperty = DependencyProperty.Register(
            "Target",
            typeof( object ),
            typeof( CopyToClipboardAction ),
            new PropertyMetadata( null )
        );

        public object Target
        {
            get => this.GetValue( TargetProperty );
            set => this.SetValue( TargetProperty, value );
        }

        protected override void Invoke( object parameter )
        {
            // Any exception from the clipboard, for instance when another process holds it open,
            // is recorded with ProjectData.SetProjectError and cleared at once, so Invoke never
            // throws and the copy is skipped.
            try
            {
                if( this.Target is string )
                {
                    System.Windows.Clipboard.SetDataObject( Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.Target) );
                }

            }
            catch( System.Exception ex )
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError( ex );
                var clipEx = ex;

                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }

        }

    }

}
