/*
 * Hides attachment files whose names match a pattern list, and finds which pattern matched. Every
 * instance shares one CFilePatternList, which the first constructor call builds under a lock. The
 * list is loaded from the pattern file only when the INI option turns hiding on; otherwise it is
 * built with no arguments.
 */
using System.IO;
using talrevik.business.epostfach.core.DataLayer.ElementarData;
using talrevik.central.global.definitions.configuration;

namespace talrevik.business.epostfach.core.Framework.Helper.EPFHelper
{
	public class CDontShowAttchmentOption
	{
		private static object _lockOnCreate = new object();

		/// <summary>
		/// Caches the INI switch as three states: 0 means not read yet, 1 means inactive and 2
		/// means active.
		/// </summary>
		private static int _iOptionActive = 0;
		private static string _sPatternFile = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, @"Benutzer\EakteHideFilePatterns.txt");
		private const string C_SEARCH_PATTERN_FILE = @"EakteHideFilePatterns.txt";

		private static CFilePatternList _theImpl = null;

		///////////////////////////
		public CDontShowAttchmentOption()
		{
			// The lock stops two threads that construct instances at the same time from each
			// building a list.
			lock(_lockOnCreate)
			{
				if (null == _theImpl)
				{
					if (CDontShowAttchmentOption.OptionActive)
						_theImpl = new CFilePatternList(TheSearchPatternFile);
					else
						_theImpl = new CFilePatternList();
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
			get
			{
				return CDontShowAttchmentOption._sPatternFile;
			}
		}

		public static bool OptionActive
		{
			get
			{
				if (0 == CDontShowAttchmentOption._iOptionActive)
				{
					CIniFile theRAIni = new CIniFile(CEPFFrameWork.getInstance().theSelvoLioEnv.RAEAkteBenutzerINI, 1024);
					// If ShowTechnicalAttachments is 0, the option becomes active (2). Any other
					// value, or a missing key (default 1), makes it inactive (1).
					CDontShowAttchmentOption._iOptionActive = 0 == theRAIni.readValue("E-Akte", "ShowTechnicalAttachments", 1) ? 2 : 1;
				}
				return 2 == CDontShowAttchmentOption._iOptionActive;
			}
		}
	}
}
