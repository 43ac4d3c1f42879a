/*
 * Declares an external dialog called by an application-defined name, optionally with the current
 * document, that returns a list of untyped results.
 */
using talrevik.business.epostfach.core.BusinessLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;
using System.Collections.Generic;

namespace talrevik.business.epostfach.core.UILayer.Interfaces
{
    public interface IUIEPFExternalDialog : IFactorySupport, IDisposable
    {
        List<object> externCall( string sAppDefinedName, IEPFAppDataRepresentation currDoc = null );
    }
}
