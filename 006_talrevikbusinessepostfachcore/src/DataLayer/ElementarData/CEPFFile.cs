/*
 * Wraps one document file on disk and derives from its full path a set of related locations: a
 * per-document description directory, an attachment directory, an envelope XML file, an old info
 * .dat file beside the document and a serialized .dat copy in a ".Serialized" subfolder.
 * setNewFile, moveTo and the SerializedFilepath setter store a new path and then call
 * extractFilePath, which recomputes every derived path and creates the serialized folder if it is
 * missing; any new assignment to _sFilePath must be followed by that call or the derived paths go
 * stale. An optional preview file path falls back to the document itself. kill and moveTo delete
 * or relocate the document together with its derived files, and most file errors are logged
 * through the framework singleton instead of being thrown.
 */
using System;
using System.IO;

using galvolin.common.@out.General;


using galvolin.bu.dms.Data;

using galvolin.common.ramain;

using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData {
	public partial class CEPFFile {	
		// *****************************************************************************************************************************************
		// 		Construction 
		// *****************************************************************************************************************************************
		public CEPFFile(string sFilePath) {
			// Runs extractFilePath at once, so constructing an instance can create the .Serialized
			// directory beside the path even if the document itself does not exist.
			setNewFile(sFilePath);
		}

		/// <summary>
		/// Checks the disk on every call and caches nothing, so the answer can change between
		/// calls.
		/// </summary>
		public bool IsValid {
			get { return File.Exists(this.sFilePath); }
		} // IsValid

		// *****************************************************************************************************************************************
		// 		Properties 
		// *****************************************************************************************************************************************
		private CIsoEnvelope _theIsoEnvelope;
		
		private string _sFilePath = "";
		private string _sNurPfad = "";
		private string _sNurDateiname = "";
		private string _sExtension = "";

		public string sFilePath {
			get { return _sFilePath; }
		} // sFilePath
		
		public string sNurPfad {
			get { return _sNurPfad; }
		} // sNurPfad

		public string sNurDateiname {
			get { return _sNurDateiname; }
		} // sNurDateiname

		public string sExtension {
			get { return _sExtension; }
		} // sExtension
		


		/// <summary>
		/// Each timestamp is read from the file system on every access; for a missing file the
		/// System.IO getters return a fixed default time rather than throwing.
		/// </summary>
		public DateTime LastChangeDate {
			get { return System.IO.File.GetLastWriteTime(sFilePath); }
		} // LastChangeDate

		public DateTime CreationDate {
			get { return System.IO.File.GetCreationTime(sFilePath); }
		} // CreationDate

		public DateTime LastAccessDate {
			get { return System.IO.File.GetLastAccessTime(sFilePath); }
		} // LastAccessDate

		/// <summary>
		/// Unknown doubles as the "not yet detected" marker, so if RAFileHelper itself answers
		/// Unknown, detection runs again on every access.
		/// </summary>
		FileType _fType = FileType.Unknown;
		public FileType TheRAFileType {
			get {
				if(_fType == FileType.Unknown) { 
					_fType = RAFileHelper.GetFileType(sFilePath,""); 
				} 
				return _fType;
			}
		} // TheRAFileType

		/// <summary>
		/// Overrides detection; passing FileType.Unknown makes the next TheRAFileType access detect
		/// the type again.
		/// </summary>
		public void setRAFileTypeExplicit(FileType ft) { _fType = ft; }

		
		// *****************************************************************************************************************************************
		// Description directory and related stuff on a per document base 
		private string _sDescriptionDir = "";
		/// <summary>
		/// The directory path comes from extractFilePath; existence is checked on disk at each
		/// call, which is how createFileExtendedDir decides whether to create it.
		/// </summary>
		public bool HasDescriptionDir {
			get {	
				return Directory.Exists(_sDescriptionDir); 
			}
		} // HasDescriptionDir

		public string sDescriptionDir {
			get {	
				return _sDescriptionDir; 
			}
		} // sDescriptionDir
				
		private string _sEnvelopeXmlFile = "";
		public bool HasEnvelopeXmlFile {
			get {	
				return File.Exists(this.sEnvelopeXmlFile); 
			}
		} // HasEnvelopeXmlFile

		public string sEnvelopeXmlFile {
			get { return _sEnvelopeXmlFile; }
		} // 	sEnvelopeXmlFile

		private string _sAttachmentDir = "";
		public bool HasAttachmentDir {
			get {
				return System.IO.Directory.Exists(this.sAttachmentDir);
			}
		} // HasAttachmentDir

		public string sAttachmentDir {
			get { return _sAttachmentDir; }
		} // 	sAttachmentDir

		/// <summary>
		/// Holds "&lt;name&gt;_&lt;ext&gt;.dat" in the document's own folder, e.g. "Brief_pdf.dat"
		/// for "Brief.PDF"; kill deletes it along with the document.
		/// </summary>
		private string _sEPFIInfoDat = "";
		public string sOldEPFInfoDatFile {
			get { return _sEPFIInfoDat; }
		} // 	sOldEPFInfoDatFile

		private string _sSerializedDir = "";
		private string _sSerializedFile = "";
		private string _sSerializeFileNameOnly = "";
		public string sSerializedDir {
			get { return _sSerializedDir; }
		} // 	sSerializedDir
		
		public string sSerializedFile {
			get { return _sSerializedFile; }
		} // 	sSerializedFile

		public string sSerializedFileNameOnly {
			get { return _sSerializeFileNameOnly; }
		} // 	sSerializedFileNameOnly

		private bool _bCanSerialize = true;
		public bool CanSerialize {
			get { return _bCanSerialize; }
			set { _bCanSerialize = value; }
		} // CanSerialize

		/// <summary>
		/// True only while the serialized .dat exists in the .Serialized folder; moveTo uses this
		/// to decide whether that file has to travel with the document.
		/// </summary>
		public bool CanDeserialize {
			get { return File.Exists(_sSerializedFile); }
		} // 	CanDeserialize

		// *****************************************************************************************************************************************
		// 		Methods
		// *****************************************************************************************************************************************
		public void setNewFile(string sFilePath) {
			// Only the path and its derived fields change here; a cached file type, envelope
			// object or preview path from the previous file is kept.
			_sFilePath = sFilePath;
			extractFilePath();
		}

		public bool FileExists() {
			return File.Exists(_sFilePath);
		} // FileExists

		public bool seemsToBeAnAttachment() {
			// Matches the word anywhere in the directory part, case-insensitively with
			// current-culture rules, so "C:\Attachments2\x.pdf" also counts.
			return (this.sNurPfad.IndexOf("attachments",StringComparison.CurrentCultureIgnoreCase) >= 0);
		} // seemsToBeAnAttachment


		/// <summary>
		/// Creates the description directory first and the attachment directory second, re-checking
		/// each on disk; returns false if either is still missing or an exception occurs, and the
		/// finally block pairs every funcIn with funcOut even on the early returns.
		/// </summary>
		public bool createFileExtendedDir() {
			CEPFFrameWork NextGenAppDataModel = CEPFFrameWork.getInstance();
			NextGenAppDataModel.funcIn(this,sFilePath);
 			bool bResult = false;
			try {
				if(!this.HasDescriptionDir){
					System.IO.Directory.CreateDirectory(this.sDescriptionDir);
					if(!this.HasDescriptionDir) {
						NextGenAppDataModel.logErr(this,"{0} kann nicht erstellt werden!",this.sDescriptionDir);
						return bResult;
					}
				};
				if(!this.HasAttachmentDir){
					System.IO.Directory.CreateDirectory(this.sAttachmentDir);
					if(!this.HasAttachmentDir) {
						NextGenAppDataModel.logErr(this,"{0} kann nicht erstellt werden!",this.sAttachmentDir);			
						return bResult;
					}
				};
				bResult = true;
			} catch(Exception ex) {
				NextGenAppDataModel.logErr(this,ex);
			} finally {
				NextGenAppDataModel.funcOut(this,sFilePath);
			}
			return bResult;
		} // createFileExtendedDir
		
		private string _sPreviewFile = "";
		public bool hasPreviewFile() {
			return (!string.IsNullOrEmpty(_sPreviewFile));
		} // hasPreviewFile

		/// <summary>
		/// The copy goes to the target's fixed preview.pdf without overwrite, so an existing target
		/// preview makes File.Copy throw and the error is swallowed; the target's own preview path
		/// field is not set by this call.
		/// </summary>
		public void copyPreviewFileIfAnyFor(CEPFFile targetEPFFile) {
			try { 
				if(hasPreviewFile()) {
					// *********************************************************************************************
					// if the source file has a preview file we have to copy it to the serialized preview directory
					string targetPreview = targetEPFFile.createDefaultPreviewFilename();
					File.Copy(this._sPreviewFile,targetPreview);
				}
			} catch(Exception) {
			} // try
		} // copyPreviewFileIfAnyFor      

		public void killPreviewFile() {
			if(this.hasPreviewFile()) {
				// The field is cleared before the delete so this object no longer refers to the
				// preview even if deleting fails.
				string toKill = this._sPreviewFile;
				this._sPreviewFile = string.Empty;
				FileSystem.KillFile(toKill);
			} // if
		} // killPreviewFile

		public string createDefaultPreviewFilename() {
			// Creating the directories is a side effect of asking for the name, so the returned
			// path can be written to at once.
			this.createFileExtendedDir();
			string previewFilename = Path.Combine(sDescriptionDir,"preview.pdf");
			return previewFilename;
		} // createDefaultPreviewFilename

		public string getPreviewFile() {
			// With no preview set, the document itself serves as its preview, so callers always
			// receive a path.
			if(string.IsNullOrEmpty(_sPreviewFile)) { return sFilePath; }
			return _sPreviewFile;
		} // getPreviewFile

		public void setPreviewFile(string sPreviewFile) { 
			// Any merged previewXFDF*.pdf files were built from the old preview, so all of them
			// are deleted; a null argument throws here before anything is stored.
			_sPreviewFile = sPreviewFile.Clone().ToString();
			deleteAllPreviewFileXFDF();
		} // setPreviewFile

		public CIsoEnvelope getIsoEnvelope() {
			// Built lazily from the envelope path current at first call; after moveTo or
			// setNewFile the cached object still points at the old path until discardIsoEnvelope
			// is called.
			if(_theIsoEnvelope == null) { _theIsoEnvelope = new CIsoEnvelope(this.sEnvelopeXmlFile); } 
			return _theIsoEnvelope;
		} // getIsoEnvelope

		public void discardIsoEnvelope() {
			if(_theIsoEnvelope != null) { _theIsoEnvelope.Dispose(); }
			_theIsoEnvelope = null;
		} // discardIsoEnvelope

		/// <summary>
		/// Copies every file of this description directory into the target's, skipping names
		/// already present there; the target's description directory has to exist already,
		/// otherwise the copy throws and the error is logged.
		/// </summary>
		public void copyDescriptionDataTo(CEPFFile target) {
			try { 
				if(!this.HasDescriptionDir) { return; }
		
				CFileGrabber theDucoDocGrabber = new CFileGrabber();
				theDucoDocGrabber.TheDirectory = this.sDescriptionDir;
				theDucoDocGrabber.TheGrabPattern = "*.*";
				theDucoDocGrabber.start();
				foreach(string sFile in theDucoDocGrabber) {
					string sNurDateiname = System.IO.Path.GetFileName(sFile);
					string outFile = System.IO.Path.Combine(target.sDescriptionDir,sNurDateiname);
					if(!System.IO.File.Exists(outFile)) {
						System.IO.File.Copy(sFile,outFile,true);
					}
				} // foreach
				// tmpTargetFile is where the loop above put the source preview when it lives in
				// the description directory; a target without a preview adopts that copy,
				// otherwise the copy is moved onto the target's existing preview path.
				string sSourcePreview = this._sPreviewFile;
				string sTargetPreview = target._sPreviewFile;
				if(System.IO.File.Exists(sSourcePreview)) {
					string tmpTargetFile = System.IO.Path.Combine(target.sDescriptionDir,System.IO.Path.GetFileName(sSourcePreview));
					if((string.IsNullOrEmpty(sTargetPreview))) {
						target.setPreviewFile(tmpTargetFile);
					} else {
						System.IO.File.Move(tmpTargetFile,sTargetPreview);
					}
				}
			} catch(Exception ex) {
				CEPFFrameWork.getInstance().logErr(this,ex);
			} // try
		} // copyDescriptionDataTo

		public void kill() {
			try { 
				// For .msg documents the sibling .txt and .pdf with the same base name are deleted
				// as well.
				if(string.Compare(this.sExtension,".msg",true) == 0) {
					string sTXTFile = System.IO.Path.ChangeExtension(this.sFilePath,".txt");
					string sPDFFile = System.IO.Path.ChangeExtension(this.sFilePath,".pdf");
					FileSystem.KillFile(sTXTFile);
					FileSystem.KillFile(sPDFFile);
				}
				// Deletion stops at the first exception, which is logged; the description
				// directory is deleted recursively, last.
				FileSystem.KillFile(this.sFilePath);
				FileSystem.KillFile(this.sSerializedFile);
				FileSystem.KillFile(this.sOldEPFInfoDatFile);
				if(this.HasDescriptionDir) {
					System.IO.Directory.Delete(this.sDescriptionDir,true);
				}
			} catch(Exception ex) {
				CEPFFrameWork.getInstance().logErr(this,ex);
			} // try
		} // kill

		/// <summary>
		/// Moves the description directory, then the serialized copy, then the document itself, and
		/// only then re-derives all paths; if a step throws, earlier moves stay done and the object
		/// keeps its old path.
		/// </summary>
		public void moveTo(string sTargetDir) {
			try { 
				if(!System.IO.Directory.Exists(sTargetDir)) { System.IO.Directory.CreateDirectory(sTargetDir); }
				string sTarget = string.Empty;
				if(this.HasDescriptionDir) {
					DirectoryInfo theDucoDocDir = new DirectoryInfo(this.sDescriptionDir); 
					sTarget = System.IO.Path.Combine(sTargetDir,CEPFDataConvention.CEPFDocDirectoryDef.docSubDir(this.sNurDateiname));
					System.IO.Directory.Move(theDucoDocDir.FullName,sTarget);
				}
				if(this.CanDeserialize) {
					string sSerializedTargetDir = System.IO.Path.Combine(sTargetDir,CEPFFile.TheSerializedSubDir);
					if(!System.IO.Directory.Exists(sSerializedTargetDir)) { System.IO.Directory.CreateDirectory(sSerializedTargetDir); }
					sTarget = System.IO.Path.Combine(sSerializedTargetDir,sSerializedFileNameOnly);

					System.IO.File.Move(this.sSerializedFile,sTarget);
				}
				// makeTargetFileName chooses the final name in the target directory, which can
				// differ from sNurDateiname.
				sTarget = CStaticMisc.makeTargetFileName(sTargetDir,this.sNurDateiname);
				System.IO.File.Move(this.sFilePath,sTarget);
				// The path is updated only after the move succeeded, so the object keeps pointing
				// at an existing file.
				this._sFilePath = sTarget;
				extractFilePath();
			} catch(Exception ex) {
				CEPFFrameWork.getInstance().logErr(this,ex);
			} // try
		} // moveTo

		/// <summary>
		/// Worked example for "C:\in\Brief.PDF": name "Brief.PDF", folder "C:\in", extension
		/// ".pdf", info file "C:\in\Brief_pdf.dat", serialized file
		/// "C:\in\.Serialized\Brief_pdf.dat"; a path without extension such as "Readme" yields
		/// "Readme_.dat".
		/// </summary>
		private void extractFilePath() {
                    _sNurDateiname = Path.GetFileName(_sFilePath);
                    _sNurPfad = Path.GetDirectoryName(_sFilePath);
                    _sExtension = Path.GetExtension(_sFilePath).ToLower();
 		    _sDescriptionDir = CEPFDataConvention.CEPFDocDirectoryDef.docSubDir(_sFilePath);
		    _sAttachmentDir = CEPFDataConvention.CEPFDocDirectoryDef.attachmentDir(_sFilePath);
		    _sEnvelopeXmlFile = CEPFDataConvention.CEPFFileNameDef.isoEnvelopeFile(_sFilePath);

		    // Cutting by the extension's length works even though _sExtension was lowercased,
		    // since lowering keeps the length of the original suffix here.
		    string sNameOnly = _sNurDateiname.Substring(0,_sNurDateiname.Length-_sExtension.Length);
		    sNameOnly = sNameOnly + "_" + (_sExtension.Length == 0 ? "" : _sExtension.Substring(1))+".dat";
		    _sEPFIInfoDat =Path.Combine(_sNurPfad,(sNameOnly));
		    _sSerializedDir = Path.Combine(sNurPfad,TheSerializedSubDir);
		    _sSerializedFile = Path.Combine(_sSerializedDir,sNameOnly);
		    _sSerializeFileNameOnly = sNameOnly.ToString();
		    // Any (re)pointing of the object therefore creates the .Serialized folder on disk as a
		    // side effect.
		    if(!System.IO.Directory.Exists(_sSerializedDir)) { Directory.CreateDirectory(_sSerializedDir); } 
		} // extractFilePath

		/// <summary>
		/// Leaves every path empty; derived paths exist only after SerializedFilepath is assigned.
		/// </summary>
		public CEPFFile() { }
		protected string SerializedFilepath {
			get { return this.sFilePath; }
			set {
				// A null or empty value keeps the current path but still normalizes it to a full
				// path and recomputes every derived field.
				this._sFilePath = System.IO.Path.GetFullPath(string.IsNullOrEmpty(value) ? this.sFilePath : value);
				extractFilePath();
			}
		}

		// ########################################################################################
		private static string TheSerializedSubDir = ".Serialized";
	} // CEPFFile
} // talrevik.business.epostfach.core.DataLayer.ElementarData
