using System.Reflection;
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{


    /// <summary>
    /// This key is specifically designed to be used in generic.xaml for WPF provided ResourceKeys
    /// </summary>
    /// <remarks>Microsofts Binary generic.xaml references such resources directly as ComponentResourceKey, what makes it impossible for users to provide their own resources for such keys. Derived from ResourceKey it is useable everywhere
    /// </remarks>
    internal class FrameworkResourceKey : ResourceKey
    {
        private FrameworkResourceKeyID _ID;

        public FrameworkResourceKey(FrameworkResourceKeyID id)
        {
            _ID = id;
        }

        public FrameworkResourceKeyID ID
        {
            get
            {
                return _ID;
            }
        }

        /// <summary>
        /// The assembly is always this library's, whatever the ID is.
        /// </summary>
        public override Assembly Assembly
        {
            get
            {
                return typeof(FrameworkResourceKey).Assembly;
            }
        }

        /// <summary>
        /// Two keys are equal only when both are FrameworkResourceKey with the same ID. Keys of any
        /// other type never match, even with the same ID.
        /// </summary>
        public override bool Equals(object obj)
        {
            var key = obj as FrameworkResourceKey;
            if (key != null)
            {
                return key.ID == ID;
            }

            return false;
        }

        public override int GetHashCode()
        {
            // Equal IDs always give equal hashes, which keeps lookups consistent with Equals.
            return (int)ID;
        }
    }
}
