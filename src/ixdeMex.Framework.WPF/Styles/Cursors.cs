using System;
using System.Windows;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Styles
{
    public class Cursors
    {
        /// <summary>
        /// These fields hold each cursor after its first load, so each resource is read at most
        /// once per process unless loading fails.
        /// </summary>
        private static Cursor _OpenHand;
        private static Cursor _ClosedHand;
        private static Cursor _HSplit;
        private static Cursor _VSplit;
        private static Cursor _Cross;

        /// <summary>
        /// A cursor of an open hand.
        /// </summary>
        public static Cursor OpenHand
        {
            get { return GetCursor(ref _OpenHand, "openhand"); }
        }

        /// <summary>
        /// A cursor of a closed hand.
        /// </summary>
        public static Cursor ClosedHand
        {
            get { return GetCursor(ref _ClosedHand, "closedhand"); }
        }

        /// <summary>
        /// A horizontal split cursor.
        /// </summary>
        public static Cursor HSplit
        {
            get { return GetCursor(ref _HSplit, "hsplit"); }
        }

        /// <summary>
        /// A vertical split cursor.
        /// </summary>
        public static Cursor VSplit
        {
            get { return GetCursor(ref _VSplit, "vsplit"); }
        }

        /// <summary>
        /// A cross cursor.
        /// </summary>
        public static Cursor Cross
        {
            get { return GetCursor(ref _Cross, "cross"); }
        }

        /// <summary>
        /// Gets the cursor.
        /// </summary>
        /// <param name="cursor">The cursor to get.</param>
        /// <param name="name">The cursor name.</param>
        /// <returns></returns>
        private static Cursor GetCursor(ref Cursor cursor, String name)
        {
            // A cursor is built only when its field is still null. There is no lock, so two
            // threads reading at the same time can each load the file, and the later result
            // replaces the earlier one. If the resource is missing, the exception reaches the
            // caller and the field stays null.
            if (cursor == null)
                using (var stream = Application.GetResourceStream(new Uri($"pack://application:,,,/ixdeMex.Framework.WPF;component/Styles/Cursors/{name}.cur", UriKind.RelativeOrAbsolute)).Stream)
                    cursor = new Cursor(stream, true);
            // Passing true to the Cursor constructor asks WPF to scale the cursor to the current
            // screen resolution.
            return cursor;
        }
    }
}
