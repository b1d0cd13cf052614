/*
 * Holds shared pieces for drag and drop: a bubbling DropScopeUpdated routed event, two attached
 * flags (IsDragging and IsPlaceholder, both false by default), and a helper that reads dragged
 * data stored under the DragBehavior type as its format. DropScopeUpdatedRoutedEventArgs carries
 * an action and a CanDrop flag to handlers of that event, and both are fixed when the args are
 * constructed.
 */
using System;
using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{

public class DragDropAction
{

    /// <summary>
    /// Data must be placed in the IDataObject under this same type key for GetData to find it.
    /// </summary>
    private static readonly Type _Format = typeof( DragBehavior );

    public static readonly RoutedEvent DropScopeUpdatedEvent = EventManager.RegisterRoutedEvent(
        "DropScopeUpdated",
        RoutingStrategy.Bubble,
        typeof( DropScopeUpdatedRoutedEventHandler ),
        typeof( DragDropAction ) );

    public static readonly DependencyProperty IsDraggingProperty = DependencyProperty.RegisterAttached(
        "IsDragging",
        typeof( bool ),
        typeof( DragDropAction ),
        new FrameworkPropertyMetadata( false ) );

    public static readonly DependencyProperty IsPlaceholderProperty = DependencyProperty.RegisterAttached(
        "IsPlaceholder",
        typeof( bool ),
        typeof( DragDropAction ),
        new FrameworkPropertyMetadata( false ) );

    public static bool GetIsDragging( DependencyObject d ) => (bool) d.GetValue( IsDraggingProperty );

    public static void SetIsDragging( DependencyObject d, bool value ) => d.SetValue( IsDraggingProperty, value );

    public static bool GetIsPlaceholder( DependencyObject d ) => (bool) d.GetValue( IsPlaceholderProperty );

    public static void SetIsPlaceholder( DependencyObject d, bool value ) => d.SetValue( IsPlaceholderProperty, value );

    public static object GetData( IDataObject data )
    {
        if( data.GetDataPresent( _Format ) )
        {
            return data.GetData( _Format );
        }

        // Returns null when nothing is stored under that key, for example when data from outside
        // this drag code is dropped.
        return null;
    }
}

public class DropScopeUpdatedRoutedEventArgs : RoutedEventArgs
{

    private DropScopeUpdatedAction _Action;

    private bool _CanDrop;

    public DropScopeUpdatedRoutedEventArgs(
        RoutedEvent                  routedEvent,
        DropScopeUpdatedAction       action,
        bool                         canDrop) : base( routedEvent )
    {
        _Action  = action;
        _CanDrop = canDrop;
    }

    public DropScopeUpdatedAction Action => _Action;

    public bool CanDrop => _CanDrop;

}

}
