using System.Windows.Media;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// Definiert die notwendigen Members, die vom Frame-Control benötigt werden,
    /// wenn man einen Button mit Footer in einem Toolbar-Control geliefert bekommt.
    /// </summary>
    public interface IRAButtonFooterContainer
    {
        /// <summary>
        /// Wird vom Theme-Control aufgerufen, wenn der Button in das Toolbar-control gesetzt wird.
        /// Es ist Aufgabe der umgebenden Instanz dafür zu sorgen, dass der Button diese Eigenschaft
        /// setzen kann. Typischer weise kommt die Eigenschaft vom Standard-Rahmen für den Footer.
        /// </summary>
        Brush BorderBrushButton { get; set; }
    }
}
