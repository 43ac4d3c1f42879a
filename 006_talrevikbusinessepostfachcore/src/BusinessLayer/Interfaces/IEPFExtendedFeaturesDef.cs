/*
 * Holds the class ID and the shared event types used by IEPFExtendedFeatures and
 * IEPFGenericFeatureImpl, whose events both use TEPFEFOnEvent.
 */
using System;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;

namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    public class IEPFExtendedFeaturesDef
    {
        public const string ClassID = "EPFExtendedFeatures";

        public class TEPFEFEventArgs : EventArgs
        {
            public string SenderName { get; set; }
            public TEPFEFEventType TheType { get; set; }
            public bool Handled { get; set; }

            public int ThePercentedProgress { get; set; }
            public string TheInfoText { get; set; }

            public TEPFEFEventArgs (string sSender, TEPFEFEventType type, int iPercent, string sInfo)
            {
                SenderName = sSender;
                TheType = type;
                // Handled always starts false, so a listener has to set it explicitly.
                Handled = false;

                ThePercentedProgress = iPercent;
                TheInfoText = sInfo;
            }
        }

        /// <summary>
        /// The sender is typed as IFactorySupport, which both IEPFExtendedFeatures and
        /// IEPFGenericFeatureImpl extend, so either can raise it.
        /// </summary>
        public delegate void TEPFEFOnEvent (IFactorySupport sender, TEPFEFEventArgs args);

        public enum TEPFEFEventType
        {
            /// <summary>
            /// Error is the only negative member, so a check for a value below zero singles it out.
            /// </summary>
            Error = -1,
            Progress = 1,
            Complete = 2,
            Info = 3
        }
    }
}
