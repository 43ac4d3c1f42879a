/*
 * Holds the identifier, the "DirPath" and "DirName" tag names, and the event contract of an
 * IEFach. It defines six delegate types that receive the raising IEFach plus an argument object,
 * and EventArgs classes for pre-open, a general call, exceptions, a rejected open, progress and a
 * single document. All argument data lives in public read-write properties set from the
 * constructor, so handlers can read it and overwrite it.
 */
using talrevik.central.global.definitions;
using talrevik.central.global.definitions.Findings;
using talrevik.central.global.definitions.RomaDB;
using talrevik.central.routines;
using talrevik.central.trace.utility;
using System;
using System.Windows.Forms;
using talrevik.business.documentmanager.interfaces.DocumentDetails;


using talrevik.business.epostfach.core.DataLayer.Implementations;

using galvolin.bu.dms;
using galvolin.bu.dms.DMSData;
using talrevik.business.epostfach.core.Framework;

using talrevik.business.epostfach.core.DataLayer.Definitions;
using talrevik.central.generic.output;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces {
    public class IEFachDef {
        public const string ClassID = "EFach";
        public const string DirPathTag = "DirPath";
        public const string DirNameTag = "DirName";


        // events
        public delegate void TEFEventGeneralProc(IEFach ef, TEFEventArgsGeneralProc args);
        public delegate void TEFEventOnPreOpen(IEFach ef, TEFEventArgsOnPreOpen args);
        public delegate void TEFEventOnException(IEFach ef, TEFEventArgsOnException args);
        public delegate void TEFEventOnOpenRejected(IEFach ef, TEFEventArgsOnOpenRejected args);
        public delegate void TEFEventOnProgress(IEFach ef, TEFEventArgsOnProgress args);
        public delegate void TEFEventOnDocument(IEFach ef, TEFEventArgsOnDocument args);


        public class TEFEventArgsOnPreOpen : EventArgs {
            // parameters
            public Boolean Cancel { get; set; }


            /// <summary>
            /// Cancel starts with the value the raiser supplies. A handler can set it through the
            /// public setter, which is the only data this type can carry back.
            /// </summary>
            public TEFEventArgsOnPreOpen(Boolean bCancel) {
                Cancel = bCancel;
            }
        }

        /// <summary>
        /// Carries no data, which lets one delegate type serve calls that need no parameters.
        /// </summary>
        public class TEFEventArgsGeneralProc : EventArgs {
            public TEFEventArgsGeneralProc() {
            }
        }
        
        public class TEFEventArgsOnException : EventArgs {
            // parameters
            public Exception TheException { get; set; }
            public string TheSenderRoutine { get; set; }


            /// <summary>
            /// Stores the name of the reporting routine together with the exception, unlike the
            /// factory's exception arguments.
            /// </summary>
            public TEFEventArgsOnException(string senderRoutine, Exception ex) {
                TheSenderRoutine = senderRoutine;
                TheException = ex;
            }
        }


        public class TEFEventArgsOnOpenRejected : EventArgs {
            // parameters
            public string TheMsgText { get; set; }


            /// <summary>
            /// Carries only a message text and no exception or sender information.
            /// </summary>
            public TEFEventArgsOnOpenRejected(string sMsgText) {
                TheMsgText = sMsgText;
            }
        }

        public class TEFEventArgsOnProgress : EventArgs {
            // parameters
            public string TheProgressText { get; set; }
            public int ThePercentage { get; set; }
            public Boolean Cancel { get; set; }


            public TEFEventArgsOnProgress(string sProgressText, int iPercent, Boolean bCancel) {
                TheProgressText = sProgressText;
                ThePercentage = iPercent;
                Cancel = bCancel;
            }
        }


        public class TEFEventArgsOnDocument : EventArgs {
            // parameters
            public IEFDocument TheDocument { get; set; }


            public TEFEventArgsOnDocument(IEFDocument efdoc) {
                TheDocument = efdoc;
            }
        }
    }
}
