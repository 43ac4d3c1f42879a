/*
 * Exposes a ContainerBorder through one read-only property.
 */
namespace Selvolio.Common.Document.Formular
{
    public interface IBorder
    {
        ContainerBorder Border { get; }
    }
}
