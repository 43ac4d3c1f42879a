/*
 * Copies incoming files into an E-Fach folder under the EPF root and creates the folder when
 * needed. simpleAddFileToEFach copies only the file. addFileToEFach sends .msg and .emessage files
 * to addEMailFile, which extracts them in a temporary GUID subfolder and then moves the result up.
 * Every other file goes to addOrdinaryFile, which saves the envelope next to the copy. All methods
 * report success as a bool and log exceptions instead of throwing them.
 */
using System;
using System.IO;
using static talrevik.business.epostfach.core.DataLayer.CEPFDataConvention;
using talrevik.business.epostfach.core.DataLayer.ElementarData;

namespace talrevik.business.epostfach.core.Framework.Helper.EPFHelper
{
	public class CEPFFileReceiver
	{
		private static CEPFFrameWork _theFW = CEPFFrameWork.getInstance();

		public bool simpleAddFileToEFach(string sSourceFile,
																		 string sEFachID,
																		 string sReserved = "")
		{
			// Stays false when the source file is missing, when the E-Fach ID is null or empty, or
			// when any step throws.
			bool bRet = false;
			_theFW.funcIn(this);
			try
			{
				if (!File.Exists(sSourceFile))
				{
					_theFW.logErr(this, "File not found: {0}", sSourceFile);
					return bRet;
				}

				if (string.IsNullOrEmpty(sEFachID))
				{
					_theFW.logErr(this, "Unknown Empty E-Fach ID!");
					return bRet;
				}

				string sEPFDirectory = Path.Combine(CEPFDocDirectoryDef.TheEPFRootDir, sEFachID);
				if (!Directory.Exists(sEPFDirectory))
				{
					Directory.CreateDirectory(sEPFDirectory);
				}

				string sFileName = Path.GetFileName(sSourceFile);
				// The name that makeTargetFileName returns is used as the full destination path of
				// the copy.
				sFileName = CStaticMisc.makeTargetFileName(sEPFDirectory, sFileName);
				
				File.Copy(sSourceFile, sFileName);
				bRet = true;
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			finally
			{
				_theFW.funcOut(this, "{0}", bRet);
			}
			return bRet;
		}

		public bool addFileToEFach(string sSourceFile, string sEFachID, CIsoEnvelope isoEnv)
		{
			bool bRet = false;
			_theFW.funcIn(this, sSourceFile);
			try
			{
				if (!File.Exists(sSourceFile))
				{
					_theFW.logErr(this, "File not found: {0}", sSourceFile);
					return bRet;
				}

				if (string.IsNullOrEmpty(sEFachID))
				{
					_theFW.logErr(this, "Unknown Empty E-Fach ID!");
					return bRet;
				}

				// The extension is lowercased, so ".MSG" and ".msg" are routed the same way.
				string sExt = Path.GetExtension(sSourceFile).ToLower();
				if (".msg" == sExt || ".emessage" == sExt)
				{
					bRet = this.addEMailFile(sSourceFile, sEFachID, isoEnv);
				}
				else
				{
					bRet = this.addOrdinaryFile(sSourceFile, sEFachID, isoEnv);
				}
			}
			catch (Exception ex) 
			{
				_theFW.logErr(this, ex);
			}
			finally
			{
				_theFW.funcOut(this, sSourceFile);
			}
			return bRet;
		}

		protected bool addOrdinaryFile(string sSourceFile, string sEFachID, CIsoEnvelope isoEnv)
		{
			bool bRet = false;
			try
			{
				//create target folder if not exists...
				string sTargetFolder = Path.Combine(CEPFDocDirectoryDef.TheEPFRootDir, sEFachID);
				if (!Directory.Exists(sTargetFolder))
				{
					Directory.CreateDirectory(sTargetFolder);
				}

				// The source file name is kept as it is. File.Copy without overwrite throws if
				// that name already exists, and the catch then logs and calls kill.
				string sTargetFile = Path.Combine(sTargetFolder, Path.GetFileName(sSourceFile));
				CEPFFile theEPFFile = new CEPFFile(sTargetFile);
				try
				{
					//create the associated file extend directory. The file extenden will be store ther.
					theEPFFile.createFileExtendedDir();

					isoEnv.saveToFile(theEPFFile.sEnvelopeXmlFile);

					File.Copy(sSourceFile, sTargetFile);
					theEPFFile = null;

					//reported as successful
					bRet = true;
				}
				catch (Exception ex)
				{
					_theFW.logErr(this, ex);
					theEPFFile.kill();
				}
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}

			return bRet;
		}

		protected bool addEMailFile(string sSourceFile, string sEFachID, CIsoEnvelope isoEnv)
		{
			bool bRet = false;
			try
			{
				//create target folder
				string sEPFDir = Path.Combine(CEPFDocDirectoryDef.TheEPFRootDir, sEFachID);
				if (!Directory.Exists(sEPFDir))
				{
					Directory.CreateDirectory(sEPFDir);
				}

				// Each call gets a GUID subfolder, so extraction output from calls that run at the
				// same time with the same file name cannot collide.
				string sSubDir = Path.Combine(sEPFDir, Guid.NewGuid().ToString());
				Directory.CreateDirectory(sSubDir);	
				string sTargetFile = Path.Combine(sSubDir, Path.GetFileName(sSourceFile));
				CEPFFile theEPFFile = new CEPFFile(sTargetFile);

				bool bRet2 = false;
				try
				{
					//copy the original file into the target folder
					File.Copy(sSourceFile, sTargetFile);
						
					// The default case is reached only when this method is called directly with
					// another extension.
					switch (Path.GetExtension(sTargetFile).ToLower())
					{
						case ".msg":
							bRet2 = true;
							COutlookHelper theMOL = new COutlookHelper();
							// An extraction failure is only logged. bRet2 is already true, so the
							// file is still moved and success is reported.
							if (!theMOL.extractToEPFConvention(theEPFFile.sFilePath, theEPFFile, "preview.rtf"))
							{
								_theFW.logErr(this, theEPFFile.sNurDateiname + "  extraction error!");
							}
							break;

						case ".emessage":
							bRet2 = true;
							CEMessageHelper theOHI = new CEMessageHelper();
							if (!theOHI.extractToEPFConvention(theEPFFile.sFilePath, ""))
							{
								_theFW.logErr(this, theEPFFile.sNurDateiname + "  extraction error!");
							}
							break;

						default:
							bRet2 = false;
							//If erroneously called, last resolution
							bRet = this.addOrdinaryFile(sSourceFile, sEFachID, isoEnv);
							break;
					} // switch-part

					if (bRet2)
					{
						//rechange target file to intented file name
						theEPFFile.moveTo(sEPFDir);

						bRet = true;
					}
				}
				catch (Exception ex)
				{
					_theFW.logErr(this, ex);
					theEPFFile.kill();
				}
				finally
				{
					// The subfolder is deleted recursively whatever happened. If the delete
					// throws, the outer catch logs it and bRet keeps its value.
					Directory.Delete(sSubDir, true);
				}
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			return bRet;
		}
	}
}
