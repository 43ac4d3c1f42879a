using System;

namespace talrevik.business.epostfach.core.Framework.Interfaces
{
    /// <summary>
    /// An object built through a factory reports its implementation name and returns an IFactory.
    /// </summary>
    public interface IFactorySupport : IDisposable
    {
        string Implementation { get; }
        IFactory getFactory ();
    }
}
