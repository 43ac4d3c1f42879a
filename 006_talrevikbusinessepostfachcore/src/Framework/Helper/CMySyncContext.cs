/*
 * Captures a thread id and a synchronization context, so that code on other threads can send or
 * post work back to it and can ask whether such marshalling is needed. The parameterless
 * constructor takes a snapshot of the current thread. The second constructor takes stored values
 * and leaves TheThread null.
 */
#region Using-Direktiven

using System.Threading;
using System.Windows.Forms;
#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
///////////////////////////////////////////////////////////////////////
//
//  Stellvertreter für den SyncContext auf dem aktuellen Faden um 
//  den Versand von Meldungen, die nicht im SyncContext generiert wer-
//  den zu unterstützen.
//
    public class CMySyncContext
    {
#region Constructors
    //
    //  Constructor f. SyncContext.Current
    //
    public  CMySyncContext()
    {
        _theThread      = Thread.CurrentThread;
        _theThreadID    = _theThread.ManagedThreadId;
        _theSyncContext = SynchronizationContext.Current;

        // On a thread without a current context, a new Windows Forms context is created, so Send
        // and Post always have a target.
        if (_theSyncContext == null)
        {
            _theSyncContext = new WindowsFormsSynchronizationContext();
        }
    }

    //
    //  Constructor für Datenbestand.
    //
    public  CMySyncContext(int iThreadID, SynchronizationContext theSyncContext)
    {
        _theThreadID    = iThreadID;
        _theSyncContext = theSyncContext;
    }
#endregion // Constructors

#region Properties

    public          Thread      TheThread
    {
    get { return _theThread; }
    }

    public          int          TheThreadID
    {
    get { return _theThreadID; }
    }

    public          SynchronizationContext      TheSynContext
    {
    get { return _theSyncContext; }
    }

#endregion // Properties

    //
    //  Versende Meldung im SyncContext.
    //
    public      virtual void    Send            (SendOrPostCallback spc, object state)
    {
        // Send blocks until the callback has run in the context; Post queues the callback and
        // returns at once.
        _theSyncContext.Send(spc, state);
    }

    public      virtual void    Post            (SendOrPostCallback spc, object state)
    {
        _theSyncContext.Post(spc, state);
    }

    public      virtual bool    invokeRequired  ()
    {
        // Only managed thread ids are compared: with a null context the result is always false,
        // otherwise it is true on any thread other than the captured one.
        if (_theSyncContext != null)
        {
            if (Thread.CurrentThread.ManagedThreadId != _theThreadID)
                return true;
        }

        return false;
    }
    public      virtual bool    inTheSameContextOrThread()
    {
        return ! invokeRequired();
    }

#region Mitglieder

    protected                   Thread                      _theThread; 
    protected                   int                         _theThreadID;
    protected                   SynchronizationContext      _theSyncContext;
#endregion // Mitglieder
    }
}
