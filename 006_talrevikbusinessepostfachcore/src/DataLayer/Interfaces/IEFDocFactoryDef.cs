/*
 * Holds the identifier and the event contract of the document factory. It defines a ClassID
 * string, four delegate types that each receive the raising IEFDocFactory plus an argument object,
 * and matching EventArgs classes for progress, an added document, a deleted document file and an
 * exception. Each argument class copies its constructor parameters into public read-write
 * properties, so handlers can read or change them after the event is raised.
 */
using System;
using System.Windows.Forms;

using talrevik.central.global.definitions;
using talrevik.central.global.definitions.Findings;
using talrevik.central.routines;
using talrevik.central.trace.utility;


using talrevik.business.epostfach.core.Framework;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces {
    public class IEFDocFactoryDef {
        public const string ClassID = "EFDocFactory";


        // events
        public delegate void TEFDFEventOnProgress(IEFDocFactory efdf, TEFDFEventArgsOnProgress args);
        public delegate void TEFDFEventOnAddDocument(IEFDocFactory efdf, TEFDFEventArgsOnAddDocument args);
        public delegate void TEFDFEventOnDocumentFileDeleted(IEFDocFactory efdf, TEFDFEventArgsOnDocumentFileDeleted args);
        public delegate void TEFDFEventOnException(IEFDocFactory efdf, TEFDFEventArgsOnException args);


        public class TEFDFEventArgsOnProgress : EventArgs {
            // parameters
            public string TheProgressText { get; set; }
            public int ThePercentage { get; set; }
            /// <summary>
            /// The constructor only sets the starting value. The public setter lets a handler
            /// change it, and iPercent is stored without any range check.
            /// </summary>
            public Boolean Cancel { get; set; }


            public TEFDFEventArgsOnProgress(string sProgressText, int iPercent, Boolean bCancel) {
                TheProgressText = sProgressText;
                ThePercentage = iPercent;
                Cancel = bCancel;
            }
        }


        public class TEFDFEventArgsOnAddDocument : EventArgs {
            // parameters
            public IEFDocument TheEFDoc { get; set; }


            public TEFDFEventArgsOnAddDocument(IEFDocument efdoc) {
                TheEFDoc = efdoc;
            }
        }


        /// <summary>
        /// Identifies the deleted file by a string, not by an IEFDocument.
        /// </summary>
        public class TEFDFEventArgsOnDocumentFileDeleted : EventArgs {
            // parameters
            public string TheEFDocFile { get; set; }


            public TEFDFEventArgsOnDocumentFileDeleted(string efdocFile) {
                TheEFDocFile = efdocFile;
            }
        }

        /// <summary>
        /// Holds the exception exactly as passed. Unlike the IEFach and IEPostfach exception
        /// arguments, it has no sender-routine name.
        /// </summary>
        public class TEFDFEventArgsOnException : EventArgs {
            /// <summary>
            /// Konstruktor.
            /// </summary>
            /// <param name="ex">Exception</param>
            public TEFDFEventArgsOnException(Exception ex) {
                TheException = ex;
            }

            // parameters
            public System.Exception TheException { get; set; }
        }
    }
}
