/*
 * Event data for reordering a control: besides the control itself it carries a Cancel flag and two
 * indicator controls, all plain read-write fields that handlers can set, with no change
 * notification.
 */
using System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Describes a reorder-related event
    /// </summary>
    /// <remarks></remarks>
    public class ControlReorderingEventArgs : ControlEventArgs
    {
        //==================================== FIELDS


        private bool _Cancel;
        /// <summary>
        /// Both indicators start null until something assigns them; the constructor sets only the
        /// base control.
        /// </summary>
        private Control _DropLocationIndicator;
        private Control _DragIndicator;


        //==================================== PROPERTIES


        public bool Cancel
        {
            get
            {
                return _Cancel;
            }
            // Setting Cancel only stores the flag; nothing in this class acts on it.
            set
            {
                _Cancel = value;
            }
        }

        public Control DropLocationIndicator
        {
            get
            {
                return _DropLocationIndicator;
            }
            set
            {
                _DropLocationIndicator = value;
            }
        }

        public Control DragIndicator
        {
            get
            {
                return _DragIndicator;
            }
            set
            {
                _DragIndicator = value;
            }
        }


        //==================================== CONSTRUCTORS


        public ControlReorderingEventArgs(Control control) : base(control)
        {
        }
    }
}
