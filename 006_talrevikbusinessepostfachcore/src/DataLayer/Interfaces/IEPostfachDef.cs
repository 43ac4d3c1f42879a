/*
 * Holds the identifier, the "DirPath" tag name and the event contract of an IEPostfach. It defines
 * three delegate types receiving the raising IEPostfach plus an argument object, and EventArgs
 * classes for progress, exceptions and the loading of an IEFach. The progress and exception
 * arguments have the same shape as the IEFach ones, including the sender routine name.
 */
using talrevik.central.global.definitions;
using talrevik.central.global.definitions.Findings;
using talrevik.central.global.definitions.RomaDB;
using talrevik.central.routines;
using talrevik.central.trace.utility;
using System;
using System.Windows.Forms;


using talrevik.business.epostfach.core.DataLayer.Implementations;


using talrevik.business.epostfach.core.Framework;


namespace talrevik.business.epostfach.core.DataLayer.Interfaces {
    public class IEPostfachDef {
        public const string ClassID = "EPostfach";
        public const string DirPathTag = "DirPath";

        // events
        public delegate void TEPFEventOnProgress(IEPostfach epf, TEPFEventArgsOnProgress args);
        public delegate void TEPFEventOnException(IEPostfach epf, TEPFEventArgsOnException args);
        public delegate void TEPFEventOnLoadingEFach(IEPostfach epf, TEPFEventArgsOnLoadingEFach args);

        public class TEPFEventArgsOnProgress : EventArgs {
            // parameters
            public string TheProgressText { get; set; }
            public int ThePercentage { get; set; }
            public Boolean Cancel { get; set; }


            public TEPFEventArgsOnProgress(string sProgressText, int iPercent, Boolean bCancel) {
                TheProgressText = sProgressText;
                ThePercentage = iPercent;
                Cancel = bCancel;
            }
        }

        public class TEPFEventArgsOnException : EventArgs {
            // parameters
            public Exception TheException { get; set; }
            public string TheSenderRoutine { get; set; }

            public TEPFEventArgsOnException(string senderRoutine, Exception ex) {
                TheSenderRoutine = senderRoutine;
                TheException = ex;
            }
        }

        /// <summary>
        /// Pairs the IEFach being loaded with a percentage in one argument object. iPercent is
        /// stored as given, with no range check, so negative values or values above 100 pass
        /// through unchanged.
        /// </summary>
        public class TEPFEventArgsOnLoadingEFach : EventArgs {
            // parameters
            public IEFach TheEFach { get; set; }
            public int ThePercentage { get; set; }


            public TEPFEventArgsOnLoadingEFach(IEFach ef, int iPercent) {
                TheEFach = ef;
                ThePercentage = iPercent;
            }
        }
    }
}
