/*
 * Serializable form of an IFloatingCell; it adds no members and relies on Cell for alignments and
 * content.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Selvolio.Common.Document.Document;
    using global::System.Runtime.Serialization;

    [DataContract]
    internal class FloatingCell : Cell
    {
        public FloatingCell()
        {
        }

        public FloatingCell(IFloatingCell floatingCell)
            : base(floatingCell)
        {
        }
    }
}
