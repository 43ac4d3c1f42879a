/*
 * Decides whether an attachment's file name matches one of the patterns listed in
 * EakteDontSaveFilePatterns.txt in the pool's Benutzer folder. The first instance builds a shared
 * CFilePatternList under a lock, loaded from that file when OptionActive holds and empty
 * otherwise; every instance then delegates to it. OptionActive reads SaveTechnicalAttachments from
 * the user ini once, and a value of 0 there means active.
 */
using System.IO;

using talrevik.business.epostfach.core.DataLayer;

namespace talrevik.business.epostfach.core.Framework.Helper.EPFHelper
{
    public class CDontSaveAttachmentOption
    {
        private const string C_SEARCH_PATTERN_FILE = "EakteDontSaveFilePatterns.txt";
                
        private static object _lockOnCreate = new object();
        /// <summary>
        /// Cached ini result: 0 means not read yet, 1 means inactive and 2 means active.
        /// </summary>
        private static int _iOptionActive = 0;
        private static string _sPatternFile = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, @"Benutzer\" + C_SEARCH_PATTERN_FILE);        
        private static CFilePatternList _theImpl = null;

        public CDontSaveAttachmentOption()
        {
            lock (_lockOnCreate)
            {
                // Built only once per process, so the option value at that moment fixes which list
                // all later instances use.
                if (null == _theImpl)
                {
                    if (OptionActive)
                    {
                        _theImpl = new CFilePatternList(TheSearchPatternFile);
                    }
                    else
                    {
                        _theImpl = new CFilePatternList();
                    }
                }
            }
        }
        public virtual bool matchFilename(string sFilename)
        {
            return _theImpl.matchFilename(sFilename);
        }
        public virtual string findPatternOf(string sFilename)
        {
            return _theImpl.findPatternOf(sFilename);
        }
        public static string TheSearchPatternFile
        {
            get { return _sPatternFile; }
        }
        public static bool OptionActive
        {
            get
            {
                if (0 == _iOptionActive)
                {
                    CIniFile ini = new CIniFile(CEPFFrameWork.getInstance().theSelvoLioEnv.RAEAkteBenutzerINI);
                    // 0 = true --> nicht verschluckte Anhänge löschen, 
                    _iOptionActive = (0 == ini.readValue("E-Akte", "SaveTechnicalAttachments", 1)) ? 2 : 1;
                }
                return _iOptionActive == 2;
            }
        }
    }
}
