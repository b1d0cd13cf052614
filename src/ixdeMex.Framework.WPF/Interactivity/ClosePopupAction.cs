/*
 * Closes the Popup found above the associated element by TreeHelper.FindParent. Without an
 * explicit trigger, it fires on Click for buttons and on MouseLeftButtonDown for other elements.
 */
using System.Windows;
using System.Windows.Controls.Primitives;

using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{

[DefaultTrigger( typeof( UIElement ), typeof( System.Windows.Interactivity.EventTrigger ), "MouseLeftButtonDown" ), DefaultTrigger( typeof( ButtonBase ), typeof( System.Windows.Interactivity.EventTrigger ), "Click" )]
public class ClosePopupAction : TriggerAction<UIElement>
{

    protected override void Invoke( object parameter )
    {
        var popup = System.Windows.TreeHelper.FindParent<Popup>( this.AssociatedObject, false, null );

        // When no Popup is found, nothing happens.
        if( popup != null )
        {
            popup.IsOpen = false;
        }
    }
}


}
