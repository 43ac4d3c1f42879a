/*
 * Keeps a per-object registry of property descriptors keyed by a signature string derived from a
 * lambda that names a property, e.g. () => mail.Subject. Lookup returns a fresh default descriptor
 * when nothing is registered, and registration keeps the first descriptor for a signature.
 */
using System;
using System.Collections.Generic;

using System.Linq.Expressions;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces {
	public class CHasPropDescImpl : IHasPropDesc {
		private Dictionary<string,CPropDesc> _theDictionary;
		
		public CHasPropDescImpl() {
			_theDictionary = new Dictionary<string,CPropDesc>();
		} 
		
		public CPropDesc getPropDesc<T>(Expression<Func<T>> prop) {
			string sSignature = getPropSignature<T>(prop);
			// A new default is built on every call; the caller receives it, never null, when the
			// signature is unknown.
			CPropDesc curr = new CPropDesc();
			if(_theDictionary.ContainsKey(sSignature)) { return _theDictionary[sSignature]; }
			return curr;
		} // getPropDesc

		public void putPropDesc(CPropDesc prop) {
			// A later descriptor with the same signature is silently ignored; the first
			// registration wins.
			if(!_theDictionary.ContainsKey(prop.PropSignature)) {
				_theDictionary.Add(prop.PropSignature,prop);
			}
		} // putPropDesc

		/// <summary>
		/// For () =&gt; x.Subject with x typed as A.B.Mail the signature is "A.B.Mail.Subject",
		/// taken from the type of the accessed expression, not the declaring type. A body that is
		/// not a member access gives ""; for a static member the second step throws and is
		/// swallowed, leaving just "Subject".
		/// </summary>
		public static string getPropSignature<T>(Expression<Func<T>> expr) {
			string sResult = "";
			try {
				MemberExpression member = expr.Body as MemberExpression;
				sResult = member.Member.Name;
				sResult = member.Expression.Type.FullName +"."+ sResult;
			} catch { }
			return sResult;
		} // getPropSignature<T>
	} // CHasPropDescImpl
} // talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces
