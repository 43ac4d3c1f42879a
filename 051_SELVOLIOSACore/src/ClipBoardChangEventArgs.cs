using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Das EventArgs-Objekt für den ClipBoard-Events
    /// </summary>
    public class ClipBoardChangEventArgs : System.EventArgs
    {
        private IDataObject clipBoardObject = null;
        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="clipBoardObject">Objekt das in der Zwischenablage liegt</param>
        public ClipBoardChangEventArgs(IDataObject clipBoardObject)
        {
            this.clipBoardObject = clipBoardObject;
        }

        /// <summary>
        /// Objekt das in der Zwischenablage liegt
        /// </summary>
        public IDataObject ClipBoardObject
        {
            get { return clipBoardObject; }
        }
    }
}
