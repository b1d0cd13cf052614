/*
 * A non-generic enumerator over nothing, shared through a lazily created Instance. MoveNext always
 * returns false, Reset does nothing, and reading Current throws InvalidOperationException, so
 * callers can return an empty enumeration without a new object each time.
 */
using System.Collections;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    internal class EmptyEnumerator : IEnumerator
    {
        private static IEnumerator _instance;

        public static IEnumerator Instance
        {
            get
            {
                if (_instance is null)
                    _instance = new EmptyEnumerator();

                return _instance;
            }
        }

        public object Current
        {
            get
            {
                throw new System.InvalidOperationException();
            }
        }

        private EmptyEnumerator()
        {
        }

        public void Reset()
        {
        }

        public bool MoveNext()
        {
            return default;
        }
    }
}
