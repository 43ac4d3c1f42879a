/*
 * Maps DMS folder IDs to folder names in two ways. Each instance walks the folder tree under its
 * file number once at construction and records every folder in a two-key map (ID and name) that
 * answers getID and getName. Static helpers share a process-wide cache filled lazily by getUOName,
 * and parseUONameToID resolves a backslash-separated name path to a folder ID by descending
 * through children case-insensitively. An empty string means "not found" throughout.
 */
using System;
using System.Collections.Generic;

using galvolin.bu.dms.Data;

using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData {
	public class CUnterordner : DMSDocumentFolder {
		private CDoubleKeyMap<string,string,DMSDocumentFolder> _theFolderMap;
	
		// ********************************************************************
		public CUnterordner(CAktenNr aktenNr) : base(aktenNr) { 
			_theFolderMap = new  CDoubleKeyMap<string,string,DMSDocumentFolder>();
			initMap(this);
		} // CUnterordner
		
		private static CDoubleKeyMap<string,string,string> _theFolderCache = new  CDoubleKeyMap<string,string,string>();
		public static string getUOID(string sUOName) {
			string result = "";
			// Reads only the cache, so a name is found only after getUOName has resolved its ID
			// earlier.
			if(_theFolderCache.ContainsKey2(sUOName)) { result = _theFolderCache.getKey1(sUOName); }
			return result;
		} // getUOID

		public static string getUOName(string sID) {
			string result = "";
			// On a cache miss the folder is loaded by ID and cached only if it has a name, so
			// unknown IDs are looked up again on every call; the name is stored both as second key
			// and as value.
			if(_theFolderCache.ContainsKey(sID)) { 
				result = _theFolderCache.getKey2(sID); 
			} else {
				DMSDocumentFolder curr = new DMSDocumentFolder(sID);
				if(!string.IsNullOrEmpty(curr.Name)) {
					result = curr.Name;
					_theFolderCache.Add(sID,result,result);
				} // valid name. 
			}
			return result;
		} // getUOName
		
		public static string parseUONameToID(string sFullPath, DMSDocumentFolder context) {
			string sResult = "";
			// Empty segments are dropped, so leading, trailing or doubled backslashes do not
			// matter.
			string[] arrPath = sFullPath.Split(new char[] {'\\'}, System.StringSplitOptions.RemoveEmptyEntries);
			if((arrPath.Length == 0) || (context == null)) { return sResult; }

			DMSDocumentFolderCollection aColl = context.GetChildren();
			if(aColl == null) { return sResult; }

			// Example: "A\B" finds the child named "a" in any case, then recurses with "\B" below
			// it; the result is the ID of the last segment, and "" if any segment is not found,
			// because the recursive result replaces the partial one.
			string toFind = arrPath[0].ToLower();
			foreach(DMSDocumentFolder curr in aColl) {
				if(curr.Name.ToLower().Equals(toFind)) {
					sResult = curr.ID; 
					string sRest = string.Empty;
					for(int i=1;i < arrPath.Length;i++) { sRest +="\\"+arrPath[i]; }
					if(sRest.Length <= 0) { break; }
					sResult = parseUONameToID(sRest,curr);
					break;
				} // if
			} // foreach
			return sResult;
		} // parseUONameToID
 
		/// <summary>
		/// Captured once for the type and used for error logging by every instance.
		/// </summary>
		protected static CEPFFrameWork _theFrameWork = CEPFFrameWork.getInstance();
		public string getID(string sUOName) { 
			string result = "";
			if(_theFolderMap.ContainsKey2(sUOName)) { result = _theFolderMap.getKey1(sUOName); }
			return result;
		} // getID

		public string getName(string sID) { 
			string result = "";
			if(_theFolderMap.ContainsKey(sID)) { result = _theFolderMap.getKey2(sID); }
			return result;
		} // getName
		
		private void initMap(DMSDocumentFolder currNode) {
			try {
				// GetChildren is called before the visited check below, so a folder seen twice is
				// still queried for its children.
				List<DMSDocumentFolder> lstChildren = currNode.GetChildren();
				// ********************************************
				// Make sure that we go through the tree once!
				if(_theFolderMap.ContainsKey(currNode.ID) || _theFolderMap.ContainsKey2(currNode.ID)) { return; }
				
				// ********************************************
				// Add current
				_theFolderMap.Add(currNode.ID,currNode.Name,currNode);

				// ********************************************
				// nothing more to do?
				if(lstChildren == null) { return; } 
				// ********************************************
				// walk the childrens
				foreach(DMSDocumentFolder curr in lstChildren) {
					initMap(curr);
				} // foreach  
			} catch(Exception ex) {
				_theFrameWork.logErr(this,ex);
			} // try
		}
	} // CUnterordner 
} // talrevik.business.epostfach.core.DataLayer.ElementarData
