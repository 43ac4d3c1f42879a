/*
 * Describes one property: a signature string that identifies it, a bit set of capability flags and
 * short and long display texts. The signature is computed from a property-access lambda through
 * CHasPropDescImpl, which is also where descriptors are stored and looked up by that signature.
 */
using System;

using System.Linq.Expressions;
using talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData {
	public class CPropDesc {
		/// <summary>
		/// Each flag is a separate power of two meant to be OR-ed into PropCapabilities, e.g.
		/// EPC_Setable | EPC_UserEditable = 8 | 64 = 72; 0 means no flag is set.
		/// </summary>
		public const long EPC_Unknown = 0;
		public const long EPC_SignificantValue = 1;
		public const long EPC_AutomaticValue = 2;
		public const long EPC_WillBeSaved = 4;
		public const long EPC_Setable = 8;
		public const long EPC_HasValueList = 16;
		public const long EPC_UserViewable = 32;
		public const long EPC_UserEditable = 64;
		public const long EPC_Internal = 128;
		
		public string PropSignature { get; set; }
		public long PropCapabilities { get; set; }
		public string ShortDescription { get; set; }
		public string LongDescription { get; set; }

		/// <summary>
		/// Defaults describe an unregistered property; CHasPropDescImpl.getPropDesc returns such an
		/// instance when a lookup fails.
		/// </summary>
		public CPropDesc() {
			PropSignature = "";
			PropCapabilities = EPC_Unknown;
			ShortDescription = "Unknown Property";
			LongDescription  = "Unknown Property";
		}

		public void calcPropSignature<T>(Expression<Func<T>> prop) {
			// An empty signature results when the lambda body is not a plain member access.
			PropSignature = CHasPropDescImpl.getPropSignature<T>(prop);
		} // calcPropSignature
	} // CPropDesc
} // talrevik.business.epostfach.core.DataLayer.ElementarData
