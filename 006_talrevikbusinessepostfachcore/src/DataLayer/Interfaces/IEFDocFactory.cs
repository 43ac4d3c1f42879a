/*
 * Builds documents from files under a working path, set by init or TheWorkingPath, with addFile
 * for single files. It runs once in the foreground or keeps running in the background until
 * stopBackground. It reports progress, added documents, deleted or changed files and exceptions
 * through events.
 */
using System;
using talrevik.central.generic.output.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces
{
    public interface IEFDocFactory : IFactorySupport, IDisposable
    {

        event IEFDocFactoryDef.TEFDFEventOnProgress OnProgress;
        event IEFDocFactoryDef.TEFDFEventOnAddDocument OnAddDocument;
        event IEFDocFactoryDef.TEFDFEventOnDocumentFileDeleted OnDocumentFileDeleted;
        /// <summary>
        /// The changed-file event reuses the deleted-file delegate type, so both handlers share one
        /// signature.
        /// </summary>
        event IEFDocFactoryDef.TEFDFEventOnDocumentFileDeleted OnDocumentFileChanged;
        event IEFDocFactoryDef.TEFDFEventOnException OnException;

        bool RunningInTheBackground { get; }

        string TheWorkingPath { get; set; }

        void init (string sWorkingPath);

        void addFile (string sFilePath);

        /// <summary>
        /// Both start methods return a bool, while stopBackground returns nothing.
        /// </summary>
        bool startForeground();
        bool startBackground();
        void stopBackground();

    }
}
