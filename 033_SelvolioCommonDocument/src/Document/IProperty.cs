/*
 * Exposes a typed value together with the part that owns it and the source the value comes from.
 */
namespace Selvolio.Common.Document.Document
{
    public interface IProperty<T>
    {
        IDocumentPartBase Owner { get; }

        Core.ValueSource ValueSource { get; }

        T Value { get; }
        T ActualValue { get; }
    }
}
