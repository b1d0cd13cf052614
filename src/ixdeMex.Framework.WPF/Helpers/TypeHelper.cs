using System;
using System.Collections.Generic;

namespace ixdeMex.Framework.WPF.Helpers
{
    /// <summary>
    /// Type look-ups for item sources.
    /// </summary>
    public static class TypeHelper
    {
        /// <summary>
        /// The element type of an array or of a type that implements IEnumerable(Of T), or null.
        /// </summary>
        public static Type GetElementType(Type sequenceType)
        {
            if (sequenceType.IsArray)
                return sequenceType.GetElementType();
            return ixdeMex.Framework.Core.Utilities.TypeHelperExtension.GetGenericParameterType(sequenceType, typeof(IEnumerable<>));
        }
    }
}
