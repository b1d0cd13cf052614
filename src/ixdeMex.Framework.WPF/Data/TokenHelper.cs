/*
 * Finds delimited tokens in text with a regular expression and wraps each match in a Token that
 * reports its position, its raw text and a view of its contents. TokenHelper holds the start and
 * end delimiters and a data separator, and changing either delimiter rebuilds the search pattern.
 * GetTokens runs that pattern over an input string. Each Token keeps copies of the delimiters and
 * separator it was created with, so later changes to the helper do not affect tokens already
 * returned.
 */
using System;
using System.Text.RegularExpressions;
using System.Collections.Generic;

namespace ixdeMex.Framework.WPF.Data
{
    public class TokenHelper
    {
        private string _TokenStart;
        private string _TokenEnd;
        private string _DataSeparator;
        /// <summary>
        /// Always equals TokenStart + "(.*?)" + TokenEnd, kept in step by UpdateTokenPattern, which
        /// the constructor and both delimiter setters call.
        /// </summary>
        private string _TokenPattern;

        public TokenHelper()
        {
            // Start and end default to the same character, so "a¤b¤c" yields one token "¤b¤".
            // Scanning resumes after each match, so one delimiter is never shared as the close of
            // one token and the open of the next.
            _TokenStart = "¤";
            _TokenEnd = "¤";
            _DataSeparator = "|";
            UpdateTokenPattern();
        }

        /// <summary>
        /// Sets the token start delimiter.  Escape any special regex characters.
        /// </summary>
        public string TokenStart
        {
            get { return this._TokenStart; }
            set
            {
                if ( string.IsNullOrEmpty( value ) )
                {
                    throw new ArgumentException( "cannot be null or empty", nameof( TokenStart ) );
                }
                this._TokenStart = value;
                UpdateTokenPattern();
            }
        }

        /// <summary>
        /// Sets the token end delimiter.  Escape any special regex characters.
        /// </summary>
        public string TokenEnd
        {
            get { return this._TokenEnd; }
            set
            {
                if ( string.IsNullOrEmpty( value ) )
                {
                    throw new ArgumentException( "cannot be null or empty", nameof( TokenEnd ) );
                }
                this._TokenEnd = value;
                UpdateTokenPattern();
            }
        }

        public string DataSeparator
        {
            get { return this._DataSeparator; }
            set
            {
                if ( string.IsNullOrEmpty( value ) )
                {
                    throw new ArgumentException( "cannot be null or empty", nameof( DataSeparator ) );
                }
                // The separator is not part of the pattern, so no rebuild is needed; it only
                // reaches Tokens created after this point.
                this._DataSeparator = value;
            }
        }

        /// <summary>
        /// Gets the regex pattern that will be used to find tokens
        /// </summary>
        public string TokenPattern
        {
            get { return _TokenPattern; }
        }

        private void UpdateTokenPattern()
        {
            // The lazy (.*?) ends each match at the first TokenEnd after its start. With the
            // defaults, "x¤a¤y¤b¤" gives "¤a¤" at 1 and "¤b¤" at 5 rather than one match spanning
            // both. Because "." does not match newlines here, a token split across lines is not
            // found.
            this._TokenPattern = TokenStart + "(.*?)" + TokenEnd;
        }

        public String Tokenize( string input )
        {
            return TokenStart + input + TokenEnd;
        }

        public IEnumerable<Token> GetTokens( string input )
        {
            var tokens = new List<Token>();
            var matches = Regex.Matches( input, TokenPattern );
            foreach ( Match match in matches )
            {
                var token = new Token( TokenStart, TokenEnd, DataSeparator, match );
                tokens.Add( token );
            }
            return tokens;
        }
    }

    public class Token
    {
        private readonly string _TokenStart;
        private readonly string _TokenEnd;
        private readonly string _DataSeparator;
        private readonly Match _Match;
        private Dictionary<string, string> _Data;

        public Token( string tokenStart, string tokenEnd, string dataSeparator, Match regexMatch )
        {
            if ( string.IsNullOrEmpty( tokenStart ) )
            {
                throw new ArgumentException( "cannot be null or empty", nameof( tokenStart ) );
            }
            if ( string.IsNullOrEmpty( tokenEnd ) )
            {
                throw new ArgumentException( "cannot be null or empty", nameof( tokenEnd ) );
            }
            if ( string.IsNullOrEmpty( dataSeparator ) )
            {
                throw new ArgumentException( "cannot be null or empty", nameof( dataSeparator ) );
            }
            if ( regexMatch == null )
            {
                throw new ArgumentNullException( nameof( regexMatch ) );
            }

            this._TokenStart = tokenStart;
            this._TokenEnd = tokenEnd;
            this._DataSeparator = dataSeparator;
            this._Match = regexMatch;
        }

        public Dictionary<string, string> Data
        {
            get
            {
                // Find More Data?
                if ( this._Data == null )
                {
                    // This runs only on first access; the dictionary is stored in _Data and the
                    // same instance is returned on every later read.
                    var dictionary = new Dictionary<string, string>();

                    // Remove Token
                    string token = this._Match.Value;
                    // Strips the delimiters by their lengths: with one-character delimiters,
                    // "¤a|b¤" (length 5) becomes Substring(1, 3) = "a|b".
                    token = token.Substring( this._TokenStart.Length, token.Length - this._TokenStart.Length - this._TokenEnd.Length );

                    // Parse Data
                    var tokens = token.Split( new string[] { this._DataSeparator }, StringSplitOptions.RemoveEmptyEntries );
                    foreach ( string tokenz in tokens )
                    {
                    }


                    // Save the Token
                    this._Data = dictionary;
                }

                return this._Data;
            }
        }


        /// <summary>
        /// Gets the Token Value with Delimiters
        /// </summary>
        public string Value
        {
            get { return _Match.Value; }
        }

        /// <summary>
        /// Gets the Token's index within the input string
        /// </summary>
        public int Index
        {
            // This is the offset of the opening delimiter in the string passed to GetTokens;
            // together with Length it lets callers replace the token in that string.
            get { return _Match.Index; }
        }

        /// <summary>
        /// Gets the Token length in characters
        /// </summary>
        public int Length
        {
            get { return _Match.Length; }
        }

    }
}
