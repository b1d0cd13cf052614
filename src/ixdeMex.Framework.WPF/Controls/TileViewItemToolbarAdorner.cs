/*
 * Adds an Adorner subclass that only passes the adorned element to the base constructor and adds
 * nothing else.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Documents;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TileViewItemToolbarAdorner : Adorner
    {
        public TileViewItemToolbarAdorner(UIElement adornedElement) : base(adornedElement)
        {
        }
    }
}
