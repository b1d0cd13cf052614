/*
 * Carries an exception raised while validating input, fixed at construction, together with a
 * ThrowException flag that handlers can set.
 */
using System;

namespace ixdeMex.Framework.WPF.Controls;

public class InputValidationErrorEventArgs : EventArgs
{
    private Exception m_exception;
    public InputValidationErrorEventArgs(Exception e)
    {
        Exception = e;
    }

    public Exception Exception
    {
        get
        {
            return m_exception;
        }

        private set
        {
            m_exception = value;
        }
    }

    private bool _throwException;

    /// <summary>
    /// Defaults to false; unlike Exception, this can be changed after construction.
    /// </summary>
    public bool ThrowException
    {
        get
        {
            return _throwException;
        }

        set
        {
            _throwException = value;
        }
    }
}
