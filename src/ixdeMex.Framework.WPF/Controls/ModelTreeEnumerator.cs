/*
 * Enumerates a single content object. It starts before the item, yields the content once at index
 * 0, and then ends. Subclasses report through IsUnchanged whether their source has changed, and
 * moving onto the item or resetting throws when it has.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Runtime.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
  public abstract class ModelTreeEnumerator : IEnumerator
  {
    private int _index;
    private object _content;

    object IEnumerator.Current => this.Current;

    protected object Content => this._content;

    protected int Index
    {
      get => this._index;
      set => this._index = value;
    }

    /// <summary>
    /// Valid only while positioned on the single item. Reading it before the first MoveNext or
    /// after the end throws.
    /// </summary>
    protected virtual object Current
    {
      get
      {
        if (this._index == 0)
          return this._content;
        throw new InvalidOperationException("Enumerator Invalid Operation");
      }
    }

    internal ModelTreeEnumerator(object content)
    {
      this._index = -1;
      this._content = RuntimeHelpers.GetObjectValue(content);
    }

    bool IEnumerator.MoveNext() => this.MoveNext();

    void IEnumerator.Reset() => this.Reset();

    /// <summary>
    /// Moves from -1 to 0 and returns true after the version check. The next call moves to 1 and
    /// returns false, and any later call returns false without changing the index.
    /// </summary>
    protected virtual bool MoveNext()
    {
      if (this._index >= 1)
        return false;
      int index = this._index;
      this._index = checked (index + 1);
      if (this._index != 0)
        return false;
      this.VerifyUnchanged();
      return true;
    }

    protected virtual void Reset()
    {
      this.VerifyUnchanged();
      this._index = -1;
    }

    protected abstract bool IsUnchanged { get; }

    protected void VerifyUnchanged()
    {
      if (!this.IsUnchanged)
        throw new InvalidOperationException("Enumerator Version Changed");
    }
  }
}
