using System;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Fest typisiertes NameValuePair, dessen Name vom Typ String ist und dessen Value in dieser Klasse vom Typ Object ist.
    /// </summary>
    [Serializable()]
    public class NameValuePair : NameValuePair<string, object>
    {
        /// <summary>
        /// Name starts as "" rather than null, and Value as null.
        /// </summary>
        public NameValuePair() : base("", null)
        {
        }

        public NameValuePair(string name, object value) : base(name, value)
        {
        }
    }

    /// <summary>
    /// Fest typisiertes NameValuePair, dessen Name vom Typ String ist und dessen Value in dieser Klasse vom Typ TValue ist.
    /// </summary>
    [Serializable()]
    public class NameValuePair<TValue> : NameValuePair<string, TValue>
    {
        /// <summary>
        /// Name starts as "" and Value as the default of TValue.
        /// </summary>
        public NameValuePair() : base("", default(TValue))
        {
        }

        public NameValuePair(string name, TValue value) : base(name, value)
        {
        }
    }

    /// <summary>
    /// Generisches NameValuePair mit den Typen Name und Value.
    /// Damit es mit dem XMLSerializer angwendet werden kann muss eine generisch typisierte Serializer-Instanz erzeugt werden.
    /// </summary>
    [Serializable()]
    [System.Diagnostics.DebuggerDisplay("{Name} = {Value}")]
    public class NameValuePair<TName, TValue> : ICloneable
    {
        /// <summary>
        /// Unlike the two derived classes, this leaves Name at default(TName), which is null for
        /// reference types.
        /// </summary>
        public NameValuePair() : this(default(TName), default(TValue))
        {
        }

        protected TName _name = default(TName);
        protected TValue _value = default(TValue);

        public NameValuePair(TName name, TValue value)
        {
            _name = name;
            _value = value;
        }

        public TName Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public TValue Value
        {
            get { return _value; }
            set { _value = value; }
        }

        /// <summary>
        /// Liefert eine String-Repräsentation des Value.
        /// </summary>
        public string Text
        {
            get 
            {  
                // A null Value gives "" instead of throwing.
                return _value != null ? _value.ToString() : "";
            }
        }

        #region ICloneable Member

        public object Clone()
        {
            // Shallow copy: reference-type Name and Value objects are shared between the original
            // and the clone.
            return this.MemberwiseClone();
        }

        #endregion
    }
}
