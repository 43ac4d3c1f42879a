/*
 * Describes one property change as a linked chain. Each node names the object and property that
 * changed and points, through Trigger, to the change that caused it. The Find methods walk this
 * chain from the outermost change inward and return the first match, and ToString prints it one
 * level per line.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace talrevik.central.Core
{
    [Serializable]
    [ComVisible(false)]
    [Obsolete("moved to Selvolio.Central.dll")]
    public class PropertyChangedInfo
    {
        #region Members

        private object _source;
        private string _propertyName;
        private PropertyChangedInfo _trigger;

        #endregion

        #region Constructors / Destructors

        public PropertyChangedInfo(object source, string propertyName, PropertyChangedInfo trigger)
        {
            _source = source;
            _propertyName = propertyName;
            _trigger = trigger;
        }

        #endregion

        #region Properties / Indexers / Operators

        public object Source
        {
            get { return _source; }
        }

        public string PropertyName
        {
            get { return _propertyName; }
        }

        public PropertyChangedInfo Trigger
        {
            get { return _trigger; }
        }

        #endregion

        #region Functions

        public object FindSource(Type type)
        {
            // Matches the exact runtime type only, so a subclass instance is not found when its
            // base type is asked for.
            if (_source.GetType() == type) return _source;
            if (_trigger != null) return _trigger.FindSource(type);
            return null;
        }

        public PropertyChangedInfo FindPropertyName(string propertyName)
        {
            if (_propertyName == propertyName) return this;
            if (_trigger != null) return _trigger.FindPropertyName(propertyName);
            return null;
        }

        /// <summary>
        /// With a null source and no node whose source is null, the innermost node of the chain is
        /// returned.
        /// </summary>
        public PropertyChangedInfo FindTrigger(object source)
        {
            if (_source == source) return this;
            if (_trigger != null) return _trigger.FindTrigger(source);
            if (source == null) return this;
            return null;
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();

            PropertyChangedInfo ti = this;
            int index = 0;
            // Each deeper level starts on a new line indented three more spaces, e.g.
            // "Order.Total" then "   Line.Price".
            while (ti != null)
            {
                if (index > 0)
                {
                    sb.Append("\r\n"); 
                    sb.Append(' ', index * 3);
                }

                sb.Append(ti.Source.GetType().Name);
                sb.Append(".");
                sb.Append(ti.PropertyName);

                ti = ti.Trigger;
                index++;
            }

            return sb.ToString();
        }

        #endregion
    }
}
