/*
 * Disposable base object identified by a key of type T. It raises PropertyChanged for "Key" when
 * the key changes. When serialized through ISerializable it stores only the key, under the name
 * "__KEY", which the serialization constructor and GetObjectData must both use.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Runtime.Serialization;
using System.Security;

namespace talrevik.central.Core
{
    [Serializable]
    [ComVisible(false)]
    [Obsolete("moved to Selvolio.Central.dll")]
    public class KeyedObjectBase<T> : DisposableObjectBase, IKeyedObject<T>, ISerializable
    {
        #region Members

        protected T _key;

        #endregion

        #region Constructors / Destructors

        protected KeyedObjectBase()
            : this(default(T))
        {
        }

        protected KeyedObjectBase(T key)
        {
            _key = key;
        }

		protected KeyedObjectBase(SerializationInfo info, StreamingContext context)
		{
            _key = (T)info.GetValue("__KEY", typeof(T));
		}

        #endregion

        #region Abstract Implementation

        protected override void OnDispose()
        {
        }

        #endregion

        #region Properties / Indexers / Operators

        public T Key
        {
            get { return _key; }
            set
            {
                // When the current key is null, the value is stored and the event raised even if
                // the new value is also null. For non-nullable value types the test falls to
                // Equals, so setting 5 over 5 raises nothing.
                if ((_key == null) || (!_key.Equals(value)))
                {
                    _key = value;
                    FirePropertyChanged("Key");
                }
            }
        }

        #endregion

        #region ISerializable Members

        [SecurityPermission(SecurityAction.Demand, SerializationFormatter=true)]
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
			info.AddValue("__KEY", _key);
		}

        #endregion
    }
}
