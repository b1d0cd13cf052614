/*
 * Base for trigger actions that accept dropped data, deciding acceptance by whether the data's
 * runtime type can be assigned to the DataType property.
 */
using System;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{

public abstract class DropDataAction : TriggerAction<FrameworkElement>
{

    protected bool IsObjectValidDataType( object source )
    {
        if( source == null )
        {
            return false;
        }

        return this.IsValidDataType( source.GetType() );
    }

    /// <summary>
    /// With DataType set to UIElement, a Button source passes because Button derives from
    /// UIElement; while DataType is unset, every type fails.
    /// </summary>
    protected bool IsValidDataType( Type sourceType )
    {
        if( this.DataType != null )
        {
            return this.DataType.IsAssignableFrom( sourceType );
        }

        return false;
    }

    public static readonly DependencyProperty DataTypeProperty = DependencyProperty.Register(
        "DataType",
        typeof( Type ),
        typeof( DropDataAction )
    );

    public Type DataType
    {
        get => (Type) this.GetValue( DataTypeProperty );
        set => this.SetValue( DataTypeProperty, value );
    }

}

}
