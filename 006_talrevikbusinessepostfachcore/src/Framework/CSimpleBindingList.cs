/*
 * A BindingList that runs its add, remove, clear and item-changed notifications on an application
 * sync context whenever the caller is on another thread. Add, Remove and Clear use a blocking
 * Send, so the list is updated before the call returns. itemChanged uses a non-blocking Post.
 * Exceptions are swallowed throughout, so failures are silent. A lock object is exposed for
 * callers, but the list itself never takes it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.Framework
{
  public class CSimpleBindingList<TClass> : BindingList<TClass> where TClass : class
  {
    CMySyncContext _theAppSyncContext;
    object _theLockObject = new object();

    public CSimpleBindingList(CMySyncContext appSyncContext)
    {
      _theAppSyncContext = appSyncContext;
    }

    public object TheLockObject
    {
      get { return _theLockObject; }
    }

    /// <summary>
    /// Raises a PropertyDescriptorChanged list change for the given index. Nothing is raised when
    /// list events are switched off or the index is negative, so an item that IndexOf did not find
    /// (-1) is ignored.
    /// </summary>
    public void itemChanged(int idx)
    {
      if (!RaiseListChangedEvents)
      {
        return;
      }

      if (idx < 0)
      {
        return;
      }

      try
      {
        if (_theAppSyncContext.invokeRequired())
        {
          // Post is asynchronous, so the index travels as state and the event may fire after the
          // list has changed further.
          _theAppSyncContext.Post(state =>
          {
            var changedEventArg = new ListChangedEventArgs(ListChangedType.PropertyDescriptorChanged, (int)state);
            try
            {
              this.OnListChanged(changedEventArg);
            }
            catch { }
          }, idx);
        }
        else
        {
          ListChangedEventArgs changedEventArg = new ListChangedEventArgs(ListChangedType.PropertyDescriptorChanged, idx);
          this.OnListChanged(changedEventArg);

        }
      }
      catch { }
    }

    /// <summary>
    /// Resolves the item through IndexOf; an absent item yields -1, which the index overload drops.
    /// </summary>
    public void itemChanged(TClass item)
    {
      try
      {
        itemChanged(this.IndexOf(item));
      }
      catch { }
    }

    public new void Add(TClass item)
    {
      try
      {
        if (_theAppSyncContext.invokeRequired())
        {
          _theAppSyncContext.Send(it => {
            try { base.Add(it as TClass); }
            catch { }
          }, item);
        }
        else
        {
          base.Add(item);
        }
      }
      catch { }
    }

    /// <summary>
    /// Removes through Items and raises ItemDeleted itself. The index has to be read before
    /// removal, because afterwards IndexOf can no longer find the item.
    /// </summary>
    public new void Remove(TClass item)
    {
      try
      {
        if (_theAppSyncContext.invokeRequired())
        {
          _theAppSyncContext.Send(state => {
            try
            {
              var idx = this.IndexOf(state as TClass);
              this.Items.Remove(state as TClass);
              this.fireOnListChanged(idx, ListChangedType.ItemDeleted);
            }
            catch { }
          }, item);
        }
        else
        {
          var idx = this.IndexOf(item);
          this.Items.Remove(item);
          this.fireOnListChanged(idx, ListChangedType.ItemDeleted);
        }
      }
      catch { }
    }

    public new void Clear()
    {
      ClearItems();
    }
    protected override void ClearItems()
    {
      try
      {
        // An empty list is skipped, so no Reset notification is raised for a list that is already
        // empty.
        if (this.Count > 0)
        {
          if (_theAppSyncContext.invokeRequired())
          {
            _theAppSyncContext.Send(state => {
              try
              {
                base.ClearItems();
              }
              catch { }
            }, null);
          }
          else
          {
            base.ClearItems();
          }
        }
      }
      catch { }
    }

    /// <summary>
    /// Raises the event on the calling thread without marshalling; Remove calls it from within its
    /// own context-thread branch.
    /// </summary>
    protected void fireOnListChanged(int idx, ListChangedType lct)
    {
      try
      {
        var changedEventArg = new ListChangedEventArgs(lct, idx);
        this.OnListChanged(changedEventArg);
      }
      catch { }
    }

    protected void fireOnListChanged(TClass item, ListChangedType lct)
    {
      try
      {
        var idx = IndexOf(item);
        var changedEventArg = new ListChangedEventArgs(lct, idx);
        this.OnListChanged(changedEventArg);
      }
      catch { }
    }
  } //CSimpleBindingList
}
