/*
 * Describes a read-only property whose value is the object itself. The type passed in serves as
 * both the component type and the property type. Setting and resetting do nothing, resetting is
 * never offered, and the value always reports that it should be serialized.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace ixdeMex.Framework.WPF.Data
{
    [SuppressMessage("Microsoft.Globalization", "CA1302:DoNotHardcodeLocaleSpecificStrings")]
    public class ValuePropertyDescriptor : PropertyDescriptor
    {
        private readonly Type _Type;

        #region Ctor

        public ValuePropertyDescriptor(String name, Type type)
            : base(name, null)
        {
            _Type = type;
        }

        #endregion

        #region Methods

        public override Type ComponentType => this._Type;

        public override Type PropertyType => this._Type;

        public override bool IsReadOnly => true;

        /// <summary>
        /// The component is returned unchanged, so the described value is whatever object the
        /// caller passes in, null included.
        /// </summary>
        public override object GetValue(object component)
        {
            return component;
        }

        public override void SetValue(object component, object value)
        {
            // do nothing
        }

        public override bool CanResetValue(object component)
        {
            return false;
        }

        public override void ResetValue(object component)
        {
            // do nothing
        }

        public override bool ShouldSerializeValue(object component)
        {
            return true;
        }

        #endregion
    }
}
