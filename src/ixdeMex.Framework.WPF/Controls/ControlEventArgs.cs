using System;
using System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// EventArgs that transports a control
    /// </summary>
    /// <remarks></remarks>
    public class ControlEventArgs : EventArgs
    {
        //==================================== FIELDS


        private Control _Control;


        //==================================== PROPERTIES


        public Control Control
        {
            // Set once by the constructor and read-only afterwards. The constructor does not check
            // for null, so null is passed through.
            get
            {
                return _Control;
            }
        }


        //==================================== CONSTRUCTORS


        /// <summary>
        /// Creates a new <see cref="ControlEventArgs"/> with the provided control
        /// </summary>
        /// <param name="control"></param>
        /// <remarks></remarks>
        public ControlEventArgs(Control control) : base()
        {
            _Control = control;
        }
    }
}
