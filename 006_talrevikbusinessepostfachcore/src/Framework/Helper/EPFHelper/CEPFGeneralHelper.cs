/*
 * Static helpers for E-Fach counts and settings. The two count methods share one
 * CEPFCounterService, created on first use, and read cached numbers. isAnyFileInEPF and
 * __getFileCountContainingIn scan the folders directly instead. epfINISwitchValueInOtherEFach
 * rewrites one INI value in the settings files of other E-Fach entries. The count methods swallow
 * errors and return 0 or false.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using static talrevik.business.epostfach.core.DataLayer.CEPFDataConvention;
using talrevik.central.routines.CPFileDirSystemHelper;
using talrevik.business.epostfach.core.DataLayer.ElementarData;

namespace talrevik.business.epostfach.core.Framework.Helper.EPFHelper
{
	public class CEPFGeneralHelper
	{
		/// <summary>
		/// Created on first use and never disposed here. Its own process-exit handler stops it.
		/// </summary>
		private static CEPFCounterService __cEPFCounterService = null;

		/// <summary>
		/// Matches names that end in two digits.
		/// </summary>
		private static string _theRegexEPFIDPartOnly = "[0-9]{2}$";
		private static string _theRegexNotFilter = CEPFFileNameDef.TheNotEPFDocRegexDef;

		public CEPFGeneralHelper()
		{
		}
		
		public static int getFileCountContainingIn(string sEPFID, bool bCheckAccessRight)
		{
			int iRet = 0;
			try
			{
				if (null == CEPFGeneralHelper.__cEPFCounterService)
					CEPFGeneralHelper.__cEPFCounterService = new CEPFCounterService();

				iRet = CEPFGeneralHelper.__cEPFCounterService.getFileCountContainingIn(sEPFID, bCheckAccessRight);
			}
			catch (Exception)
			{
			}
			return iRet;
		}

		public static int getWholeFileCountInEPF(bool bCheckAccessRight)
		{
			int iRet = 0;
			try
			{
				if (null == CEPFGeneralHelper.__cEPFCounterService)
					CEPFGeneralHelper.__cEPFCounterService = new CEPFCounterService();

				iRet = CEPFGeneralHelper.__cEPFCounterService.getWholeFileCountInEPF(bCheckAccessRight);
			}
			catch (Exception)
			{
			}
			return iRet;
		}

		public static bool isAnyFileInEPF(bool bCheckAccessRight)
		{
			int iRet = 0;
			try
			{
				// Grabs the directories under the EPF root whose names match the two-digit regex.
				CFileGrabber theFileGrabber = new CFileGrabber(CEPFDocDirectoryDef.TheEPFRootDir, "*.*", _theRegexEPFIDPartOnly, string.Empty);
				theFileGrabber.startGrabDir();
				foreach (string s in theFileGrabber)
				{
					string sTmp = Path.GetFileNameWithoutExtension(s);
					// Only names of exactly two characters count. "07" is used, while "107"
					// matches the regex but is skipped.
					if (2 == sTmp.Length)
					{
						iRet += CEPFGeneralHelper.__getFileCountContainingIn(sTmp, bCheckAccessRight);
					}

					// The scan stops at the first folder that holds a file, so the result only
					// answers yes or no.
					if (0 < iRet)
						break;
				}
			}
			catch (Exception)
			{
			}
			return (0 < iRet);
		}

		public static int __getFileCountContainingIn(string sEPFID, bool bCheckAccessRight)
		{
			int iRet = 0;
			try
			{
				// Counts every file that does not match the not-a-document regex. Unlike the
				// counter service, no canAcceptFile filter is applied. A denied folder counts as
				// 0.
				CFileGrabber theFileGrabber = new CFileGrabber(Path.Combine(CEPFDocDirectoryDef.TheEPFRootDir,sEPFID), "*.*", string.Empty, _theRegexNotFilter);
				
				//check access right
				if (false == bCheckAccessRight ||
						true == CEPFUserAccessRights.TheCurrentUser.hasRightTo(sEPFID))
				{
					theFileGrabber.start();
					iRet = theFileGrabber.Count;
				}
			}
			catch (Exception)
			{
			}
			return iRet;
		}

		public static List<string> epfINISwitchValueInOtherEFach(string reqEFachID,
																														 string sINISection,
																														 string sINIEntry,
																														 bool bStopAtFirstFound,
																														 string sToSwitchValue,
																														 string sToSetValue,
																														 string sDefaultValue="")
		{
			List <string> lRet =new List <string>();

			string regExpFiles = CEPFDocDirectoryDef.TheEPFDataSubDir;

			string efSettingIniSearchPattern = CEPFFileNameDef.efSettingIniSearchPattern;
			CEPFFileNameDef.efSettingIni(reqEFachID);
			CFileGrabber theFileGrabber = new CFileGrabber
																					{
																						TheGrabPattern = efSettingIniSearchPattern,
																						TheDirectory = regExpFiles,
																						TheRegexNotFilter = $@"((.)*\\(?i)(settings_{reqEFachID}\.ini))"
																					};
			theFileGrabber.start();
			foreach (string entry in theFileGrabber)
			{
				CIniFile eFachSetting = new CIniFile(entry, 1024);
				// A missing entry reads as sDefaultValue. When that equals sToSwitchValue, a file
				// without the entry gets the new value written.
				if (eFachSetting.readValue(sINISection, sINIEntry, sDefaultValue).Equals(sToSwitchValue))
				{
					eFachSetting.writeValue(sINISection, sINIEntry, sToSetValue);
					lRet.Add(entry);
					// With bStopAtFirstFound, at most one file is changed. The list returns the
					// paths of the files that were changed.
					if (bStopAtFirstFound) break;
				}
			}
			return lRet;
		}
	}
}
