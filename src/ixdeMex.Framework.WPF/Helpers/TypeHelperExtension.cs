using System;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Helpers
{
    /// <summary>
    /// Provides utility methods for Type
    /// </summary>
    [StandardModule]
    public sealed class TypeHelperExtension
    {
        /// <summary>
        /// Determines if a Type derives from a raw generic class
        /// </summary>
        /// <param name="toCheck"></param>
        /// <param name="generic"></param>
        /// <returns></returns>
        public static bool IsSubclassOfRawGeneric(Type toCheck, Type generic)
        {
            // Walks the base class chain only; implemented interfaces are never checked. The loop
            // also ends on null, which is what an interface's BaseType returns.
            while((toCheck != null) && (toCheck != typeof(object)))
            {
                // Closed types are compared by their definition, e.g. List<int> becomes List<>. So
                // generic must be an open definition to match.
                Type cur = ((toCheck.IsGenericType) && (!toCheck.IsGenericTypeDefinition)) ? toCheck.GetGenericTypeDefinition() : toCheck;
                if(generic == cur)
                {
                    return true;
                }
                toCheck = toCheck.BaseType;
            }
            return false;
        }
    }
}
