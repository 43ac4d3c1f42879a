using System;
using System.ComponentModel;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Basisklasse mit einer generischen Dispose-Implementierung, von der andere, verwaltete, Klassen erben können
    /// </summary>
    [Serializable]
    public abstract class DisposableObjectBase : ObjectBase, IDisposable
    {
        /// <summary>
        /// Ereignis, das ausgelöst wird, wenn das Objekt freigegeben wurde
        /// </summary>
        public event EventHandler<DisposedEventArgs> Disposed;

        [NonSerialized()]
        private bool _isDisposed = false;

        /// <summary>
        /// Konstruktor der <see cref="DisposableObjectBase"/>-Klasse
        /// </summary>
        protected DisposableObjectBase()
            : base()
        {
        }

        ~DisposableObjectBase()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Löst das <see cref="Disposed"/>-Ereignis aus
        /// </summary>
        protected void FireDisposed()
        {
            EventHelper.FireEvent(this.Disposed, this, new DisposedEventArgs());
        }

        /// <summary>
        /// Liefert einen Wert, der angibt, ob das Objekt bereits von Dispose() freigegeben wurde
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsDisposed
        {
            get { return this._isDisposed; }
        }

        /// <summary>
        /// Gibt von der <see cref="DisposableObjectBase"/>-Klasse belegte Ressourcen frei
        /// </summary>
        public virtual void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Startet die Logik, mit der von der <see cref="DisposableObjectBase"/>-Klasse belegte Ressourcen freigegeben werden
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this._isDisposed)
            {
                this.OnDispose();
                this.FireDisposed();

                this.AllowRaisePropertyChanged = false;
                base.Tag = null;
                this.AllowRaisePropertyChanged = true;

                this._isDisposed = true;
            }
        }

        /// <summary>
        /// Führt die eigentliche Freigabe der von der Instanz belegten Ressourcen durch
        /// <para/>
        /// (Wird von der <see cref="Dispose"/>-Methode aufgerufen)
        /// </summary>
        protected abstract void OnDispose();

        /// <summary>
        /// Überprüft, dass die Instanz nicht bereits von <see cref="Dispose"/> freigegeben wurde, und löst gegebenenfalls eine <see cref="ObjectDisposedException"/>-Ausnahme aus
        /// </summary>
        protected virtual void VerifyNotDisposed()
        {
            if (this._isDisposed)
            {
                throw new ObjectDisposedException(this.GetType().ToString());
            }
        }
    }
}
