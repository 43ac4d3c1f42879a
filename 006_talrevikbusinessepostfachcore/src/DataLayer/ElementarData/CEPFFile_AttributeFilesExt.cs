/*
 * Manages typed attribute files kept in the document's description directory and the merged XFDF
 * preview PDFs built from them. Adding copies a file into the description directory under a
 * type-specific name and registers it in the owner document's temporary attribute-file list;
 * removing unregisters it. Merged previews are cached as "previewXFDF.#n.#m.pdf", named after the
 * numbers of the included types, so when an XFDF-capable attribute file or the base preview
 * changes the matching cached merges are deleted and getPreviewFileXFDF rebuilds them on demand.
 * Errors are logged against the owning document or, in cache cleanup, swallowed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;

using galvolin.bu.dms.Data;
using galvolin.bu.dms.Document.Misc;
using galvolin.common.@out.General;
using galvolin.common.ramain;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData {
	public partial class CEPFFile {
		/// <summary>
		/// The type is read from the attribute file's name by getAttrFileInfo.
		/// </summary>
		public void addAttributeFile(CEPFDocument docOwner,string sAttrFile) {
			DMSDocument.TAttributeFileInfo info = DMSDocument.getAttrFileInfo(sAttrFile);
			addAttributeFile(docOwner,sAttrFile,info);
		} // addAttributeFile
		
		public void addAttributeFile(CEPFDocument docOwner,string sAttrFile, DMSDocument.TAttributeFileType eType) {
			// Same as the overload above, but the caller's type replaces the one detected from the
			// name.
			DMSDocument.TAttributeFileInfo info = DMSDocument.getAttrFileInfo(sAttrFile);
			info.eType = eType;
			addAttributeFile(docOwner,sAttrFile,info);
		} // addAttributeFile

		public void addAttributeFile(CEPFDocument docOwner,string sAttrFile,DMSDocument.TAttributeFileInfo info) {
			try {
				if(!HasDescriptionDir) { createFileExtendedDir(); }
				
				// Must be read before addAttributeFileTmp below changes this type's slot; it
				// records whether a file of this type was already registered.
				bool bReplace = !(string.IsNullOrEmpty(docOwner.AsDMSDocumentFields.getAttributeFileTmp(info.eType)));
				string targetFile = DMSDocument.makeAttrFilenameFor(Path.GetFileName(sAttrFile),info);
				// Only the file name produced for this type is kept and placed in the description
				// directory; an existing file of that name is overwritten.
				targetFile = Path.Combine(sDescriptionDir,Path.GetFileName(targetFile));
				File.Copy(sAttrFile,targetFile,true);
				
				docOwner.AsDMSDocumentFields.addAttributeFileTmp(targetFile,info.eType,true);

				// An ISR parameter file marks the document as signed and as container of signed
				// documents, and sets the container flag on the parent container's owning document
				// when there is one.
				if(info.eType == DMSDocument.TAttributeFileType.ISRParameterFile) {
					docOwner.AsDMSDocumentFields.Signiert = true;
					docOwner.AsDMSDocumentFields.IsContainerOfSignedDocs = true;
					if(docOwner.TheParentContainer != null) {
						docOwner.TheParentContainer.TheParent.AsDMSDocumentFields.IsContainerOfSignedDocs = true;
					} // if 
				} else {
					// Cached merges are dropped only when an existing XFDF file is replaced; a
					// newly added type changes the type list and so the cache file name, so old
					// merges cannot be mistaken for the new one.
					if(DMSDocument.isValidXFDFAttrFileType(info.eType) && bReplace) {
						/* da wir einen XFDF Anmerkungstyp Attributdatei hinzugefuegt haben, koennen wir nun ggf eine mit
						 * diesem Anmerkungstypen (responsibil fuer spezielle extra Abschnitte im Preview-Dokument) haben.
						 * Dann muessen wir diese durch die neue Attributdatei ersetzen, indem wir die alte loeschen
						*/
						deleteAllPreviewFileXFDF(info.eType);
					} // if
				}				
			} catch(Exception ex) {
				CEPFFrameWork.getInstance().logErr(docOwner,ex);
			} // try
		} // addAttributeFile

		public void removeAttributeFile(CEPFDocument docOwner, DMSDocument.TAttributeFileType eType) {
			// Cached merges that include this type are deleted too, so the next getPreviewFileXFDF
			// rebuilds without it.
			docOwner.AsDMSDocumentFields.removeAttrFileTmp(eType);			
			if(DMSDocument.isValidXFDFAttrFileType(eType)) { deleteAllPreviewFileXFDF(eType); }
		} // removeAttributeFile
		
		public void removeAllAttributeFile(CEPFDocument docOwner) {
			docOwner.AsDMSDocumentFields.removeAllAttributeFilesTmp();
			deleteAllPreviewFileXFDF();
		} // removeAllAttributeFile

		public string getAttributeFile(CEPFDocument docOwner, DMSDocument.TAttributeFileType eType) {
			return docOwner.AsDMSDocumentFields.getAttributeFileTmp(eType);
		} // getAttributeFile
		
		/// <summary>
		/// Rebuilds the registration from what is on disk: every file matching the generic
		/// attribute-file pattern is registered under the type derived from its name.
		/// </summary>
		public void loadAttributeFilesOnDocInit(CEPFDocument docOwner) {
			try {
				if(!this.HasDescriptionDir) { return; }
			
				string sPattern = DMSDocument.getAttrFileSearchPattern(DMSDocument.TAttributeFileType.Unknown);
				CFileGrabber aFileGrabber = new CFileGrabber(this.sDescriptionDir,sPattern);
				aFileGrabber.start();
				foreach(string sAttrFile in aFileGrabber) {
					DMSDocument.TAttributeFileInfo fInfo = DMSDocument.getAttrFileInfo(sAttrFile);
					docOwner.AsDMSDocumentFields.addAttributeFileTmp(sAttrFile,fInfo.eType,true);
				} // foreach
			} catch(Exception ex) {
				CEPFFrameWork.getInstance().logErr(docOwner,ex);
			} // try
		} // loadAttributeFilesOnDocInit

		public List<string> getAllAttrFiles() {
			List<string> result = new List<string>();
			// An empty list, not null, when the description directory is missing.
			if(!this.HasDescriptionDir) { return result; }
			
			string sPattern = DMSDocument.getAttrFileSearchPattern(DMSDocument.TAttributeFileType.Unknown);
			return new CFileGrabber(this.sDescriptionDir,sPattern).ToList<string>();
		} // getAllAttrFiles


		/// <summary>
		/// Example: with registered types 3 and 5, the name is "previewXFDF.#3.#5.pdf" and an
		/// existing file is returned as is; otherwise a PDF base preview is merged with those files
		/// into that name, a failed merge falls back to the base preview, a non-PDF base preview
		/// starts asynchronous preview creation and is returned for now, and no valid types returns
		/// the base preview.
		/// </summary>
		public string getPreviewFileXFDF(CEPFDocument docOwner, DMSDocument.TAttributeFileType[] arrTypes) {
			string previewFile = string.Empty;
			try {
				// ******************************************************************
				// Calculate valid types and calculate filename
				IEnumerable<DMSDocument.TAttributeFileType> lstValidTypes = makeValidTypeList(arrTypes,docOwner);
				previewFile = createDefaultXFDFPreviewFilename(lstValidTypes);
				if(File.Exists(previewFile)) { return previewFile; }

				// ********************************
				// not found - do the merging
				string sMainPreviewFileTmp = this.getPreviewFile();
				if(!string.IsNullOrEmpty(previewFile)) {
					if(Path.GetExtension(sMainPreviewFileTmp).ToLower() == ".pdf") {
						previewFile = DMSDocument.mergeXFDFAttrFilesTo(docOwner.AsDMSDocumentFields,sMainPreviewFileTmp,lstValidTypes.ToArray(),previewFile);
						if(!File.Exists(previewFile)) { previewFile = sMainPreviewFileTmp; }
					} else {
						docOwner.createPreviewAsyncIfNeeded();
						previewFile = sMainPreviewFileTmp;
					} // if - file
				} else { 
					previewFile = sMainPreviewFileTmp;
				} // if - empty target - no anmerkungen 
			} catch(Exception ex) {
				CEPFFrameWork.getInstance().logErr(this,ex);
			} // try
			CEPFFrameWork.getInstance().logInfo("Result: {0}",previewFile.RANoNothing());
			return previewFile;
		} // getPreviewFileXFDF


		// ***********************************************************************
		private IEnumerable<DMSDocument.TAttributeFileType> makeValidTypeList(DMSDocument.TAttributeFileType[] arrTypes, CEPFDocument docOwner) {
			IEnumerable<DMSDocument.TAttributeFileType> src;
			// A null or empty request means all supported XFDF types; otherwise only the requested
			// types that are XFDF-capable. The final filter keeps types with a registered file,
			// and because Where is deferred that filter runs again on each enumeration (Count,
			// foreach, ToArray).
			if(arrTypes == null || arrTypes.Length == 0) {
				src = DMSDocument.AllSupportedXFDFAttributeTypes;
			} else {
				src = arrTypes.Where(t=>DMSDocument.isValidXFDFAttrFileType(t));
			} // if - all types
			// ***********************************
			// the attribute files have to exist
			return src.Where(eType=>!string.IsNullOrEmpty(this.getAttributeFile(docOwner,eType)));			
		} // makeValidTypeList

		/// <summary>
		/// The name follows the order of the list, so [5,3] gives "previewXFDF.#5.#3.pdf" and is
		/// cached separately from [3,5]; returns null when there are no types, which
		/// getPreviewFileXFDF treats as "no merge".
		/// </summary>
		private string createDefaultXFDFPreviewFilename(IEnumerable<DMSDocument.TAttributeFileType>lstValidTypes) {
			string sResult = null;
			if(lstValidTypes != null && lstValidTypes.Count() > 0) {
				if(!this.HasDescriptionDir) { this.createFileExtendedDir(); }
				string sTypeListPart = string.Empty;
				foreach(DMSDocument.TAttributeFileType eType in lstValidTypes) { sTypeListPart += string.Format(".#{0}",(int)eType); }
				sResult = Path.Combine(this.sDescriptionDir,"previewXFDF"+sTypeListPart+".pdf");
			} // if
			return sResult;
		} // createDefaultXFDFPreviewFilename

		void deleteAllPreviewFileXFDF(DMSDocument.TAttributeFileType eType = DMSDocument.TAttributeFileType.Unknown) {
			try {
				string sPattern = string.Empty;
				if(!this.HasDescriptionDir) { return; }
				// Unknown removes every cached merge; a specific type uses "previewXFDF*.#n*.pdf",
				// which for type 1 also matches names containing "#12".
				if(eType == DMSDocument.TAttributeFileType.Unknown) {
					sPattern = "previewXFDF.*.pdf";
				} else { 
					sPattern = string.Format("previewXFDF*.#{0}*.pdf",(int)eType);
				} 
				CFileGrabber aFileGrabber = new CFileGrabber(this.sDescriptionDir,sPattern);
				// Full paths are requested so KillFile gets usable paths; any error ends the
				// cleanup silently.
				aFileGrabber.start(addDirectoryToFilname : true);
				foreach(string curr in aFileGrabber) {
					FileSystem.KillFile(curr);
					CEPFFrameWork.getInstance().logInfo(this,curr);
				} // foreach
			} catch(Exception) {
			} // try
		} // deleteAllPreviewFileXFDF
	} // class CEPFFile - AttributeFilesExt
} // talrevik.business.epostfach.core.DataLayer.ElementarData
