/*
 * Base for objects that notify listeners when they are disposed and that do their disposal work
 * only once. Dispose, called directly or from the finalizer, runs the subclass's OnDispose, then
 * raises Disposed, then clears the inherited Tag without a PropertyChanged notification, and only
 * then marks the object disposed. Subclasses call VerifyNotDisposed to guard members after that
 * point.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace talrevik.central.Core
{
    [Serializable]
    [ComVisible(false)]
    [Obsolete("moved to Selvolio.Central.dll")]
    public abstract class DisposableObjectBase : ObjectBase, IDisposable
    {
        #region Members

        /// <summary>
        /// Not serialized, so a deserialized instance starts out as not disposed.
        /// </summary>
        [NonSerialized()]
        private bool _isDisposed = false;

        #endregion

        #region Abstract Functions

        protected abstract void OnDispose();

        #endregion

        #region Constructors / Destructors

        protected DisposableObjectBase()
            : base()
        {
        }

        ~DisposableObjectBase()
        {
            Dispose(false);
        }

        #endregion

        #region Events

        public event DisposedEventHandler Disposed;

        /// <summary>
        /// Each handler runs through its target's Invoke when that target is an ISynchronizeInvoke
        /// that needs marshalling, and on the caller's thread otherwise. An exception in one
        /// handler is swallowed so later handlers still run.
        /// </summary>
        protected void FireDisposed()
        {
            if (Disposed != null)
            {
                DisposedEventArgs e = new DisposedEventArgs();

                foreach (DisposedEventHandler handler in Disposed.GetInvocationList())
                {
                    ISynchronizeInvoke invoke = handler.Target as ISynchronizeInvoke;

                    try
                    {
                        if (invoke != null && invoke.InvokeRequired)
                            invoke.Invoke(handler, new object[] { this, e });
                        else
                            handler(this, e);
                    }
                    catch // Continue to the next target in the invocation list.
                    {
                    }
                }
            }
        }

        #endregion

        #region Properties / Indexers / Operators

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsDisposed
        {
            get { return _isDisposed; }
        }

        #endregion

        #region Functions

        public virtual void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The disposing flag is not read, so a finalizer call does the same steps. Because
        /// _isDisposed is set last, OnDispose and Disposed handlers still see IsDisposed as false
        /// and may use members guarded by VerifyNotDisposed. AllowRaisePropertyChanged is set back
        /// to true afterwards, whatever its earlier value.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!_isDisposed)
            {
                OnDispose();

                FireDisposed();

                AllowRaisePropertyChanged = false;
                base.Tag = null;
                AllowRaisePropertyChanged = true;

                _isDisposed = true;
            }
        }

        protected virtual void VerifyNotDisposed()
        {
            if (_isDisposed)
                throw new ObjectDisposedException(GetType().ToString());
        }

        #endregion

        #region Delegates

        public delegate void DisposedEventHandler(object sender, DisposedEventArgs e);

        #endregion
    }
}
