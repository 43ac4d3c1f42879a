/*
 * These operations sit on top of the app service. Named generic features can be listed, run or
 * instantiated as IEPFGenericFeatureImpl objects. Document lists can be sent to a named target
 * service, assigned to an Akte, or turned into a retention document in an eFach. Progress,
 * completion and errors go through one event whose argument is TEPFEFEventArgs.
 */
using System;
using System.Collections.Generic;
using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.DataLayer.ElementarData;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;

namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    public interface IEPFExtendedFeatures : IFactorySupport, IDisposable
    {
        event IEPFExtendedFeaturesDef.TEPFEFOnEvent OnEPFExtendedFeatures;

        List<string> getExistingEPFGenericExtendedFeatures();

        /// <summary>
        /// The parameters match IEPFGenericFeatureImpl.execFeature except for oParamEx; both
        /// document lists default to null.
        /// </summary>
        void epfGenericExtendedFeature (string sFeatureName, IEPFAppService appService, IEFach ef, List<IEPFAppDataRepresentation> docListIn = null, List<IEPFAppDataRepresentation> docListOp = null);

        IEPFGenericFeatureImpl createGenericExtendedFeatureImpl (string sFeatureName);

        IEFDocument createAktenRetentDoc (IEFach ef, string sDocFileName = "");

        /// <summary>
        /// Takes the same target name and optional XML parameter as createSendToTargetInstance,
        /// which returns the service object instead of sending.
        /// </summary>
        void sendToTarget (List<IEPFAppDataRepresentation> docList, string sTargetServiceName, CXMLTag xmlParam = null);

        ISendToTargetService createSendToTargetInstance (string sTargetServiceName, CXMLTag xmlParam = null);

        /// <summary>
        /// One overload takes an explicit pool path and Akte, the other only the document list.
        /// </summary>
        void alleDokumenteEinerAkteZuordnen (string sPoolPath, string sAkte, List<IEPFAppDataRepresentation> docList);

        void alleDokumenteEinerAkteZuordnen (List<IEPFAppDataRepresentation> docList);

        bool outlookOrdnerAuswahl (IEFach ef, string sUseThisValue = "");

    }
}
