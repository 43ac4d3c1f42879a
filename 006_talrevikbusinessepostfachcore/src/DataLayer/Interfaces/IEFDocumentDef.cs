/*
 * Holds the identifier, the "Filepath" tag name and the event contract of a single IEFDocument. It
 * defines four delegate types taking the raising IEFDocument plus an argument object, their
 * EventArgs classes, and a result code enum for actions. The progress arguments mirror those of
 * the factory, the invalidation arguments carry no data, and the new-attachment arguments pass the
 * attachment along as another IEFDocument.
 */
using System;
using System.Windows.Forms;
using System.Linq.Expressions;

using talrevik.central.global.definitions;
using talrevik.central.global.definitions.Findings;
using talrevik.central.global.definitions.RomaDB;
using talrevik.central.routines;
using talrevik.central.trace.utility;

using talrevik.business.epostfach.core.DataLayer.Implementations;

using talrevik.business.epostfach.core.DataLayer.Interfaces;

using galvolin.bu.dms;
using galvolin.bu.dms.DMSData;

using talrevik.central.generic.output;
using talrevik.business.epostfach.core.Framework;

using talrevik.business.epostfach.core.DataLayer.Definitions;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces {
    public class IEFDocumentDef {
        public const string ClassID = "EFDocument";
        public const string FilePathTag = "Filepath";


        public delegate void TEFDEventOnProgress(IEFDocument efd, TEFDEventArgsOnProgress args);
        public delegate void TEFDEventOnInvalidated(IEFDocument efd, TEFDEventArgsOnInvalidated args);
        public delegate void TEFDEventOnAskingForEFach(IEFDocument efd, TEFDEventArgsOnAskingForEFach args);
        public delegate void TEFDEventOnNewAttachment(IEFDocument efd, TEFDEventArgsOnNewAttachment args);


        public class TEFDEventArgsOnProgress : EventArgs {
            // parameters
            public string TheProgressText { get; set; }
            public int ThePercentage { get; set; }
            public Boolean Cancel { get; set; }


            public TEFDEventArgsOnProgress(string sProgressText, int iPercent, Boolean bCancel) {
                TheProgressText = sProgressText;
                ThePercentage = iPercent;
                Cancel = bCancel;
            }
        }


        /// <summary>
        /// Has no properties; raising the event is the whole message.
        /// </summary>
        public class TEFDEventArgsOnInvalidated : EventArgs {
            public TEFDEventArgsOnInvalidated() {
            }
        }

        public class TEFDEventArgsOnAskingForEFach : EventArgs {
            // parameters
            public IEFach TheResponsibleEFach { get; set; }


            /// <summary>
            /// Starts as null and is filled in by a handler through the public setter. If it is
            /// still null after the handlers have run, none of them supplied an IEFach.
            /// </summary>
            public TEFDEventArgsOnAskingForEFach() {
                TheResponsibleEFach = null;
            }

        }


        public class TEFDEventArgsOnNewAttachment : EventArgs {
            // parameters
            public IEFDocument TheAttachment { get; set; }


            public TEFDEventArgsOnNewAttachment(IEFDocument att) {
                TheAttachment = att;
            }
        }

        /// <summary>
        /// Values are numbered explicitly. NotImplemented = 0 is also what
        /// default(TEFDActionResult) and an unassigned field of this type hold.
        /// </summary>
        public enum TEFDActionResult {
            NotImplemented = 0,
            ActionDone = 1,
            ActionDoneWithError = 2,
            ActionParameterMismatch = 3
        }
    }
}
