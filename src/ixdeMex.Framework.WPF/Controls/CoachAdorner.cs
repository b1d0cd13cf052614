/*
 * Presents content as an adorner over the element given to its constructor, taking its template
 * from a default style keyed to CoachAdorner rather than to its base class.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class CoachAdorner : AdornerContentPresenter
    {
        #region Constructor

        static CoachAdorner()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(CoachAdorner), new FrameworkPropertyMetadata(typeof(CoachAdorner)));
        }

        public CoachAdorner(UIElement adornedElement)
            : base(adornedElement)
        {
        }

        #endregion
    }
}
