namespace Selvolio.Common.Document.Formular
{
    /// <summary>
    /// Any element that can be placed in a form; the printer picks its drawing by the element's type.
    /// </summary>
    public interface IElement
    {
    }
}
