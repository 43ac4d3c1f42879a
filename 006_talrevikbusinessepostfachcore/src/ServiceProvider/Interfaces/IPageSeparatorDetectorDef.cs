/*
 * Defines the page separator detector's class ID and the argument and delegate types for its
 * data-imported event, whose handlers receive the raising IPageSeparatorDetector together with a
 * target name and message text.
 */
using System;
using System.Windows.Forms;
// RALib
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.DataLayer;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.DataLayer.PDF;
using talrevik.business.epostfach.core.UILayer.Interfaces;
using talrevik.business.epostfach.core.ApplicationLayer.Interfaces;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
	public class IPageSeparatorDetectorDef {
		/// <summary>
		/// Lookups must use this string exactly as written.
		/// </summary>
		public const string ClassID = "PageSeparatorDectector";

		#region doAnImportCycle
		public class TPSDEventArgsOnDataImported : EventArgs {
			public string TheTargetName { get; set; }
			public string TheMsgText { get; set; }
			public TPSDEventArgsOnDataImported( string sTargetName, string sMsgText ) {
				TheTargetName = sTargetName;
				TheMsgText = sMsgText;
			}
		}

    public delegate void TPSDEventOnDataImported(IPageSeparatorDetector imps, TPSDEventArgsOnDataImported args);
    #endregion
	}
}
