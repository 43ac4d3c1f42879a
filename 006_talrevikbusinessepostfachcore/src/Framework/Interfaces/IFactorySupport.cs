/*
 * Declares delegate signatures and event argument types for events whose sender is an
 * IFactorySupport, plus classes holding string constants used as tags and identifiers.
 */
using System;

namespace talrevik.business.epostfach.core.Framework.Interfaces
{
    public class CEventGenericDefs
    {
        public CEventGenericDefs()
        {
        }

        /// <summary>
        /// Four handler signatures, each pairing an IFactorySupport sender with one of the argument
        /// classes below.
        /// </summary>
        public delegate void TEventOnChanged(IFactorySupport sender, TEventArgsOnChanged args);
        public delegate void TEventOnState(IFactorySupport sender, TEventArgsOnState args);
        public delegate void TEFEventOnProgress(IFactorySupport obj, TEventArgsOnProgress args);
        public delegate void TEFEventOnException(IFactorySupport sender, TEventArgsOnException args);

        
        /// <summary>
        /// Holds whatever object changed, typed as object so any kind of value fits.
        /// </summary>
        public class TEventArgsOnChanged : EventArgs
        {
            public object TheChangeObject { get; set; }

            public TEventArgsOnChanged(object whichObj)
            {
                TheChangeObject = whichObj;
            }
        }

        /// <summary>
        /// Names the routine that reports the state and whether that state is on.
        /// </summary>
        public class TEventArgsOnState : EventArgs
        {
            public bool StateIsOn { get; set; }
            public string TheSenderRoutine { get; set; }

            public TEventArgsOnState(string sSenderRoutine, bool bState)
            {
                TheSenderRoutine = sSenderRoutine;
                StateIsOn = bState;
            }
        }

        /// <summary>
        /// Wraps an exception together with the name of the routine it came from.
        /// </summary>
        public class TEventArgsOnException : EventArgs
        {
            public Exception TheException { get; set; }
            public string TheSenderRoutine { get; set; }

            public TEventArgsOnException(string senderRoutine, Exception ex)
            {
                TheSenderRoutine = senderRoutine;
                TheException = ex;
            }
        }

        /// <summary>
        /// Progress text and percentage for a routine; the constructor stores iPercent without a
        /// range check, and Cancel has a setter, so a handler can change it on the args instance it
        /// receives.
        /// </summary>
        public class TEventArgsOnProgress : EventArgs
        {
            public string TheSenderRoutine { get; set; }
            public string TheProgressText { get; set; }
            public int ThePercentage { get; set; }
            public bool Cancel { get; set; }

            public TEventArgsOnProgress(string sSenderName,
                                        string sProgressText,
                                        int iPercent,
                                        bool bCancel)
            {
                TheSenderRoutine = sSenderName;
                TheProgressText = sProgressText;
                ThePercentage = iPercent;
                Cancel = bCancel;
            }
        }
    }

    /// <summary>
    /// Tag names and the default implementation name; IFactoryDef holds the same three values.
    /// </summary>
    public class IFactorySupportDef
    {
        public const string ImplTag = "Implementation";
        public const string VersionTag = "Version";
        public const string DefaultImpl = "Default";
    }


    public class IFactoryDef
    {
        public const string ImplTag = "Implementation";
        public const string VersionTag = "Version";
        public const string DefaultImpl = "Default";
    }

    /// <summary>
    /// Class identifier string for the environment.
    /// </summary>
    public class ISelvoLioEnvironmentDef
    {
        public const string ClassID = "SelvoLioEnvironment";
    }
}
