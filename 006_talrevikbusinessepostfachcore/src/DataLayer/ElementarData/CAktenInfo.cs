/*
 * Turns a file number ("Akte") and a data pool into a shared CAktenInfo, keeping one cached
 * instance per trimmed number and lower-cased pool. getAktenInfo passes the call to
 * getInstanceFor. That method checks the number against two regex forms and builds a CAktenNr from
 * the absolute pool path supplied by the framework environment. It caches only instances whose
 * number is valid or empty. Any input that cannot be resolved falls back to an empty-number
 * instance: either one per pool, or the single "Empty" entry that the static constructor creates.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

using System.Windows.Forms;

using static galvolin.bu.dms.Data.DMSDocumentFields;

using galvolin.bu.dms.DMSData;



using talrevik.business.epostfach.core.Framework;



namespace talrevik.business.epostfach.core.DataLayer.ElementarData {
	public class CAktenInfo  {
		/// <summary>
		/// The constructor uses this to resolve a pool name to an absolute path. Static
		/// initializers run in textual order before the static constructor body, so this field and
		/// the cache both exist when the "Empty" instance is built.
		/// </summary>
		private static CEPFFrameWork _theFrameWork = CEPFFrameWork.getInstance();

		// erst mal alle bekannt gewordene Akten verarbeiten !!
		private static Dictionary<string, CAktenInfo> _aktenInfoCache = new Dictionary<string,CAktenInfo>();

		protected CAktenNr _dmsAktennummer = null;
		protected String _sAktenNummer = "";

		protected CUnterordner _dmsFolder = null;

		/// <summary>
		/// Accepts 1–5 digits, "/", 2–4 digits, and optionally "-" plus one or two digits from 1–9.
		/// "123/2020" and "123/20-1" match; "123/20-0" and "123/20/1" do not.
		/// </summary>
		private static String _sAktenPattern = "((^([0-9]{1,5})/([0-9]{2,4})$)|(^([0-9]{1,5})/([0-9]{2,4}-[1-9]{1,2})$))";
        private static Regex _theAktenRegex = new Regex(_sAktenPattern);

        /// <summary>
        /// The same shape with "-" as the first separator, for example "123-2020" or "123-20-1".
        /// </summary>
        private static String _sAktenPattern2 = "((^([0-9]{1,5})-([0-9]{2,4})$)|(^([0-9]{1,5})-([0-9]{2,4}-[1-9]{1,2})$))";
        private static Regex _theAktenRegex2 = new Regex(_sAktenPattern2);


		public static CAktenInfo getAktenInfo(string sAktenNr, string sDatenPool) {
			return getInstanceFor(sAktenNr, sDatenPool);
		}

        public static Boolean simpleValidation(String sAkte)
        {
			Boolean rc = _theAktenRegex.IsMatch(sAkte);

            // wenn nicht in dieser Syntax akzeptiert -> die andere (- anstatt / als Trenner)
            if (rc == false)
            {
                rc = _theAktenRegex2.IsMatch(sAkte);
            }

			return rc;
		}

        /// <summary>
        /// Replaces only the first "-", and only when the string has no "/". "123-20-1" becomes
        /// "123/20-1", while "123/20-1" and "12345" come back unchanged.
        /// </summary>
        public static string correctAkteFormatIfNecessary(string sAkte)
        {
            // feature #12618
            string sPureAkte = sAkte;
            int iSep = -1;

            iSep = sPureAkte.IndexOf("/");
            if (iSep < 0)
            {
                iSep = sPureAkte.IndexOf("-");
                if (iSep >= 0)
                {
                    sPureAkte = sPureAkte.Substring(0, iSep) + "/" + sPureAkte.Substring(iSep+1);
                }
            }

            return sPureAkte;
        }

        public CAktenNr AktenNr {
			get {
				return _dmsAktennummer;
			}
		}

		/// <summary>
		/// Built on first access from the current number, then kept for later calls.
		/// </summary>
		public CUnterordner UnterordnerInfo {
			get {
				if (_dmsFolder == null) {
					_dmsFolder = new CUnterordner(_dmsAktennummer);
				}
				return _dmsFolder;
			}
		}
		
		public string sAktennummer {
			get { return _sAktenNummer; }
		}

		/// <summary>
		/// Returns the absolute path that the constructor resolved, not the pool name passed to
		/// getAktenInfo.
		/// </summary>
		public string sPool {
			get { return this.AktenNr.Datenpool; }
		}

		public Boolean isValid {
			get { return AktenNr.IsValid; }
		}

		#region private Modi

		/// <summary>
		/// Protected, so callers obtain instances through getInstanceFor and its cache.
		/// _sAktenNummer stores the number as the base class formats it, not the raw input.
		/// </summary>
		protected CAktenInfo(String sAktenNr, String sDatenPool) {
			string sAktenPoolPath = 
					_theFrameWork.theSelvoLioEnv.getAbsolutePoolPath(sDatenPool);
			_dmsAktennummer = new CAktenNr(sAktenNr, sAktenPoolPath);

			_sAktenNummer = _dmsAktennummer.get_Akte(false);
		}





		// Factory-Instanziierung
		static CAktenInfo() {
			// "Leer"-Instanz muss vorgesehen sein
			CAktenInfo nullAktenInfo = new CAktenInfo("", " ");
			string sAktenPoolCoding = "Empty";
			// Filed under the fixed key "Empty", which getInstanceFor returns when it gets neither
			// a usable number nor a pool.
			_aktenInfoCache.Add(sAktenPoolCoding, nullAktenInfo);
		}

		// Instance-Factory-Modus
		protected static CAktenInfo getInstanceFor(string sAktenNr, string sPool) {
			string sAktenPoolCoding = "Empty";

			CAktenInfo instAkteInfo = null;

            // feature #12618
            string sAkteFormatted = sAktenNr.Trim();

			// sAktenNr must not be null, since it is trimmed above. A null sPool becomes "", and
			// lower-casing lets "Pool1" and "pool1" share entries.
			string sPoolBounded = sPool?.Trim().ToLower() ?? string.Empty;

			if (
                    (String.IsNullOrEmpty(sAkteFormatted)==true) 
                    ||
                    (simpleValidation(sAkteFormatted) == false)
			   )
            {
				// An empty or malformed number with no pool returns the shared "Empty" instance
				// and leaves the cache untouched. If a pool is given, execution continues and
				// CAktenNr.IsValid decides.
				if (String.IsNullOrEmpty(sPoolBounded) == true) {
					return _aktenInfoCache[sAktenPoolCoding];
				}
			}

			// Number and pool are joined without a separator: ("123/20 ", "Pool1") gives the key
			// "123/20pool1".
			sAktenPoolCoding = sAkteFormatted + sPoolBounded;

			if (_aktenInfoCache.ContainsKey(sAktenPoolCoding) == true) {
				instAkteInfo = _aktenInfoCache[sAktenPoolCoding];
			} else {
				// neu hinzufügen

				instAkteInfo = new CAktenInfo(sAkteFormatted, sPoolBounded);

                // Wenn dir Instanzierung ok ist, oder nicht erst Prüfung ist,
                // z.B. im Falle von einer Gesellschaft
                // dann ok.
				if ((instAkteInfo.AktenNr.IsValid == true) || 
				   (String.IsNullOrEmpty(sAkteFormatted) == true)) {

					// Empty numbers are cached even though they are not valid, so each pool ends
					// up with exactly one empty instance.
					_aktenInfoCache.Add(sAktenPoolCoding, instAkteInfo);
				} else {
					// An invalid number is not cached. The call resolves to that pool's
					// empty-number instance instead, and this recursion caches that instance on
					// first use.
					instAkteInfo = getInstanceFor("", sPoolBounded);
				}
				
				// ansonsten zurückgeben, nicht an Cache hinzufügen
			}

            return instAkteInfo;
        }


        #endregion private Modi
    }

	public class CAktenNr : galvolin.bu.dms.Data.Aktennummer {
		public CAktenNr() : base() {}

		/// <summary>
		/// The arguments reach the base class in the order (pool, number).
		/// </summary>
		public CAktenNr(String sAktenNr, String sDatenPool) : base(sDatenPool, sAktenNr) {}

		public string Datenpool {
			get { return base.PoolPath; }
		}

		public short Jahrgang2 {
			get { return base.Jahrgang2; }
		}

		public short Jahrgang4 {
			get { return base.Jahrgang4; }
		}

		public int Nummer {
			get { return base.Nummer; }
		}

		public byte UnterAkte {
			get { return base.UnterAkte; }
		}

		public virtual void set_Akte(string value) {
			set_Akte(false, value);
		}

		/// <summary>
		/// Hides the base method rather than overriding it, so calls made through a base-typed
		/// reference bypass this wrapper.
		/// </summary>
		public new void set_Akte(bool b4Stelling, string value) {
			base.set_Akte(b4Stelling, value);
		}
		
		// Aktennummer aktualisieren
		public void setAkteInPool(string sDatenpool, string sAktenNr) {
			// Sets the pool path first and then the number, both directly on the base.
			base.PoolPath = sDatenpool.ToString();
			base.set_Akte(false, sAktenNr);
		}
	}
}
