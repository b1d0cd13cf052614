using System;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Helper markup for automatically writing CAPITAL CASE test for labels
    /// </summary>
	public class LabelUnitsExtension : MarkupExtension
    {
		private string _Content;
        /// <summary>
        /// Gets / Sets the Label
        /// </summary>
        public string Content
        {
            get { return this._Content; }
            set { this._Content = value; }
        }

        private string _Units;
        /// <summary>
        /// Gets / Sets the Units indicate
        /// </summary>
        public string Units
        {
            get { return this._Units; }
            set { this._Units = value; }
        }

        private LabelStyle _Style;
        /// <summary>
        /// Gets / Sets the Style
        /// </summary>
        public LabelStyle Style
        {
            get { return this._Style; }
            set { this._Style = value; }
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        public LabelUnitsExtension()
            : base()
        {
            this.Content = string.Empty;
            this.Style = LabelStyle.Default;
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        /// <param name="content"></param>
        public LabelUnitsExtension(string content)
            : this()
        {
            this.Content = content;
        }

        /// <summary>
        /// Provides the binding value
        /// </summary>
        /// <param name="serviceProvider"></param>
        /// <returns></returns>
        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            // Null Units leaves Content alone. Units "mm" with Content "Length" gives "Length
            // (mm)", while an empty Units still gives "Length ()".
            string text = this.Units != null ? string.Format("{0} ({1})", this.Content, this.Units) : this.Content;
            switch (this.Style)
            {
                case LabelStyle.Uppercase:
                    // Case conversion uses the current culture. A null Content with null Units
                    // reaches here as null and throws for Uppercase or Lowercase. Default returns
                    // text unchanged.
                    text = text.ToUpper();
                    break;
                case LabelStyle.Lowercase:
                    text = text.ToLower();
                    break;
            }
            return text;
        }
    }
}
