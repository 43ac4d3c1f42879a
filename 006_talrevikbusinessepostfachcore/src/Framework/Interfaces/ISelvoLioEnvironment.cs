using System;
using System.Collections.Generic;
using galvolin.common.ramain;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.Framework.Interfaces
{
    /// <summary>
    /// Exposes the environment for the mailbox. It covers the computer name, data, pool and user
    /// paths, the current user's name and numbers, INI paths, the runtime instance and the fax
    /// identifier. It also has helpers for pool paths, user and mask lookups, and mapping a
    /// directory name to an eFach logical name.
    /// </summary>
    public interface ISelvoLioEnvironment : IFactorySupport, IDisposable
    {
        string RAComputerName { get; }

        string RADatPath { get; }

        string RAPoolPath { get; }
        string RAPoolName { get; }

        string RABenutzerPath { get; }

        string RAMaskenFilePath { get; }

        string RABenutzer { get; }
        Int64 RABenutzerNr { get; }
        string RABenutzerSNr { get; }

        string RAEAkteBenutzerINI { get; }
        string RAEAkteMainINI { get; }

        RARuntime RARuntimeInstance { get; }

        string RAFaxKennungLC { get; }

        string getAbsolutePoolPath (string sPool);
        string getPoolNameOnly (string sPool);
        /// <summary>
        /// Returns the path part and the name part together through out parameters.
        /// </summary>
        void splitPoolPath (string sPool, out string sPoolPathOnly, out string sPoolNameOnly);

        Dictionary<string, string> getDatenPools ();

        bool existPool (string sPoolPathOrName);

        CSBToBenutzerMap getSBToBenutzerMap ();
        CRABenutzerInfos getRABenutzerInfos ();
        CRAMaskenDatei getEFachMaskenDatei ();

        /// <summary>
        /// Maps a directory name to a logical name, the two names an IEFach exposes as sDirName and
        /// sLogicalName.
        /// </summary>
        string getEFachLogicalName (string sDirName);

    }
}
