using System;

namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    /// <summary>
    /// Holds the class ID, application tag and init event types for IEPFFeatures, laid out the same
    /// way as IEPFAppServiceDef.
    /// </summary>
    public class IEPFFeaturesDef
    {
        /// <summary>
        /// Reuses the app service's ID "EPFAppService", so both classes register under the same ID
        /// and a factory cannot tell them apart by ID alone.
        /// </summary>
        public const string ClassID = IEPFAppServiceDef.ClassID;

        // application tags for framework class registering/ leave 'Application' for being available for all apps
        public const string ApplicationTag = "Application";

        public class TEPFFEventArgsOnInit : EventArgs
        {
            public string TheProgressText { get; set; }
            public int ThePercentage { get; set; }
            public bool Cancel { get; set; }

            public TEPFFEventArgsOnInit (string sProgressText, int iPercent)
            {
                TheProgressText = sProgressText;
                ThePercentage = iPercent;
            }
        }

        public delegate void TEPFFEventOnInit (IEPFFeatures epff, TEPFFEventArgsOnInit args);

    }
}
