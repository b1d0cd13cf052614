/*
 * Pairs the InlineUIContainer that places a token in text with the TokenFieldItem shown inside it,
 * so a caller holding this can reach both. The constructor rejects null for either, and the class
 * never reassigns them, so both properties always return non-null.
 */
using System;
using System.Windows.Documents;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TokenItemContainer
    {
        private InlineUIContainer _Container;
        private TokenFieldItem _Token;

        public TokenItemContainer(InlineUIContainer container, TokenFieldItem token)
        {
            if (container is null)
            {
                throw new ArgumentNullException("container");
            }
            if (token is null)
            {
                throw new ArgumentNullException("token");
            }
            _Container = container;
            _Token = token;
        }

        public InlineUIContainer Container
        {
            get
            {
                return _Container;
            }
        }

        public TokenFieldItem Token
        {
            get
            {
                return _Token;
            }
        }
    }
}
