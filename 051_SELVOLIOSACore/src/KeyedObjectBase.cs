using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace SELVOLIO.SA.Core
{
	/// <summary>
	/// General base class for all keyed and serializable objects of this framework.
	/// </summary>
	/// <typeparam name="T"></typeparam>
	[Serializable]
	public class KeyedObjectBase<T> : DisposableObjectBase, IKeyedObject<T>, ISerializable
	{
		/// <summary>
		/// Initializes a new instance of the KeyedObjectBase class.
		/// </summary>
		protected KeyedObjectBase() : this(default(T))
		{
		}

		/// <summary>
		/// Holds the Key
		/// </summary>
		protected T _key = default(T);
		/// <summary>
		/// Initializes a new instance of the KeyedObjectBase class with the specified key.
		/// </summary>
		/// <param name="key"></param>
		protected KeyedObjectBase(T key) 
		{
			_key = key;
		}

		/// <summary>
		/// Initializes a new instance of the KeyedObjectBase class.
		/// (serialization constructor)
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected KeyedObjectBase(SerializationInfo info, StreamingContext context)
		{
			// "__KEY" must match the name written in GetObjectData, or previously serialized
			// objects can't be read. The cast throws if the stored value isn't a T.
			_key = (T)info.GetValue("__KEY", typeof(T));
		}

		/// <summary>
		/// Called if the object will be disposed.
        /// (Cleanup work should be done here.)
        /// </summary>
		protected override void OnDispose()
		{
		}

		#region IKeyedObject<T> Members

		/// <summary>
		/// Gets/sets the Key
		/// </summary>
		public T Key
		{
			get { return _key; }
			set 
			{ 
				//Key passt immer, auch NULL
				if (_key == null || !_key.Equals(value))
				{
					// While the current key is null, any assignment raises the notification, even
					// null again. Otherwise only a value that differs by Equals does. For value
					// types the key is never null.
					_key = value;
					NotifyPropertyChanged("Key"); //rauf, Notifying
				}
			}
		}

		#endregion

		#region ISerializable Members

        /// <summary>
        /// Implements the native serialization. (Assures in applications using Reflection that the object can be serialized.)
        /// This is a security relevant method. Only a caller with SerializationFormatter permission can execute it. 
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        [SecurityPermissionAttribute(SecurityAction.Demand,SerializationFormatter=true)]
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// This uses the same name the serialization constructor reads. Overrides must call the
			// base method to keep the key.
			info.AddValue("__KEY", _key); //serialisieren
		}

        #endregion
    }
}
