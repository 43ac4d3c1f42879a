/*
 * Serializable pair of a property value and its Core.ValueSource, copied from an IProperty or set
 * directly. Under the data contract a default value or source is left out. ToString prints the
 * source in brackets before the value.
 */
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;
using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class Property<T>
    {
        [DataMember(Name = "valueSource", EmitDefaultValue = false)]
        public Core.ValueSource ValueSource { get; set; }

        [DataMember(Name = "value", EmitDefaultValue = false)]
        public T Value { get; set; }

        public Property()
        {
        }

        public Property(T value, Core.ValueSource valueSource)
        {
            ValueSource = valueSource;
            Value = value;
        }

        /// <summary>
        /// Leaves ValueSource at its enum default.
        /// </summary>
        public Property(T value)
        {
            Value = value;
        }

        public Property(Doc.IProperty<T> property) : this(property.Value, property.ValueSource)
        {
        }

        public override string ToString() => $"({ValueSource}) {Value}";
    }
}
