/*
 * Root base class that carries an untyped Tag and raises its own PropertyChanged event with a
 * PropertyChangedInfo describing what changed. Raising can be switched off through
 * AllowRaisePropertyChanged so that subclasses can change properties silently. It derives from
 * MarshalByRefObject, so instances can be used across application domains by reference.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.ComponentModel;

namespace talrevik.central.Core
{
    [Serializable]
    [ComVisible(false)]
    [Obsolete("moved to Selvolio.Central.dll")]
    public abstract class ObjectBase : MarshalByRefObject
    {
        #region Members

        /// <summary>
        /// Excluded from serialization, so a deserialized object has a null Tag.
        /// </summary>
        [NonSerialized()]
        private object _tag = null;
        /// <summary>
        /// Serialized, unlike _tag, so a deserialized object keeps a disabled state.
        /// </summary>
        private bool _allowRaisePropertyChanged = true;

        #endregion

        #region Constructors / Destructors

        protected ObjectBase()
            : base()
        {
        }

        #endregion

        #region Events

        /// <summary>
        /// Uses the nested PropertyChangedEventHandler and this namespace's
        /// PropertyChangedEventArgs, which take precedence over the System.ComponentModel types of
        /// the same names.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        protected void FirePropertyChanged(string propertyName)
        {
            FirePropertyChanged(new PropertyChangedInfo(this, propertyName, null));
        }

        /// <summary>
        /// Wraps an incoming change as the trigger of a new info whose source is this object, so
        /// the chain records how a nested change was passed upward.
        /// </summary>
        protected void FirePropertyChanged(string propertyName, PropertyChangedInfo trigger)
        {
            FirePropertyChanged(new PropertyChangedInfo(this, propertyName, trigger));
        }

        protected void FirePropertyChanged(PropertyChangedInfo trigger)
        {
            if ((PropertyChanged != null) && (_allowRaisePropertyChanged))
            {
                PropertyChangedEventArgs e = new PropertyChangedEventArgs(trigger);

                foreach (PropertyChangedEventHandler handler in PropertyChanged.GetInvocationList())
                {
                    ISynchronizeInvoke invoke = handler.Target as ISynchronizeInvoke;

                    try
                    {
                        if ((invoke != null) && (invoke.InvokeRequired))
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

        public bool AllowRaisePropertyChanged
        {
            get { return _allowRaisePropertyChanged; }
            set { _allowRaisePropertyChanged = value; }
        }
        
        public virtual object Tag
        {
            get { return _tag; }
            set
            {
                // Compares references, so assigning an equal but separately boxed value, such as
                // another boxed 5, still raises "Tag".
                if (_tag != value)
                {
                    _tag = value;
                    FirePropertyChanged("Tag");
                }
            }
        }

        #endregion

        #region Delegates

        public delegate void PropertyChangedEventHandler(object sender, PropertyChangedEventArgs e);

        #endregion
    }
}
