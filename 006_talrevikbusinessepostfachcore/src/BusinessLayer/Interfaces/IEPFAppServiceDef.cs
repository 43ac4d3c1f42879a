using System;

namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    /// <summary>
    /// Holds the factory class ID and application tag for the app service, plus the argument and
    /// delegate types of its OnInit and OnInitComplete events.
    /// </summary>
    public class IEPFAppServiceDef
    {
        public const string ClassID = "EPFAppService";

        // application tags for framework class registering/ leave 'Application' for being available for all apps
        public const string ApplicationTag = "Application";

        public class TEPFASEventArgsOnInit : EventArgs
        {
            public string TheProgressText { get; set; }
            public int ThePercentage { get; set; }
            /// <summary>
            /// The constructor does not set Cancel, so it starts false until a handler sets it.
            /// </summary>
            public bool Cancel { get; set; }

            public TEPFASEventArgsOnInit (string sProgressText, int iPercent)
            {
                TheProgressText = sProgressText;
                ThePercentage = iPercent;
            }
        }

        /// <summary>
        /// The handler receives the raising service together with the progress text and percentage.
        /// </summary>
        public delegate void TEPFASEventOnInit (IEPFAppService epff, TEPFASEventArgsOnInit args);

    }
}
