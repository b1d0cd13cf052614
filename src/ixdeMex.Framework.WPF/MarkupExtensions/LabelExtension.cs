using System;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Helper markup for automatically writing CAPITAL CASE test for labels and headers
    /// </summary>
    public class LabelExtension : MarkupExtension
    {
        private string _Prefix;
        /// <summary>
        /// Gets / Sets the prefix for adding pre-text for a control label
        /// </summary>
        public string Prefix
        {
            get { return this._Prefix; }
            set { this._Prefix = value; }
        }

        private string _Suffix;
        /// <summary>
        /// Gets / Sets the suffix for adding post-text for a control label
        /// </summary>
        public string Suffix
        {
            get { return this._Suffix; }
            set { this._Suffix = value; }
        }

        private string _Content;
        /// <summary>
        /// Gets / Sets the Label
        /// </summary>
        public string Content
        {
            get { return this._Content; }
            set { this._Content = value; }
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
        public LabelExtension() : base()
        {
            this.Prefix = string.Empty;
            this.Suffix = string.Empty;
            this.Content = string.Empty;
            this.Style = LabelStyle.Default;
        }

        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        /// <param name="content"></param>
        public LabelExtension(string content)
            : this()
        {
            this.Content = content;
        }

        /// <summary>
        /// Provides the binding text
        /// </summary>
        /// <param name="serviceProvider"></param>
        /// <returns></returns>
        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            // Parts are joined with single spaces and trimmed, so empty parts leave no outer
            // spaces. Prefix "", Content "Name", Suffix ":" gives "Name :". An empty Content
            // between two parts leaves two inner spaces, e.g. "Total  kg". Null parts format as
            // empty text.
            var text = string.Format("{0} {1} {2}", this.Prefix, this.Content, this.Suffix).Trim();
            // Case conversion uses the current culture. Default keeps the text as built.
            switch (this.Style)
            {
                case LabelStyle.Uppercase:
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
