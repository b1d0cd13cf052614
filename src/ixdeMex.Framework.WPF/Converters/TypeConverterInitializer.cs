using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Initializer class used to register type converters at design time.
    /// </summary>
    public sealed class TypeConverterInitializer
    {
        /// <summary>
        /// Registrations dictionary.
        /// </summary>
        private static Dictionary<Type, List<Type>> _Registrations = new Dictionary<Type, List<Type>>();

        /// <summary>
        /// Default constructor.
        /// </summary>
        public TypeConverterInitializer() : base()
        {
        }

        /// <summary>
        /// Registers a converter to a specific type.
        /// </summary>
        public static void Register<TType, TConverter>() where TConverter : TypeConverter
        {
            Register(typeof(TType), typeof(TConverter));
        }

        /// <summary>
        /// Register the converter and type.
        /// </summary>
        public static void Register(Type targetType, Type converterType)
        {
            // Each target type keeps a list of converter types, so registering the same pair twice
            // adds only one attribute.
            List<Type> converters = null;
            if (!_Registrations.TryGetValue(targetType, out converters))
            {
                converters = new List<Type>();
                _Registrations[targetType] = converters;
            }
            if (!converters.Contains(converterType))
            {
                converters.Add(converterType);
                // TypeDescriptor.AddAttributes applies to the type for the whole process. Each
                // registration adds another TypeConverterAttribute on top of the earlier ones.
                TypeDescriptor.AddAttributes(targetType, new TypeConverterAttribute(converterType));
            }
        }
    }
}
