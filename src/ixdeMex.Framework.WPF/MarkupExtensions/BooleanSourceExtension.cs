using System;
using System.Linq;
using ixdeMex.Framework.Core.Collections;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Helper class for providing an ItemsSource for a boolean
    /// </summary>
    public class BooleanSourceExtension : MarkupExtension
    {
        private string _TrueValue;
        /// <summary>
        /// Gets / Sets the TrueValue
        /// </summary>
        public string TrueValue
        {
            get { return this._TrueValue; }
            set { this._TrueValue = value; }
        }

        private string _FalseValue;
        /// <summary>
        /// Gets / Sets the FalseValue
        /// </summary>
        public string FalseValue
        {
            get { return this._FalseValue; }
            set { this._FalseValue = value; }
        }

        private bool _TrueFirst;
        /// <summary>
        /// Gets / Sets a value determining if the True value appears first
        /// </summary>
        public bool TrueFirst
        {
            get { return this._TrueFirst; }
            set { this._TrueFirst = value; }
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        public BooleanSourceExtension()
        {
            this.TrueValue = "True";
            this.FalseValue = "False";
        }

        /// <summary>
        /// Returns the values to provide
        /// </summary>
        /// <param name="serviceProvider"></param>
        /// <returns></returns>
        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            // False comes first by default. The third argument is passed as null for both items,
            // and the default texts "True" and "False" are fixed English strings.
            var values = new OptionItem<bool>[]
            {
                new OptionItem<bool>(this.FalseValue, false, (string)null),
                new OptionItem<bool>(this.TrueValue, true, (string)null)
            };

            // Reverse returns a lazy sequence, not an array, so the returned type differs with
            // TrueFirst.
            if (this.TrueFirst)
                return values.Reverse();
            else
                return values;
        }
    }
}
