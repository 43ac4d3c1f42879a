/*
 * Keeps values in the inherited Dictionary under TKey1 and holds two side maps, key1→key2 and
 * key2→key1, so every value can be reached by either key. Only the three-argument Add fills all
 * three maps together; an entry added through the inherited two-argument Add has no second key,
 * and lookups by key2 do not find it. Both Remove overloads take an entry out of all three maps.
 */
using System.Collections.Generic;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  public class CDoubleKeyMap<TKey1, TKey2, TValue>: Dictionary<TKey1, TValue>
  {
    public CDoubleKeyMap()
      :base()
    {
      _dicKeyMap12 = new Dictionary<TKey1, TKey2>();
      _dicKeyMap21 = new Dictionary<TKey2, TKey1>();
    }

    public object TheLockObject
    {
      get { return _theLockObject; }
    }

    /// <summary>
    /// Throws KeyNotFoundException when key2 was never added.
    /// </summary>
    public TValue this[TKey2 key2]
    {
      get
      {
        TKey1 key1 = _dicKeyMap21[key2];
        return (base[key1]);
      }
    }

    public TKey1 getKey1(TKey2 key2)
    {
      TKey1 key1 = _dicKeyMap21[key2];
      return key1;
    }

    public TKey2 getKey2(TKey1 key1)
    {
      TKey2 key2 = _dicKeyMap12[key1];
      return key2;
    }

    public TValue getValueOfKey1(TKey1 key1)
    {
      return base[key1];
    }

    public TValue getValueOfKey2(TKey2 key2)
    {
      TKey1 key1 = getKey1(key2);
      return base[key1];
    }

    public void Add(TKey1 key1, TKey2 key2, TValue value)
    {
      // base.Add runs first, so a duplicate key1 throws ArgumentException before either side map
      // changes.
      base.Add(key1, value);
      _dicKeyMap12.Add(key1, key2);
      _dicKeyMap21.Add(key2, key1);
    }

    public bool ContainsKey2(TKey2 key2)
    {
      return _dicKeyMap21.ContainsKey(key2);
    }

    /// <summary>
    /// An unknown key1 does nothing; no exception is thrown.
    /// </summary>
    public void Remove(TKey1 key1)
    {
      if (_dicKeyMap12.ContainsKey(key1))
      {
        TKey2 key2 = _dicKeyMap12[key1];
        _dicKeyMap12.Remove(key1);
        _dicKeyMap21.Remove(key2);
      }
      if (base.ContainsKey(key1))
        base.Remove(key1);
    }

    public void Remove(TKey2 key2)
    {
      if (_dicKeyMap21.ContainsKey(key2))
      {
        TKey1 key1 = _dicKeyMap21[key2];
        _dicKeyMap12.Remove(key1);
        _dicKeyMap21.Remove(key2);
        if (base.ContainsKey(key1)) base.Remove(key1);
      }

    }

    /// <summary>
    /// Declared with new, so a call through a Dictionary&lt;TKey1,TValue&gt; reference clears only
    /// the base map and leaves the side maps filled.
    /// </summary>
    public new void Clear()
    {
      base.Clear();
      _dicKeyMap12.Clear();
      _dicKeyMap21.Clear();
    }


    private Dictionary<TKey1, TKey2> _dicKeyMap12;
    private Dictionary<TKey2, TKey1> _dicKeyMap21;

    /// <summary>
    /// Handed out to callers for their own locking; no method of this class locks it.
    /// </summary>
    private object _theLockObject = new object();
  }
}
