/*
 * Each implementation is one pluggable named feature. It describes itself through its name,
 * description, GUI, external-process and async flags, and a settings data source. execFeature runs
 * it against an app service and an eFach, optional input and operation document lists, and a
 * free-form extra parameter, and it reports through OnEvent.
 */
using System;
using System.Collections.Generic;

using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
using talrevik.business.epostfach.core.Framework;


namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    public interface IEPFGenericFeatureImpl : IFactorySupport, IDisposable
    {
        event IEPFExtendedFeaturesDef.TEPFEFOnEvent OnEvent;

        string TheFeatureName { get; }
        string TheFeatureDescription { get; }

        bool HasGUI { get; }
        bool IsExternProcess { get; }
        bool IsAsync { get; }

        object TheSettingDataSource { get; }

        /// <summary>
        /// oParamEx has no counterpart in IEPFExtendedFeatures.epfGenericExtendedFeature, so extra
        /// data reaches it only through a direct call.
        /// </summary>
        void execFeature (IEPFAppService appService, IEFach ef, List<IEPFAppDataRepresentation> docListIn = null,
                                                                List<IEPFAppDataRepresentation> docListOp = null, object oParamEx = null);

    }
}
