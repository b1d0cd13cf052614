using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Provides a binding wrapper for a DataGridColumn
    /// </summary>
    public class DataGridBindingExtension : MarkupExtension
    {
        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        public DataGridBindingExtension() : base()
        {
            // EMPTY
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        /// <param name="path"></param>
        public DataGridBindingExtension(string path) : this()
        {
            this.Path = path;
        }

        private string _Path;
        /// <summary>
        /// Gets / Sets the binding path
        /// </summary>
        public string Path
        {
            get { return this._Path; }
            set { this._Path = value; }
        }

        private IValueConverter _Converter;
        /// <summary>
        /// Gets / Sets the Converter
        /// </summary>
        public IValueConverter Converter
        {
            get { return this._Converter; }
            set { this._Converter = value; }
        }

        private object _ConverterParameter;
        /// <summary>
        /// Gets / Sets the ConverterParameter
        /// </summary>
        public object ConverterParameter
        {
            get { return this._ConverterParameter; }
            set { this._ConverterParameter = value; }
        }

        /// <summary>
        /// Creates the binding
        /// </summary>
        /// <param name="serviceProvider"></param>
        /// <returns></returns>
        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            // The binding is made only when the target is a DataGridColumn. The column object
            // itself becomes the binding source.
            var target = MarkupExtensionExtensions.GetService<IProvideValueTarget>(serviceProvider)?.TargetObject as DataGridColumn;
            if (target == null)
            {
                // For any other target, or no target service at all, the extension object itself
                // is returned instead of a binding.
                return this;
            }
            else
            {
                // Path "Name" gives "DataContext.Name". An empty or null Path binds to
                // "DataContext" itself.
                var path = !string.IsNullOrEmpty(this.Path) ? string.Format("DataContext.{0}", this.Path) : "DataContext";

                var binding = new Binding(path);
                binding.Source = target;
                binding.Converter = this.Converter;
                binding.ConverterParameter = this.ConverterParameter;

                // Returns what Binding.ProvideValue gives for the same target, so the column
                // property is bound as if the Binding were written directly in XAML.
                return binding.ProvideValue(serviceProvider);
            }
        }
    }
}
