/*
 * Runs every target of a multicast delegate, one after another, with one shared argument array,
 * either on the calling thread (startForeground) or on a thread-pool thread through the delegate's
 * BeginInvoke (startBackground). The constructors snapshot the invocation list and arguments.
 * postCallback invokes each target by reflection and swallows each target's exception so the
 * remaining targets still run. postCallback then calls an optional completion callback with the
 * stored caller instance. Only the private start overloads set that callback; the public
 * constructors leave it null.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Globalization;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  public class CAsyncCall<TCallerClass> where TCallerClass: class
  {

    /// <summary>
    /// Signature shared by postCallback, which is queued through BeginInvoke, and by the completion
    /// callback, which receives TheCallerInstance.
    /// </summary>
    public delegate void TAsyncCallback(TCallerClass classInst);
    
    /// <summary>
    /// Stores the same state as the other constructor; completion callback and caller instance stay
    /// null, so postCallback ends without a completion call.
    /// </summary>
    public CAsyncCall(bool bForeground, Delegate theDelegate, params object[] paramArr)
    {
      TheMultiCastDelegate = theDelegate;
      // postCallback iterates this copied array, not TheMultiCastDelegate itself.
      copyInvocationList(theDelegate);
      TheParamArray = paramArr;
      // A null argument list becomes an empty array, so each target is invoked with zero
      // arguments; a target that needs parameters then throws inside postCallback and is skipped.
      if (paramArr == null)
        TheParamArray = new object[0];
      TheTAsyncCallback = null;
      TheCallerInstance = null;
    }

    public CAsyncCall(Delegate theDelegate, params object[] paramArr)
    {
      TheMultiCastDelegate = theDelegate;
      copyInvocationList(theDelegate);
      TheParamArray = paramArr;
      if (paramArr == null)
        TheParamArray = new object[0];
      TheTAsyncCallback = null;
      TheCallerInstance = null;
    }

    /// <summary>
    /// The finalizer only drops the reference to the copied target array.
    /// </summary>
    ~CAsyncCall()
    {
      // dispose the delegate invocation list
      TheInvocationList = null;
    }

    public void startForeground()
    {
      if (null == TheMultiCastDelegate)
        return;
      // Synchronous: returns only after every target has run.
      postCallback(null);
    }

    public void startBackground()
    {
      if (null == TheMultiCastDelegate)
        return;
      ThePostCallback = new TAsyncCallback(postCallback);
      // No AsyncCallback is given and EndInvoke is never called, so the caller gets no notice when
      // the targets finish; _ao only travels along as the state object.
      ThePostCallback.BeginInvoke(this as TCallerClass, null, _ao);
    }

    private void startForeground(TAsyncCallback completeCallback, TCallerClass classInst, AsyncCallback asyncCallback, Delegate theDelegate, params object[] paramArr)
    {
      if (theDelegate == null) return;
      TheMultiCastDelegate = theDelegate;
      if (theDelegate != null)
        TheInvocationList = theDelegate.GetInvocationList();
      TheParamArray = paramArr;
      if (paramArr == null)
        TheParamArray = new object[0];
      TheTAsyncCallback = completeCallback;
      TheCallerInstance = classInst;
      postCallback(null);
    }

    private void start(TAsyncCallback completeCallback, TCallerClass classInst, AsyncCallback asyncCallback, Delegate theDelegate, params object[] paramArr)
    {
      if (theDelegate == null) return; // shut up, if there is nothing
      TheMultiCastDelegate = theDelegate;
      if (theDelegate != null)
        TheInvocationList = theDelegate.GetInvocationList();
      TheParamArray = paramArr;
      if (paramArr == null)
        TheParamArray = new object[0];
      TheTAsyncCallback = completeCallback;
      TheCallerInstance = classInst;
      ThePostCallback = new TAsyncCallback(postCallback);

      // The runtime calls asyncCallback once postCallback has returned on the pool thread.
      ThePostCallback.BeginInvoke(null, asyncCallback, _ao);
    }

    private void copyInvocationList(Delegate theDelegate)
    {
      if (theDelegate != null)
      {
        Delegate[] invocationList = theDelegate.GetInvocationList();
        if (invocationList != null)
        {
          int len = theDelegate.GetInvocationList().Length;
          TheInvocationList = new Delegate[len];
          for (int i = 0; i < len; i++) TheInvocationList[i] = invocationList[i];
        }
      }
    }

    private TAsyncCallback ThePostCallback { get; set; }

    private void postCallback(TCallerClass nothing)
    {
      try
      {
        if (TheInvocationList != null)
        {
          foreach (Delegate del in TheInvocationList)
          {
            try
            {
              // Each target receives the same TheParamArray instance; for a static method
              // del.Target is null.
              del.Method.Invoke(del.Target,
                  BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public
                   | BindingFlags.NonPublic | BindingFlags.InvokeMethod
                   | BindingFlags.SetField | BindingFlags.SetProperty
                   | BindingFlags.OptionalParamBinding,
                   null, TheParamArray, CultureInfo.CurrentCulture);
            }
            catch (Exception)
            {
              // do not jump out, since the context my be gone
            }
          }
        }
        // now call the TAsyncCallback in the right context
      }
      catch (Exception)
      {
      }
      finally
      {
        // Inside finally, the completion callback runs even if enumerating the list threw.
        if (TheTAsyncCallback != null)
        {
          TheTAsyncCallback(TheCallerInstance);
        }
      }
    }

    private TAsyncCallback TheTAsyncCallback { get; set; }
    private TCallerClass TheCallerInstance { get; set; }

    private Delegate TheMultiCastDelegate { get; set; }
    private Delegate[] TheInvocationList { get; set; }
    private object[] TheParamArray { get; set; }

    private AsyncOperation _ao = AsyncOperationManager.CreateOperation(null);
  }
}
