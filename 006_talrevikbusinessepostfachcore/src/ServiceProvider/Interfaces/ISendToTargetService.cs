/*
 * Declares a service that sends one document or a list of them to a named target, with an optional
 * XML parameter. It reports progress and exceptions through events.
 */
using talrevik.business.epostfach.core.BusinessLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;
using System.Collections.Generic;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface ISendToTargetService : IFactorySupport, IDisposable
    {
        event CEventGenericDefs.TEFEventOnException		OnException;
        event CEventGenericDefs.TEFEventOnProgress        OnProgress;

        string          TheTargetName       {get;}
        /// <summary>
        /// Tells whether the list overload of send is supported, so callers can check it before
        /// passing a document list.
        /// </summary>
        bool		    CanHandleDocumentList	{get;}

        bool            HasGUI				{get;}
        bool            IsExternProcess		{get;}
        bool            IsAsync				{get;}

        void send( IEPFAppDataRepresentation efdoc, CXMLTag xmlParam = null );
        void send( List<IEPFAppDataRepresentation> docList, CXMLTag xmlParam = null );
    }
}
