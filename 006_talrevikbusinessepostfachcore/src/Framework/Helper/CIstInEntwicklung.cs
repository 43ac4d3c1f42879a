/*
 * Static switches derived from the running runtime: status bits, parameter strings read by number
 * through get_RADat, the current user and the data paths. Most properties query the runtime on
 * every access. isInHouseCloudBox and TheCloudBoxFileLockPath compute their value once and keep it
 * in static fields for the lifetime of the process. The isSet helpers turn any lookup error into
 * false, so a runtime value that cannot be read counts as switched off.
 */
#region Using-Direktiven

using System;
using System.IO;
#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
///////////////////////////////////////////////////////////////////////
//
//  Interface zur Ermittlung von Instanz Eigenschaften und ändernden
//  Textinformationen.
//
    public static class CIstInEntwicklung
    {
#region Eigenschaften

    public static bool isRM8
    {
    // True when bit 7 (value 128) of the status is set; isRMJunior checks bit 9 (value 512) the
    // same way.
    get { return (((int)galvolin.common.ramain.RARuntime.Instance.RARMXStatus) & (1 << 7) ) == (1 << 7); }
    }

    public static bool isSelvoLio1
    {
    // Returns the same value as isRMJunior.
    get { return isRMJunior; }
    }

    public static bool isRMJunior
    {
    get { return (((int)galvolin.common.ramain.RARuntime.Instance.RARMXStatus) & (1 << 9) ) == (1 << 9); }
    }

        public static bool  isGalvoLinCompactEdition
        {
        get
            {
                return isSet(656, "I");
            }
        }

        public static bool  isGalvoLinPlusEdition
        {
        get
            {
                return !isGalvoLinCompactEdition;
            }
        }

        public static bool  isRABox
        {
        get
            {
                // Constant; no runtime check is made.
                return true;
            }
        }


        public static bool  isRABoxAvailableForPool
        {
        get
            {
            CEPFFrameWork    theFrameWork = CEPFFrameWork.getInstance();
                
                // When the data path equals the pool path, the box counts as available without
                // reading parameter 659.
                if (theFrameWork.theSelvoLioEnv.RADatPath 
                    == theFrameWork.theSelvoLioEnv.RAPoolPath)
                    return true;

                return isSet(659, "rabx");
            }
        }

        public static bool  isCloudBox
        {
        get
            {
                // The marker in parameter 283 switches the cloud box on directly; otherwise
                // parameter 664 must contain pb.
                if (isSet("xxCBxx"))
                {
                    return true;
                }

                return isSet(664, "pb");
            }
        }

        public static bool  isCloudBoxReadonly
        {
        get
            {
                if (isSet("xxCBxxRx"))
                {
                    return true;
                }

                // Without the marker, every user who is not the main user gets read-only access,
                // and this is read again on each call.
                return ! galvolin.common.ramain.RARuntime.Instance.RABenutzer.IsHauptbenutzer;
            }
        }

        public static bool  isInHouseCloudBox
        {
        get
            {
                // Tri-state cache: the first call stores NotSet before checking, so a non-cloud
                // box or a failed customer number lookup stays false for the rest of the process.
                if (_iInHouseCloudBox == iInHouseCloudBoxUndefined)
                {
                    _iInHouseCloudBox = iInHouseCloudBoxNotSet;

                    if (isCloudBox)
                    {
                    string  sKdNr = "";
                    string  sLokal = string.Empty;
                    int     iSpeicher = 0;
                    int     iBasis = 0;

                        if (galvolin.common.ramain.RARuntime.Instance.RAErzeuge_KdNr(
                            galvolin.common.ramain.RARuntime.Instance.get_RADat(199), ref sKdNr, ref sLokal, ref iSpeicher, ref iBasis))
                        {
                            // Only these three customer numbers mark an in-house box.
                            if (sKdNr == "1/80" || sKdNr == "117/80" || sKdNr == "101/80")
                            {
                                _iInHouseCloudBox = iInHouseCloudBoxIsSet;
                            }
                        }
                    }
                }

                return _iInHouseCloudBox == iInHouseCloudBoxIsSet;
            }
        }

public static   string  TheCloudBoxFileLockPath
{
get {
            // The path is built once from the lock file path plus a sperren subfolder, which is
            // created if it is missing; later calls return the cached path without checking the
            // folder again.
            if (string.IsNullOrEmpty(_sCloudBoxLockFilePath))
            {
                _sCloudBoxLockFilePath = Path.Combine(   
                    galvolin.common.ramain.RARuntime.Instance.RAPlatz.LockFilePath, "sperren");

                if (!Directory.Exists(_sCloudBoxLockFilePath))
                {
                    Directory.CreateDirectory(_sCloudBoxLockFilePath);
                }
            }

    return _sCloudBoxLockFilePath;
    }
}
#endregion // Eigenschaften

static  public  bool    isTouchParameter
{
get {
    // Constant false.
    return false;
    }
}

 static public   bool    isSet                       (string sValue)
 {
        try
        {
            // Parameter 283 is searched by substring, and any exception from the runtime gives
            // false.
            return galvolin.common.ramain.RARuntime.Instance.get_RADat(283).Contains(sValue);
        }
        catch (Exception)
        {
        }

    return false;
 }

 static public   bool    isSet                       (int iParamNr, string sValue)
 {
        try
        {
            return galvolin.common.ramain.RARuntime.Instance.get_RADat(iParamNr).Contains(sValue);
        }
        catch (Exception)
        {
        }

    return false;
 }

//
//  Mitglieder.
//
    private const  int      iInHouseCloudBoxUndefined   =   0;
    /// <summary>
    /// IsSet and NotSet are the two final states; the Undefined value before them means the check
    /// has not run yet.
    /// </summary>
    private const  int      iInHouseCloudBoxIsSet       =   1;
    private const  int      iInHouseCloudBoxNotSet      =   2;

    private static int      _iInHouseCloudBox           =   iInHouseCloudBoxUndefined;
    private static string   _sCloudBoxLockFilePath      =   string.Empty;
    }
}
