/*
 * A separator whose unset Width or Height is filled in by coercion: along its orientation it takes
 * the matching actual size of a reference control, and across it takes Thickness.
 * SetReferenceControl and ClearReferenceControl set that control, and the coerce callbacks read it
 * together with Orientation and Thickness whenever WPF coerces Width or Height.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// A separator that, when applied, sizes itself based on its target drop (and, thus, orientation of its target drop).
    /// </summary>
    /// <remarks></remarks>
    public class DropSeparator : Separator, IHasReferenceControl
    {
        //==================================== FIELDS


        private Control _ReferenceControl;
        /// <summary>
        /// Plain fields rather than dependency properties, so changing them does not itself re-run
        /// coercion; a new value shows once Width or Height is next coerced.
        /// </summary>
        private Orientation _Orientation;
        private double _Thickness;


        //==================================== CONSTRUCTORS


        public DropSeparator() : base()
        {
            // Default orientation and thickness
            Orientation = Orientation.Horizontal;
            Thickness = 2d;
        }

        static DropSeparator()
        {
            // Default style
            DefaultStyleKeyProperty.OverrideMetadata(typeof(DropSeparator), new FrameworkPropertyMetadata(typeof(DropSeparator)));
            // Coerce callbacks
            WidthProperty.OverrideMetadata(typeof(DropSeparator), new FrameworkPropertyMetadata(null, OnCoerceWidth));
            // Only coercion callbacks are supplied, so the inherited default size of NaN is kept,
            // which is the unset value the callbacks test for.
            HeightProperty.OverrideMetadata(typeof(DropSeparator), new FrameworkPropertyMetadata(null, OnCoerceHeight));
        }


        //==================================== PROPERTIES


        public Orientation Orientation
        {
            get
            {
                return _Orientation;
            }
            set
            {
                _Orientation = value;
            }
        }


        public double Thickness
        {
            get
            {
                return _Thickness;
            }
            set
            {
                _Thickness = value;
            }
        }


        //==================================== PUBLIC METHODS


        private static object OnCoerceWidth(DependencyObject d, object baseValue)
        {
            object functionReturnValue = default;
            var dropSeparator = (DropSeparator)d;
            // NaN here means Width is unset (auto).
            var w = Conversions.ToDouble(baseValue);
            switch (dropSeparator.Orientation)
            {
                case Orientation.Horizontal:
                    {
                        // Example: horizontal with a reference control 300 wide and no Width set
                        // gives 300; with no reference control set, NaN passes through unchanged.
                        if ((object)dropSeparator._ReferenceControl != null && double.IsNaN(Convert.ToDouble(w)))
                        {
                            // ActualWidth is read once here, so the width is a snapshot and does
                            // not follow later resizing of the reference control unless coercion
                            // runs again.
                            functionReturnValue = dropSeparator._ReferenceControl.ActualWidth;
                        }
                        else
                        {
                            functionReturnValue = baseValue;
                        }

                        break;
                    }

                case Orientation.Vertical:
                    {
                        if (double.IsNaN(Convert.ToDouble(w)))
                        {
                            // Vertical separators are Thickness wide, 2 by default, when no Width
                            // is set; an explicit Width always wins.
                            functionReturnValue = dropSeparator.Thickness;
                        }
                        else
                        {
                            functionReturnValue = baseValue;
                        }

                        break;
                    }
            }

            return functionReturnValue;
        }

        private static object OnCoerceHeight(DependencyObject d, object baseValue)
        {
            object functionReturnValue = default;
            var dropSeparator = (DropSeparator)d;
            var h = Conversions.ToDouble(baseValue);
            switch (dropSeparator.Orientation)
            {
                case Orientation.Horizontal:
                    {
                        // Across a horizontal separator the height is Thickness, e.g. 2, unless a
                        // Height was set.
                        if (double.IsNaN(h))
                        {
                            functionReturnValue = dropSeparator.Thickness;
                        }
                        else
                        {
                            functionReturnValue = baseValue;
                        }

                        break;
                    }

                case Orientation.Vertical:
                    {
                        // Mirror of the horizontal width case: a vertical separator with a
                        // reference control 40 tall and no Height set is coerced to 40.
                        if ((object)dropSeparator._ReferenceControl != null && double.IsNaN(h))
                        {
                            functionReturnValue = dropSeparator._ReferenceControl.ActualHeight;
                        }
                        else
                        {
                            functionReturnValue = baseValue;
                        }

                        break;
                    }
            }

            return functionReturnValue;
        }

        /// <summary>
        /// Only stores the control; the current Width and Height keep their coerced values until
        /// coercion runs again.
        /// </summary>
        public void SetReferenceControl(Control ctrl)
        {
            _ReferenceControl = ctrl;
        }

        public void ClearReferenceControl()
        {
            _ReferenceControl = null;
        }
    }
}
