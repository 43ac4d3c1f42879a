/*
 * Estimates cost risk for a legal dispute. It covers out-of-court fees, lawyer fees for one's own
 * side and the opponent, and court costs in up to three instances, then builds running totals and
 * a table of outcomes for each win ratio. A derived class supplies the fee quotas through
 * InitializeParameters. The constructor then registers each calculation with a shared notification
 * handler, naming the data properties it reads as inputs and those it writes as outputs. All
 * shared state lives in the KostensatzDaten objects: input in Basis feeds quota handlers, then
 * fee-amount handlers, then sum handlers, ending in Gesamtsumme and the Quotentabelle.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using galvolin.common.ramain;
using Selvolio.Fees.Common.Gebuehren;

namespace Selvolio.Kostenrisiko
{
	/// <summary>
	/// Base for concrete fee schedules. Subclasses only fill the protected quota and cap fields in
	/// InitializeParameters; every calculation reads those fields when its handler runs. A subclass
	/// can override a virtual Update method to change one step, but that method must keep writing
	/// the same output properties its registration declares.
	/// </summary>
	public abstract class Kostensatz
	{
		#region Aussergerichtlich

		/// <summary>
		/// Out-of-court parameters: base quota of the business fee (raised per extra client by
		/// GetErhoehung), its upper limit (used only by the validation predicate), the settlement
		/// fee quota, and the cap and fee share used for the expense flat rate. All stay 0 unless
		/// InitializeParameters sets them.
		/// </summary>
		protected decimal _basisQuoteGebuerhenAussergerichtlich = 0;
		protected decimal _maxQuoteGebuerhenAussergerichtlich = 0;

		protected decimal _quoteEinigungsgebuehrAussergerichtlich = 0;

		protected decimal _maxAuslagenAussergerichtlich = 0;
		protected decimal _gebuehrenanteilAuslagenAussergerichtlich = 0;

		#endregion

		#region Vertretung

		/// <summary>
		/// Quota for the difference procedure fee, used when a settlement adds value.
		/// UpdateQuoteDifferenzVerfahrensgebuehrVertretung and
		/// UpdateQuoteDifferenzVerfahrensgebuehrGegner both start from this same base.
		/// </summary>
		protected decimal _basisQuoteDifferenzVerfahrensgebuehr = 0;

		/// <summary>
		/// Crediting parameters read by GetAnrechnung: the business fee quota is multiplied by
		/// _factorAnrechnung and the product is capped at _maxQuoteAnrechnung before it is applied
		/// to the smaller simple fee.
		/// </summary>
		protected decimal _factorAnrechnung = 0;
		protected decimal _maxQuoteAnrechnung = 0;

		 protected decimal _quoteZusatzgebuehr = 0;

		protected decimal _quoteDifferenzEinigungsgebuehr = 0;
		protected decimal _quoteObergrenzeDifferenzEinigungsgebuehr = 0;

		/// <summary>
		/// Share of fees charged as expenses, and the cap on them. For the opponent the cap is
		/// multiplied by min(AnzahlGegner, AnzahlGegnerischeRA).
		/// </summary>
		protected decimal _gebuehrenanteilAuslagen = 0;
		protected decimal _maxAuslagen = 0;

		#endregion

		#region Gegner

		/// <summary>
		/// Procedure fee base quotas per instance. Each extra client adds _stepGebuerhenQuote, and
		/// the total raise is capped at _maxQuotenerhoehung (see GetErhoehung).
		/// </summary>
		protected decimal _basisQuoteGebuerhenErsteInstanz = 0;
		protected decimal _basisQuoteGebuerhenZweiteInstanz = 0;
		protected decimal _basisQuoteGebuerhenDritteInstanz = 0;
		protected decimal _stepGebuerhenQuote = 0;
		protected decimal _maxQuotenerhoehung = 0;

		#endregion

		#region GK

		/// <summary>
		/// Court cost quotas per instance: the first set applies without a settlement and the
		/// Einigung set applies with one, as chosen in UpdateQuoteGerichtskosten. The last field
		/// weights the court fee on the settlement's extra value in UpdateGerichtskosten.
		/// </summary>
		protected decimal _quoteGerichtskostenErste = 0;
		protected decimal _quoteGerichtskostenZweite = 0;
		protected decimal _quoteGerichtskostenDritte = 0;

		protected decimal _quoteGerichtskostenEinigungErste = 0;
		protected decimal _quoteGerichtskostenEinigungZweite = 0;
		protected decimal _quoteGerichtskostenEinigungDritte = 0;

		protected decimal _quoteGerichtskostenAnteilVergleichsmehrwertbetrag = 0;

		#endregion

		#region Terminsgebuehr

		/// <summary>
		/// The appointment fee quota is shared by the first and second instance; the third has its
		/// own.
		/// </summary>
		protected decimal _quoteTerminsgebuehrErsteZweite = 0;
		protected decimal _quoteTerminsgebuehrDritte = 0;

		#endregion

		#region Einigungsgebuehr

		protected decimal _quoteEinigungsgebuehrErste = 0;
		protected decimal _quoteEinigungsgebuehrZweiteDritte = 0;

		#endregion

		/// <summary>
		/// The only data root. The handlers registered in the constructor keep references to the
		/// Basis, Aussergerichtlich and instance objects these accessors return, so those objects
		/// have to stay the same for the life of the calculation.
		/// </summary>
		public Data.KostensatzDaten KostensatzDaten { get; } = new Data.KostensatzDaten();
		public Data.BasisDaten Basis => KostensatzDaten.Basis;
		public Data.AussergerichtlicheKostenDaten Aussergerichtlich => KostensatzDaten.Aussergerichtlich;
		public Data.InstanzDaten ErsteInstanz => KostensatzDaten.ErsteInstanz;
		public Data.InstanzDaten ZweiteInstanz => KostensatzDaten.ZweiteInstanz;
		public Data.InstanzDaten DritteInstanz => KostensatzDaten.DritteInstanz;
		public Data.Quotentabelle Quotentabelle => KostensatzDaten.Quotentabelle;

		/// <summary>
		/// Runs the registered update actions when their input properties change, and checks the
		/// validation predicates. Each instance owns its own handler.
		/// </summary>
		protected Implementation.NotificationHandler _notificationHandler = new Implementation.NotificationHandler();
		protected Gebuehrenrechner _gebuehrenrechner = new Gebuehrenrechner();

		/// <summary>
		/// The order of steps matters. Parameters come first so handlers see real quotas. Updating
		/// is switched off while the defaults are assigned, so one UpdateAll pass computes
		/// everything after the inputs are complete. Validation is switched on only at the end.
		/// InitializeParameters is a virtual call from the base constructor, so a subclass must not
		/// rely on state that its own constructor body sets.
		/// </summary>
		public Kostensatz()
		{
			InitializeParameters();
			InitializeUpdateHandler();
			InitializeValidationHandler();
			_notificationHandler.IsUpdatingEnabled = false;
			SetInitialValues();
			_notificationHandler.UpdateAll();
			_notificationHandler.IsUpdatingEnabled = true;
			_notificationHandler.IsValidationEnabled = true;
		}

		protected abstract void InitializeParameters();

		#region Initialization

		/// <summary>
		/// Read at most once per process through the static Lazy, and shared by every instance.
		/// Changing the setting later does not affect the default.
		/// </summary>
		protected decimal DefaultUmsatzsteuersatz => _defaultUmsatzsteuersatz.Value;
		private static readonly Lazy<decimal> _defaultUmsatzsteuersatz = new Lazy<decimal>(ReadUmsatzsteuersatzFromSettings);

		/// <summary>
		/// Defaults: one client, one opponent, one opposing lawyer, all cost parts and the first
		/// instance switched on, 10 rows in the ratio table, and the dispute value used as the
		/// claim.
		/// </summary>
		private void SetInitialValues()
		{
			Basis.AnzahlMandanten = 1;
			Basis.AnzahlGegner = 1;
			Basis.AnzahlGegnerischeRA = 1;
			Basis.Umsatzsteuersatz = DefaultUmsatzsteuersatz;
			Basis.MitEigenenAnwaltskosten = true;
			Basis.MitGegnerAnwaltskosten = true;
			Basis.MitAussergerichtlichenKosten = true;
			Basis.MitGerichtlicherVertretung = true;
			Basis.MitErsterInstanz = true;
			Basis.GerichtskostenBasis = Gerichtskostengrundlage.Gkg2021;
			Basis.Grundlage = RaGebuehrengrundlage.Rvg2021;

			Quotentabelle.Quotelung = 10;
            Quotentabelle.StreitwertIstKlageforderung = true;
        }

        /// <summary>
        /// Reads a string from the runtime settings and parses it as decimal. TryParse uses the
        /// current culture, so a value formatted for another culture may fail to parse. A parse
        /// failure or any exception from the runtime call falls back to 19.
        /// </summary>
        private static decimal ReadUmsatzsteuersatzFromSettings()
        {
            try
            {
                string s = "";
                galvolin.common.ramain.RARuntime.Instance.RADatDollarEx(2, ref s);

                decimal value;
                if (decimal.TryParse(s, out value))
                    return value;
            }
            catch (Exception)
            {
                // Fallback
            }

            return 19m;
        }
		#endregion

		#region Handler

		/// <summary>
		/// Registration only; nothing is computed here. Each AddUpdateHandler call pairs an action
		/// with the properties it reads (first dictionary) and the properties it writes (second). A
		/// new calculation must list every property it reads, or it will not be rerun when that
		/// property changes. Per-instance handlers are registered through the helper methods, with
		/// closures over each InstanzDaten object.
		/// </summary>
		private void InitializeUpdateHandler()
		{
			InitializeUpdateHandlerAussergerichtlicheDaten();
			InitializeUpdateHandlerInstanzDaten(ErsteInstanz);
			InitializeUpdateHandlerInstanzDaten(ZweiteInstanz);
			InitializeUpdateHandlerInstanzDaten(DritteInstanz);
			InitializeUpdateHandlerBasisInstanzDaten(ErsteInstanz);
			InitializeUpdateHandlerBasisInstanzDaten(ZweiteInstanz);
			InitializeUpdateHandlerBasisInstanzDaten(DritteInstanz);

			// The own side's difference fee quota depends only on the number of clients and is the
			// same for all three instances.
			AddUpdateHandler(UpdateQuoteDifferenzVerfahrensgebuehrVertretung,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlMandanten)
					),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr)
					));
			AddUpdateHandler(UpdateQuoteDifferenzVerfahrensgebuehrGegner,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA)
					),
				GetPropertyDictionary(
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.QuoteDifferenzVerfahrensgebuehr),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.QuoteDifferenzVerfahrensgebuehr),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.QuoteDifferenzVerfahrensgebuehr)
					));
			// The Aktiv flags mirror the Basis switches, and many other handlers react to them.
			AddUpdateHandler(UpdateAktiv,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitAussergerichtlichenKosten), nameof(Basis.MitErsterInstanz), nameof(Basis.MitZweiterInstanz), nameof(Basis.MitDritterInstanz)
					),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Aktiv),
					ErsteInstanz, nameof(ErsteInstanz.Aktiv),
					ZweiteInstanz, nameof(ZweiteInstanz.Aktiv),
					DritteInstanz, nameof(DritteInstanz.Aktiv)
					));
			AddUpdateHandler(UpdateAussergerichtlicheGrundgebuehr,
				GetPropertyDictionary(
					Basis, nameof(Basis.Grundlage), nameof(Basis.Streitwert),
					Aussergerichtlich, nameof(Aussergerichtlich.Aktiv)
					),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.EinfacheGebuehr)
					));
			AddUpdateHandler(UpdateAussergerichtlicheQuote,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlMandanten)
				),
				GetPropertyDictionary(
					Aussergerichtlich,
					nameof(Aussergerichtlich.QuoteGeschaeftsgebuehr)
					));
			AddUpdateHandler(UpdateUmsatzsteuersatz,
				GetPropertyDictionary(
					Basis, nameof(Basis.Umsatzsteuersatz)
				),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Umsatzsteuersatz),
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.Umsatzsteuersatz),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.Umsatzsteuersatz),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.Umsatzsteuersatz),
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.Umsatzsteuersatz),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.Umsatzsteuersatz),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.Umsatzsteuersatz)
					));
			AddUpdateHandler(UpdateQuoteVerfahrensgebuehrVertretung,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlMandanten)
				),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.QuoteVerfahrensgebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.QuoteVerfahrensgebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.QuoteVerfahrensgebuehr)
					));
			AddUpdateHandler(UpdateQuoteVerfahrensgebuehrGegner,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA)
				),
				GetPropertyDictionary(
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.QuoteVerfahrensgebuehr),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.QuoteVerfahrensgebuehr),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.QuoteVerfahrensgebuehr)
					));
			// An empty input dictionary means the action has no triggering inputs. It only gets
			// values from the UpdateAll pass in the constructor, which is enough because it reads
			// only constant parameter fields.
			AddUpdateHandler(UpdateQuoteZusatzgebuehrVertretung,
				GetPropertyDictionary(
				// none
				),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.QuoteZusatzgebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.QuoteZusatzgebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.QuoteZusatzgebuehr)
					));
			AddUpdateHandler(UpdateQuoteZusatzgebuehrGegner,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA)
				),
				GetPropertyDictionary(
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.QuoteZusatzgebuehr),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.QuoteZusatzgebuehr),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.QuoteZusatzgebuehr)
					));
			AddUpdateHandler(UpdateQuoteEinigungsgebuehrVertretung,
				GetPropertyDictionary(
				// none
				),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.QuoteEinigungsgebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.QuoteEinigungsgebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.QuoteEinigungsgebuehr)
					));
			AddUpdateHandler(UpdateQuoteEinigungsgebuehrGegner,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA)
				),
				GetPropertyDictionary(
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.QuoteEinigungsgebuehr),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.QuoteEinigungsgebuehr),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.QuoteEinigungsgebuehr)
					));
			AddUpdateHandler(UpdateQuoteDifferentEinigungsgebuehrVertretung,
				GetPropertyDictionary(
				// none
				),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr)
					));
			AddUpdateHandler(UpdateQuoteDifferentEinigungsgebuehrGegner,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA)
				),
				GetPropertyDictionary(
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.QuoteDifferenzEinigungsgebuehr),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.QuoteDifferenzEinigungsgebuehr),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.QuoteDifferenzEinigungsgebuehr)
					));
			AddUpdateHandler(UpdateQuoteTerminsgebuehrVertretung,
				GetPropertyDictionary(
				// none
				),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.QuoteTerminsgebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.QuoteTerminsgebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.QuoteTerminsgebuehr)
					));
			AddUpdateHandler(UpdateQuoteTerminsgebuehrGegner,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA)
				),
				GetPropertyDictionary(
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.QuoteTerminsgebuehr),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.QuoteTerminsgebuehr),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.QuoteTerminsgebuehr)
					));
			AddUpdateHandler(UpdateMaximaleAuslagenpauschaleVertretung,
				GetPropertyDictionary(
				// none
				),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.MaximaleAuslagenpauschale),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.MaximaleAuslagenpauschale),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.MaximaleAuslagenpauschale)
					));
			AddUpdateHandler(UpdateMaximaleAuslagenpauschaleGegner,
				GetPropertyDictionary(
					Basis, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA)
				),
				GetPropertyDictionary(
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.MaximaleAuslagenpauschale),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.MaximaleAuslagenpauschale),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.MaximaleAuslagenpauschale)
					));
			AddUpdateHandler(UpdateMitEigenenAnwaltskosten,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitEigenenAnwaltskosten)
					),
				GetPropertyDictionary(
					ErsteInstanz, nameof(ErsteInstanz.MitEigenenAnwaltskosten),
					ZweiteInstanz, nameof(ZweiteInstanz.MitEigenenAnwaltskosten),
					DritteInstanz, nameof(DritteInstanz.MitEigenenAnwaltskosten)
					));
			AddUpdateHandler(UpdateMitGegnerAnwaltskosten,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitGegnerAnwaltskosten)
					),
				GetPropertyDictionary(
					ErsteInstanz, nameof(ErsteInstanz.MitGegnerAnwaltskosten),
					ZweiteInstanz, nameof(ZweiteInstanz.MitGegnerAnwaltskosten),
					DritteInstanz, nameof(DritteInstanz.MitGegnerAnwaltskosten)
					));
			// Large input set: GetAnrechnung recomputes the full fee set for the PKH case and
			// compares it with the already stored fee amounts. Every quota, fee amount and
			// instance flag it reads is listed so the credit follows any change to them.
			AddUpdateHandler(UpdateAnrechenbareGebuehr,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitAussergerichtlichenKosten), nameof(Basis.MitErsterInstanz), nameof(Basis.MitZweiterInstanz), nameof(Basis.MitDritterInstanz),
					Aussergerichtlich, nameof(Aussergerichtlich.EinfacheGebuehr), nameof(Aussergerichtlich.QuoteGeschaeftsgebuehr),
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.EinfacheGebuehr), nameof(ErsteInstanz.Vertretung.QuoteVerfahrensgebuehr), nameof(ErsteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr), nameof(ErsteInstanz.Vertretung.QuoteTerminsgebuehr), nameof(ErsteInstanz.Vertretung.QuoteEinigungsgebuehr), nameof(ErsteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr), nameof(ErsteInstanz.Vertretung.QuoteZusatzgebuehr), nameof(ErsteInstanz.Vertretung.Verfahrensgebuehr), nameof(ErsteInstanz.Vertretung.DifferenzVerfahrensgebuehr), nameof(ErsteInstanz.Vertretung.Terminsgebuehr), nameof(ErsteInstanz.Vertretung.Einigungsgebuehr), nameof(ErsteInstanz.Vertretung.DifferenzEinigungsgebuehr), nameof(ErsteInstanz.Vertretung.Zusatzgebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.EinfacheGebuehr), nameof(ZweiteInstanz.Vertretung.QuoteVerfahrensgebuehr), nameof(ZweiteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr), nameof(ZweiteInstanz.Vertretung.QuoteTerminsgebuehr), nameof(ZweiteInstanz.Vertretung.QuoteEinigungsgebuehr), nameof(ZweiteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr), nameof(ZweiteInstanz.Vertretung.QuoteZusatzgebuehr), nameof(ZweiteInstanz.Vertretung.Verfahrensgebuehr), nameof(ZweiteInstanz.Vertretung.DifferenzVerfahrensgebuehr), nameof(ZweiteInstanz.Vertretung.Terminsgebuehr), nameof(ZweiteInstanz.Vertretung.Einigungsgebuehr), nameof(ZweiteInstanz.Vertretung.DifferenzEinigungsgebuehr), nameof(ZweiteInstanz.Vertretung.Zusatzgebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.EinfacheGebuehr), nameof(DritteInstanz.Vertretung.QuoteVerfahrensgebuehr), nameof(DritteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr), nameof(DritteInstanz.Vertretung.QuoteTerminsgebuehr), nameof(DritteInstanz.Vertretung.QuoteEinigungsgebuehr), nameof(DritteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr), nameof(DritteInstanz.Vertretung.QuoteZusatzgebuehr), nameof(DritteInstanz.Vertretung.Verfahrensgebuehr), nameof(DritteInstanz.Vertretung.DifferenzVerfahrensgebuehr), nameof(DritteInstanz.Vertretung.Terminsgebuehr), nameof(DritteInstanz.Vertretung.Einigungsgebuehr), nameof(DritteInstanz.Vertretung.DifferenzEinigungsgebuehr), nameof(DritteInstanz.Vertretung.Zusatzgebuehr),
					ErsteInstanz, nameof(ErsteInstanz.MitPkh), nameof(ErsteInstanz.Streitwert), nameof(ErsteInstanz.MitEinigungsgebuehr), nameof(ErsteInstanz.Vergleichsmehrwertbetrag),
					ZweiteInstanz, nameof(ZweiteInstanz.MitPkh), nameof(ZweiteInstanz.Streitwert), nameof(ZweiteInstanz.MitEinigungsgebuehr), nameof(ZweiteInstanz.Vergleichsmehrwertbetrag),
					DritteInstanz, nameof(DritteInstanz.MitPkh), nameof(DritteInstanz.Streitwert), nameof(DritteInstanz.MitEinigungsgebuehr), nameof(DritteInstanz.Vergleichsmehrwertbetrag)
					),
				GetPropertyDictionary(
					ErsteInstanz.Vertretung, nameof(ErsteInstanz.Vertretung.AnrechenbareGebuehr),
					ZweiteInstanz.Vertretung, nameof(ZweiteInstanz.Vertretung.AnrechenbareGebuehr),
					DritteInstanz.Vertretung, nameof(DritteInstanz.Vertretung.AnrechenbareGebuehr),
					ErsteInstanz.Gegner, nameof(ErsteInstanz.Gegner.AnrechenbareGebuehr),
					ZweiteInstanz.Gegner, nameof(ZweiteInstanz.Gegner.AnrechenbareGebuehr),
					DritteInstanz.Gegner, nameof(DritteInstanz.Gegner.AnrechenbareGebuehr)
					));
			AddUpdateHandler(UpdateMitEinigungsgebuehr,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitEinigung), nameof(Basis.MitAussergerichtlichenKosten), nameof(Basis.MitErsterInstanz), nameof(Basis.MitZweiterInstanz), nameof(Basis.MitDritterInstanz)
					),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.MitEinigungsgebuehr),
					ErsteInstanz, nameof(ErsteInstanz.MitEinigungsgebuehr),
					ZweiteInstanz, nameof(ZweiteInstanz.MitEinigungsgebuehr),
					DritteInstanz, nameof(DritteInstanz.MitEinigungsgebuehr)
					));

			// Gesamtsumme ignores the instance sums unless MitGerichtlicherVertretung is set, even
			// if the instance switches are on.
			AddUpdateHandler(UpdateGesamtsumme,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitAussergerichtlichenKosten), nameof(Basis.MitGerichtlicherVertretung), nameof(Basis.MitErsterInstanz), nameof(Basis.MitZweiterInstanz), nameof(Basis.MitDritterInstanz),
					Aussergerichtlich, nameof(Aussergerichtlich.Summe),
					ErsteInstanz, nameof(ErsteInstanz.Summe),
					ZweiteInstanz, nameof(ZweiteInstanz.Summe),
					DritteInstanz, nameof(DritteInstanz.Summe)
					),
				GetPropertyDictionary(
					KostensatzDaten, nameof(KostensatzDaten.Gesamtsumme)
					));

			// Sums of the earlier stages chain forward: the first instance sees only the
			// out-of-court sum, the second adds the first's sum and further costs, and the third
			// adds the second's as well.
			AddUpdateHandler(UpdateSummeVorherigerInstanzenErste,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitAussergerichtlichenKosten),
					Aussergerichtlich, nameof(Aussergerichtlich.Summe)
					),
				GetPropertyDictionary(
					ErsteInstanz, nameof(ErsteInstanz.SummeVorherigerInstanzen)
					));
			AddUpdateHandler(UpdateSummeVorherigerInstanzenZweite,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitAussergerichtlichenKosten), nameof(Basis.MitErsterInstanz),
					Aussergerichtlich, nameof(Aussergerichtlich.Summe),
					ErsteInstanz, nameof(ErsteInstanz.Summe), nameof(ErsteInstanz.WeitereKosten)
					),
				GetPropertyDictionary(
					ZweiteInstanz, nameof(ZweiteInstanz.SummeVorherigerInstanzen)
					));
			AddUpdateHandler(UpdateSummeVorherigerInstanzenDritte,
				GetPropertyDictionary(
					Basis, nameof(Basis.MitAussergerichtlichenKosten), nameof(Basis.MitErsterInstanz), nameof(Basis.MitZweiterInstanz),
					Aussergerichtlich, nameof(Aussergerichtlich.Summe),
					ErsteInstanz, nameof(ErsteInstanz.Summe), nameof(ErsteInstanz.WeitereKosten),
					ZweiteInstanz, nameof(ZweiteInstanz.Summe), nameof(ZweiteInstanz.WeitereKosten)
					),
				GetPropertyDictionary(
					DritteInstanz, nameof(DritteInstanz.SummeVorherigerInstanzen)
					));

			// Rebuilds the whole ratio table. It depends on each instance's KumulierteSumme, so it
			// runs last in the data flow.
			AddUpdateHandler(UpdateQuotentabelle,
				GetPropertyDictionary(
					Quotentabelle, nameof(Quotentabelle.Quotelung), nameof(Quotentabelle.StreitwertIstKlageforderung), nameof(Quotentabelle.AlternativeKlageforderung),
					Basis, nameof(Basis.MitErsterInstanz), nameof(Basis.MitZweiterInstanz), nameof(Basis.MitDritterInstanz),
					ErsteInstanz, nameof(ErsteInstanz.Streitwert), nameof(ErsteInstanz.KumulierteSumme),
					ZweiteInstanz, nameof(ZweiteInstanz.Streitwert), nameof(ZweiteInstanz.KumulierteSumme),
					DritteInstanz, nameof(DritteInstanz.Streitwert), nameof(DritteInstanz.KumulierteSumme)
				),
				GetPropertyDictionary(
					Quotentabelle, nameof(Quotentabelle.BreakEvenQuoteErsteInstanz), nameof(Quotentabelle.BreakEvenQuoteZweiteInstanz), nameof(Quotentabelle.BreakEvenQuoteDritteInstanz), nameof(Quotentabelle.Eintraege)
				)
			);
			AddUpdateHandler(UpdateIsStreitwertSet,
				GetPropertyDictionary(
					Basis, nameof(Basis.Streitwert),
					ErsteInstanz, nameof(ErsteInstanz.Streitwert),
					ZweiteInstanz, nameof(ZweiteInstanz.Streitwert),
					DritteInstanz, nameof(DritteInstanz.Streitwert)
					),
				GetPropertyDictionary(
					KostensatzDaten, nameof(KostensatzDaten.IsStreitwertSet)
					)
				);
		}

		/// <summary>
		/// Out-of-court chain: business fee and settlement fee feed the expenses, and all three
		/// feed tax and sum.
		/// </summary>
		private void InitializeUpdateHandlerAussergerichtlicheDaten()
		{
			AddUpdateHandler(UpdateGeschaeftsgebuehrGebuehrAussergerichtlich,
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.QuoteGeschaeftsgebuehr), nameof(Aussergerichtlich.EinfacheGebuehr)),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Geschaeftsgebuehr)));
			AddUpdateHandler(UpdateEinigungsGebuehrAussergerichtlich,
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.MitEinigungsgebuehr), nameof(Aussergerichtlich.EinfacheGebuehr)),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Einigungsgebuehr)));
			AddUpdateHandler(UpdateAuslagenAussergerichtlich,
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Geschaeftsgebuehr), nameof(Aussergerichtlich.Einigungsgebuehr), nameof(Aussergerichtlich.EinfacheGebuehr)),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Auslagen)));
			AddUpdateHandler(UpdateUmsatzsteuerUndSummeAussergerichtlich,
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Geschaeftsgebuehr), nameof(Aussergerichtlich.Einigungsgebuehr), nameof(Aussergerichtlich.Auslagen), nameof(Aussergerichtlich.Umsatzsteuersatz)
					),
				GetPropertyDictionary(
					Aussergerichtlich, nameof(Aussergerichtlich.Umsatzsteuer), nameof(Aussergerichtlich.Summe)
					));
		}

		/// <summary>
		/// Registers per-instance handlers. The same two calls run for the own lawyer and for the
		/// opponent's lawyer, because both fee sets are computed the same way. Only the quotas
		/// written by the top-level handlers differ.
		/// </summary>
		private void InitializeUpdateHandlerInstanzDaten(Data.InstanzDaten instanzDaten)
		{
			InitializeUpdateHandlerAnwaltskostenDaten(instanzDaten.Vertretung, instanzDaten);
			InitializeUpdateHandlerAnwaltskostenDaten(instanzDaten.Gegner, instanzDaten);
			// Clears the settlement extra value when the instance is switched off. While active,
			// whatever was entered stays.
			AddUpdateHandler(() => UpdateVergleichsmehrwertbetrag(instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.Aktiv)
					),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.Vergleichsmehrwertbetrag)
					));
			AddUpdateHandler(() => UpdateQuoteGerichtskosten(instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.MitEinigungsgebuehr)
					),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.QuoteGerichtskosten)
					));
			AddUpdateHandler(() => UpdateSumme(instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.Gerichtskosten), nameof(instanzDaten.MitEigenenAnwaltskosten), nameof(instanzDaten.MitGegnerAnwaltskosten),
					instanzDaten.Vertretung, nameof(instanzDaten.Vertretung.Summe),
					instanzDaten.Gegner, nameof(instanzDaten.Gegner.Summe)
					),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.Summe)
					));
			AddUpdateHandler(() => UpdateKumulierteSumme(instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.SummeVorherigerInstanzen), nameof(instanzDaten.Summe), nameof(instanzDaten.Aktiv), nameof(instanzDaten.WeitereKosten)
					),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.KumulierteSumme)
					));
			// Each lawyer-cost block's Aktiv flag follows the instance switches, and
			// UpdateUmsatzesteuerUndSumme zeros a block whose flag is false.
			AddUpdateHandler(() => UpdateAnwaltskostenAktive(instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.MitEigenenAnwaltskosten), nameof(instanzDaten.MitGegnerAnwaltskosten)
					),
				GetPropertyDictionary(
					instanzDaten.Vertretung, nameof(instanzDaten.Vertretung.Aktiv),
					instanzDaten.Gegner, nameof(instanzDaten.Gegner.Aktiv)
					));
		}

		/// <summary>
		/// Each closure captures a single anwaltskostenDaten and instanzDaten pair, so these
		/// handlers never mix values across instances or between the two sides.
		/// </summary>
		private void InitializeUpdateHandlerAnwaltskostenDaten(Data.AnwaltskostenDaten anwaltskostenDaten, Data.InstanzDaten instanzDaten)
		{
			AddUpdateHandler(() => UpdateVerfahrensgebuehr(anwaltskostenDaten, instanzDaten),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.QuoteVerfahrensgebuehr), nameof(anwaltskostenDaten.EinfacheGebuehr)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Verfahrensgebuehr)
					)
				);
			// Also listens to AnrechenbareGebuehr, since GetDifferenzVerfahrensGebuehrBeiEinigung
			// adds the credit to its upper bound.
			AddUpdateHandler(() => UpdateDifferenzVerfahrensgebuehr(anwaltskostenDaten, instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.MitEinigungsgebuehr),
					anwaltskostenDaten, nameof(anwaltskostenDaten.QuoteDifferenzVerfahrensgebuehr), nameof(anwaltskostenDaten.QuoteVerfahrensgebuehr), nameof(anwaltskostenDaten.AnrechenbareGebuehr), nameof(anwaltskostenDaten.EinfacheGebuehr), nameof(anwaltskostenDaten.EinfacheGebuehrVergleichsmehrwert), nameof(anwaltskostenDaten.EinfacheGebuehrGesamt)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.DifferenzVerfahrensgebuehr)
					)
				);
			AddUpdateHandler(() => UpdateTerminsgebuehr(anwaltskostenDaten),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.QuoteTerminsgebuehr), nameof(anwaltskostenDaten.EinfacheGebuehrGesamt)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Terminsgebuehr)
					)
				);
			AddUpdateHandler(() => UpdateZusatzegebuehr(anwaltskostenDaten, instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.MitZusatzgebuehr),
					anwaltskostenDaten, nameof(anwaltskostenDaten.QuoteZusatzgebuehr), nameof(anwaltskostenDaten.EinfacheGebuehr)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Zusatzgebuehr)
					)
				);
			AddUpdateHandler(() => UpdateEinigungsgebuehr(anwaltskostenDaten, instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.MitEinigungsgebuehr),
					anwaltskostenDaten, nameof(anwaltskostenDaten.QuoteEinigungsgebuehr), nameof(anwaltskostenDaten.EinfacheGebuehr)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Einigungsgebuehr)
					)
				);
			AddUpdateHandler(() => UpdateDifferenzEinigungsgebuehr(anwaltskostenDaten, instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.MitEinigungsgebuehr),
					anwaltskostenDaten, nameof(anwaltskostenDaten.Einigungsgebuehr), nameof(anwaltskostenDaten.QuoteDifferenzEinigungsgebuehr), nameof(anwaltskostenDaten.QuoteEinigungsgebuehr), nameof(anwaltskostenDaten.EinfacheGebuehrVergleichsmehrwert), nameof(anwaltskostenDaten.EinfacheGebuehrGesamt)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.DifferenzEinigungsgebuehr)
					)
				);
			AddUpdateHandler(() => UpdateAuslagen(anwaltskostenDaten),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Verfahrensgebuehr), nameof(anwaltskostenDaten.DifferenzVerfahrensgebuehr), nameof(anwaltskostenDaten.DifferenzEinigungsgebuehr), nameof(anwaltskostenDaten.Terminsgebuehr), nameof(anwaltskostenDaten.Einigungsgebuehr), nameof(anwaltskostenDaten.Zusatzgebuehr), nameof(anwaltskostenDaten.MaximaleAuslagenpauschale), nameof(anwaltskostenDaten.AnrechenbareGebuehr)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Auslagen)
					)
				);
			AddUpdateHandler(() => UpdateUmsatzesteuerUndSumme(anwaltskostenDaten),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Umsatzsteuersatz), nameof(anwaltskostenDaten.Verfahrensgebuehr), nameof(anwaltskostenDaten.DifferenzVerfahrensgebuehr), nameof(anwaltskostenDaten.Terminsgebuehr), nameof(anwaltskostenDaten.Zusatzgebuehr), nameof(anwaltskostenDaten.Einigungsgebuehr), nameof(anwaltskostenDaten.DifferenzEinigungsgebuehr), nameof(anwaltskostenDaten.Auslagen), nameof(anwaltskostenDaten.SonstigeKosten), nameof(anwaltskostenDaten.AnrechenbareGebuehr), nameof(anwaltskostenDaten.Aktiv)
					),
				GetPropertyDictionary(
					anwaltskostenDaten, nameof(anwaltskostenDaten.Umsatzsteuer), nameof(anwaltskostenDaten.Summe)
					)
				);
		}

		/// <summary>
		/// Handlers that link an instance to Basis: the dispute value, simple fees (own side with
		/// the PKH flag, opponent without), court costs and clearing of further costs.
		/// </summary>
		private void InitializeUpdateHandlerBasisInstanzDaten(Data.InstanzDaten instanzDaten)
		{
			// Whenever Basis.Streitwert or Aktiv changes, the instance value is overwritten with
			// the rounded base value. A value entered directly on the instance lasts only until
			// then.
			AddUpdateHandler(() => UpdateStreitwert(instanzDaten),
				GetPropertyDictionary(
					Basis, nameof(Basis.Streitwert),
					instanzDaten, nameof(instanzDaten.Aktiv)
					),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.Streitwert)
					)
				);
			AddUpdateHandler(() => UpdateWeitereKosten(instanzDaten),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.Aktiv)
					),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.WeitereKosten)
					)
				);
			AddUpdateHandler(() => UpdateEinfacheGebuehrenVertretung(instanzDaten),
				GetPropertyDictionary(
					Basis, nameof(Basis.Grundlage),
					instanzDaten, nameof(instanzDaten.Streitwert), nameof(instanzDaten.Vergleichsmehrwertbetrag), nameof(instanzDaten.MitEinigungsgebuehr), nameof(instanzDaten.Aktiv), nameof(instanzDaten.MitPkh)
					),
				GetPropertyDictionary(
					instanzDaten.Vertretung, nameof(instanzDaten.Vertretung.EinfacheGebuehr), nameof(instanzDaten.Vertretung.EinfacheGebuehrVergleichsmehrwert), nameof(instanzDaten.Vertretung.EinfacheGebuehrGesamt)
					)
				);
			AddUpdateHandler(() => UpdateEinfacheGebuehrenGegner(instanzDaten),
				GetPropertyDictionary(
					Basis, nameof(Basis.Grundlage),
					instanzDaten, nameof(instanzDaten.Streitwert), nameof(instanzDaten.Vergleichsmehrwertbetrag), nameof(instanzDaten.MitEinigungsgebuehr), nameof(instanzDaten.Aktiv), nameof(instanzDaten.MitGegnerAnwaltskosten)
					),
				GetPropertyDictionary(
					instanzDaten.Gegner, nameof(instanzDaten.Gegner.EinfacheGebuehr), nameof(instanzDaten.Gegner.EinfacheGebuehrVergleichsmehrwert), nameof(instanzDaten.Gegner.EinfacheGebuehrGesamt)
					)
				);
			AddUpdateHandler(() => UpdateGerichtskosten(instanzDaten),
				GetPropertyDictionary(
					Basis, nameof(Basis.GerichtskostenBasis),
					instanzDaten, nameof(instanzDaten.Streitwert), nameof(instanzDaten.Vergleichsmehrwertbetrag), nameof(instanzDaten.QuoteGerichtskosten), nameof(instanzDaten.MitEinigungsgebuehr), nameof(instanzDaten.Aktiv)
					),
				GetPropertyDictionary(
					instanzDaten, nameof(instanzDaten.Gerichtskosten)
					)
				);
		}


		#region QuotenUpdateHandler

		/// <summary>
		/// Rounded to one decimal. With a base of 0.8, a step of 0.3, a cap of 2.0 and 3 clients:
		/// 0.8 + min(0.6, 2.0) = 1.4.
		/// </summary>
		protected virtual void UpdateQuoteDifferenzVerfahrensgebuehrVertretung()
		{
			var quoteDifferenzVerfahrensgebuehr = Round(_basisQuoteDifferenzVerfahrensgebuehr + GetErhoehung(Basis.AnzahlMandanten), 1);
			ErsteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr = quoteDifferenzVerfahrensgebuehr;
			ZweiteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr = quoteDifferenzVerfahrensgebuehr;
			DritteInstanz.Vertretung.QuoteDifferenzVerfahrensgebuehr = quoteDifferenzVerfahrensgebuehr;
		}

		/// <summary>
		/// Each opposing lawyer beyond the first adds one plain base quota and takes one opponent
		/// with it. The raise for the remaining opponents applies only once, on the last lawyer.
		/// Example with 3 opponents, 2 lawyers and base b: one loop pass gives b and leaves 2
		/// opponents, so the result is b + b + GetErhoehung(2). With 0 opponents or 0 lawyers the
		/// quota is 0.
		/// </summary>
		protected virtual void UpdateQuoteDifferenzVerfahrensgebuehrGegner()
		{
			var timesToIterate = Math.Min(Basis.AnzahlGegnerischeRA, Basis.AnzahlGegner);
			var anzahlGegner = Basis.AnzahlGegner;
			var quote = 0m;
			if (timesToIterate > 0)
			{
				while (timesToIterate > 1)
				{
					quote += _basisQuoteDifferenzVerfahrensgebuehr;
					anzahlGegner--;
					timesToIterate--;
				}
				quote = Round(quote + _basisQuoteDifferenzVerfahrensgebuehr + GetErhoehung(anzahlGegner), 1);
			}
			ErsteInstanz.Gegner.QuoteDifferenzVerfahrensgebuehr = quote;
			ZweiteInstanz.Gegner.QuoteDifferenzVerfahrensgebuehr = quote;
			DritteInstanz.Gegner.QuoteDifferenzVerfahrensgebuehr = quote;
		}

		protected virtual void UpdateAktiv()
		{
			Aussergerichtlich.Aktiv = Basis.MitAussergerichtlichenKosten;
			ErsteInstanz.Aktiv = Basis.MitErsterInstanz;
			ZweiteInstanz.Aktiv = Basis.MitZweiterInstanz;
			DritteInstanz.Aktiv = Basis.MitDritterInstanz;
		}

		/// <summary>
		/// The simple fee comes from the dispute value under the chosen fee basis, always without
		/// the PKH table. It is 0 when out-of-court costs are off.
		/// </summary>
		protected virtual void UpdateAussergerichtlicheGrundgebuehr()
		{
			Aussergerichtlich.EinfacheGebuehr = (Aussergerichtlich.Aktiv) ? (Round(_gebuehrenrechner.GetGebuehr(Round(Basis.Streitwert), Basis.Grundlage, false))) : 0m;
		}

		/// <summary>
		/// Same raise per extra client as in the courts, rounded to one decimal. The validation
		/// predicate then checks the result against _maxQuoteGebuerhenAussergerichtlich.
		/// </summary>
		protected virtual void UpdateAussergerichtlicheQuote()
		{
			Aussergerichtlich.QuoteGeschaeftsgebuehr = Round(_basisQuoteGebuerhenAussergerichtlich + GetErhoehung(Basis.AnzahlMandanten), 1);
		}

		/// <summary>
		/// Copies the base rate into all seven fee blocks, so each block's tax handler sees its own
		/// Umsatzsteuersatz change.
		/// </summary>
		protected virtual void UpdateUmsatzsteuersatz()
		{
			Aussergerichtlich.Umsatzsteuersatz = Basis.Umsatzsteuersatz;
			ErsteInstanz.Vertretung.Umsatzsteuersatz = Basis.Umsatzsteuersatz;
			ErsteInstanz.Gegner.Umsatzsteuersatz = Basis.Umsatzsteuersatz;
			ZweiteInstanz.Vertretung.Umsatzsteuersatz = Basis.Umsatzsteuersatz;
			ZweiteInstanz.Gegner.Umsatzsteuersatz = Basis.Umsatzsteuersatz;
			DritteInstanz.Vertretung.Umsatzsteuersatz = Basis.Umsatzsteuersatz;
			DritteInstanz.Gegner.Umsatzsteuersatz = Basis.Umsatzsteuersatz;
		}

		protected virtual void UpdateQuoteVerfahrensgebuehrVertretung()
		{
			// The own side always counts as one lawyer, so only the number of clients raises the
			// quota.
			var quoteVertretung = GetQuoteVerfahrensgebuehr(mandanten: Basis.AnzahlMandanten, anwaelte: 1);
			ErsteInstanz.Vertretung.QuoteVerfahrensgebuehr = quoteVertretung.Item1;
			ZweiteInstanz.Vertretung.QuoteVerfahrensgebuehr = quoteVertretung.Item2;
			DritteInstanz.Vertretung.QuoteVerfahrensgebuehr = quoteVertretung.Item3;
		}

		protected virtual void UpdateQuoteVerfahrensgebuehrGegner()
		{
			var quoteGegner = GetQuoteVerfahrensgebuehr(mandanten: Basis.AnzahlGegner, anwaelte: Basis.AnzahlGegnerischeRA);
			ErsteInstanz.Gegner.QuoteVerfahrensgebuehr = quoteGegner.Item1;
			ZweiteInstanz.Gegner.QuoteVerfahrensgebuehr = quoteGegner.Item2;
			DritteInstanz.Gegner.QuoteVerfahrensgebuehr = quoteGegner.Item3;
		}

		protected virtual void UpdateQuoteZusatzgebuehrVertretung()
		{
			ErsteInstanz.Vertretung.QuoteZusatzgebuehr = _quoteZusatzgebuehr;
			ZweiteInstanz.Vertretung.QuoteZusatzgebuehr = _quoteZusatzgebuehr;
			DritteInstanz.Vertretung.QuoteZusatzgebuehr = _quoteZusatzgebuehr;
		}

		/// <summary>
		/// Opponent quotas scale by the number of opponent–lawyer pairs, min(AnzahlGegner,
		/// AnzahlGegnerischeRA). With 3 opponents and 2 lawyers the factor is 2; with either count
		/// at 0 the quota is 0.
		/// </summary>
		protected virtual void UpdateQuoteZusatzgebuehrGegner()
		{
			var multiply = Math.Min(Basis.AnzahlGegner,Basis.AnzahlGegnerischeRA);
			ErsteInstanz.Gegner.QuoteZusatzgebuehr = Round(_quoteZusatzgebuehr * multiply, 1);
			ZweiteInstanz.Gegner.QuoteZusatzgebuehr = Round(_quoteZusatzgebuehr * multiply, 1);
			DritteInstanz.Gegner.QuoteZusatzgebuehr = Round(_quoteZusatzgebuehr * multiply, 1);
		}

		/// <summary>
		/// The first instance has its own settlement quota, and the second and third share one.
		/// </summary>
		protected virtual void UpdateQuoteEinigungsgebuehrVertretung()
		{
			ErsteInstanz.Vertretung.QuoteEinigungsgebuehr = _quoteEinigungsgebuehrErste;
			ZweiteInstanz.Vertretung.QuoteEinigungsgebuehr = _quoteEinigungsgebuehrZweiteDritte;
			DritteInstanz.Vertretung.QuoteEinigungsgebuehr = _quoteEinigungsgebuehrZweiteDritte;
		}

		/// <summary>
		/// Not rounded, unlike the Zusatzgebuehr quota above. The quota is a parameter times a
		/// whole number, so no extra decimals are added.
		/// </summary>
		protected virtual void UpdateQuoteEinigungsgebuehrGegner()
		{
			var multiply = Math.Min(Basis.AnzahlGegner,Basis.AnzahlGegnerischeRA);
			ErsteInstanz.Gegner.QuoteEinigungsgebuehr = _quoteEinigungsgebuehrErste * multiply;
			ZweiteInstanz.Gegner.QuoteEinigungsgebuehr = _quoteEinigungsgebuehrZweiteDritte * multiply;
			DritteInstanz.Gegner.QuoteEinigungsgebuehr = _quoteEinigungsgebuehrZweiteDritte * multiply;
		}

		protected virtual void UpdateQuoteDifferentEinigungsgebuehrVertretung()
		{
			ErsteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr = _quoteDifferenzEinigungsgebuehr;
			ZweiteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr = _quoteDifferenzEinigungsgebuehr;
			DritteInstanz.Vertretung.QuoteDifferenzEinigungsgebuehr = _quoteDifferenzEinigungsgebuehr;
		}

		protected virtual void UpdateQuoteDifferentEinigungsgebuehrGegner()
		{
			var multiply = Math.Min(Basis.AnzahlGegner, Basis.AnzahlGegnerischeRA);
			ErsteInstanz.Gegner.QuoteDifferenzEinigungsgebuehr = _quoteDifferenzEinigungsgebuehr * multiply;
			ZweiteInstanz.Gegner.QuoteDifferenzEinigungsgebuehr = _quoteDifferenzEinigungsgebuehr * multiply;
			DritteInstanz.Gegner.QuoteDifferenzEinigungsgebuehr = _quoteDifferenzEinigungsgebuehr * multiply;
		}

		/// <summary>
		/// The third instance uses its own appointment fee quota, and the first two share one.
		/// </summary>
		protected virtual void UpdateQuoteTerminsgebuehrVertretung()
		{
			ErsteInstanz.Vertretung.QuoteTerminsgebuehr = _quoteTerminsgebuehrErsteZweite;
			ZweiteInstanz.Vertretung.QuoteTerminsgebuehr = _quoteTerminsgebuehrErsteZweite;
			DritteInstanz.Vertretung.QuoteTerminsgebuehr = _quoteTerminsgebuehrDritte;
		}

		protected virtual void UpdateQuoteTerminsgebuehrGegner()
		{
			var multiply = Math.Min(Basis.AnzahlGegner,Basis.AnzahlGegnerischeRA);
			ErsteInstanz.Gegner.QuoteTerminsgebuehr = _quoteTerminsgebuehrErsteZweite * multiply;
			ZweiteInstanz.Gegner.QuoteTerminsgebuehr = _quoteTerminsgebuehrErsteZweite * multiply;
			DritteInstanz.Gegner.QuoteTerminsgebuehr = _quoteTerminsgebuehrDritte * multiply;
		}

		protected virtual void UpdateMaximaleAuslagenpauschaleVertretung()
		{
			ErsteInstanz.Vertretung.MaximaleAuslagenpauschale = _maxAuslagen;
			ZweiteInstanz.Vertretung.MaximaleAuslagenpauschale = _maxAuslagen;
			DritteInstanz.Vertretung.MaximaleAuslagenpauschale = _maxAuslagen;
		}

		protected virtual void UpdateMaximaleAuslagenpauschaleGegner()
		{
			var multiply = Math.Min(Basis.AnzahlGegner,Basis.AnzahlGegnerischeRA);
			ErsteInstanz.Gegner.MaximaleAuslagenpauschale = _maxAuslagen * multiply;
			ZweiteInstanz.Gegner.MaximaleAuslagenpauschale = _maxAuslagen * multiply;
			DritteInstanz.Gegner.MaximaleAuslagenpauschale = _maxAuslagen * multiply;
		}

		protected virtual void UpdateMitEigenenAnwaltskosten()
		{
			ErsteInstanz.MitEigenenAnwaltskosten = Basis.MitEigenenAnwaltskosten;
			ZweiteInstanz.MitEigenenAnwaltskosten = Basis.MitEigenenAnwaltskosten;
			DritteInstanz.MitEigenenAnwaltskosten = Basis.MitEigenenAnwaltskosten;
		}

		protected virtual void UpdateMitGegnerAnwaltskosten()
		{
			ErsteInstanz.MitGegnerAnwaltskosten = Basis.MitGegnerAnwaltskosten;
			ZweiteInstanz.MitGegnerAnwaltskosten = Basis.MitGegnerAnwaltskosten;
			DritteInstanz.MitGegnerAnwaltskosten = Basis.MitGegnerAnwaltskosten;
		}

		protected virtual void UpdateAnwaltskostenAktive(Data.InstanzDaten instanzDaten)
		{
			instanzDaten.Vertretung.Aktiv = instanzDaten.MitEigenenAnwaltskosten;
			instanzDaten.Gegner.Aktiv = instanzDaten.MitGegnerAnwaltskosten;
		}

		/// <summary>
		/// Only the first active court instance after an out-of-court stage receives the credit.
		/// Example: out-of-court plus only the second instance gives mitZweiter = true and the
		/// others false. With out-of-court off, every credit is 0. The opponent's credit is always
		/// set to 0.
		/// </summary>
		protected virtual void UpdateAnrechenbareGebuehr()
		{
			var mitErster = Basis.MitAussergerichtlichenKosten && Basis.MitErsterInstanz;
			var mitZweiter = Basis.MitAussergerichtlichenKosten && !Basis.MitErsterInstanz && Basis.MitZweiterInstanz;
			var mitDritter = Basis.MitAussergerichtlichenKosten && !Basis.MitErsterInstanz && !Basis.MitZweiterInstanz && Basis.MitDritterInstanz;
			ErsteInstanz.Vertretung.AnrechenbareGebuehr = mitErster ? GetAnrechnung(ErsteInstanz) : 0m;
			ZweiteInstanz.Vertretung.AnrechenbareGebuehr = mitZweiter ? GetAnrechnung(ZweiteInstanz) : 0m;
			DritteInstanz.Vertretung.AnrechenbareGebuehr = mitDritter ? GetAnrechnung(DritteInstanz) : 0m;
			ErsteInstanz.Gegner.AnrechenbareGebuehr = 0;
			ZweiteInstanz.Gegner.AnrechenbareGebuehr = 0;
			DritteInstanz.Gegner.AnrechenbareGebuehr = 0;
		}

		/// <summary>
		/// Only the highest active stage carries the settlement fee: third over second over first
		/// over out-of-court. If MitEinigung is set but no stage is active, none of the branches
		/// runs and the flags keep their previous values.
		/// </summary>
		protected virtual void UpdateMitEinigungsgebuehr()
		{
			if (!Basis.MitEinigung)
			{
				Aussergerichtlich.MitEinigungsgebuehr = false;
				ErsteInstanz.MitEinigungsgebuehr = false;
				ZweiteInstanz.MitEinigungsgebuehr = false;
				DritteInstanz.MitEinigungsgebuehr = false;
				return;
			}
			if (Basis.MitDritterInstanz)
			{
				Aussergerichtlich.MitEinigungsgebuehr = false;
				ErsteInstanz.MitEinigungsgebuehr = false;
				ZweiteInstanz.MitEinigungsgebuehr = false;
				DritteInstanz.MitEinigungsgebuehr = true;
			}
			else if (Basis.MitZweiterInstanz)
			{
				Aussergerichtlich.MitEinigungsgebuehr = false;
				ErsteInstanz.MitEinigungsgebuehr = false;
				ZweiteInstanz.MitEinigungsgebuehr = true;
				DritteInstanz.MitEinigungsgebuehr = false;
			}
			else if (Basis.MitErsterInstanz)
			{
				Aussergerichtlich.MitEinigungsgebuehr = false;
				ErsteInstanz.MitEinigungsgebuehr = true;
				ZweiteInstanz.MitEinigungsgebuehr = false;
				DritteInstanz.MitEinigungsgebuehr = false;
			}
			else if (Basis.MitAussergerichtlichenKosten)
			{
				Aussergerichtlich.MitEinigungsgebuehr = true;
				ErsteInstanz.MitEinigungsgebuehr = false;
				ZweiteInstanz.MitEinigungsgebuehr = false;
				DritteInstanz.MitEinigungsgebuehr = false;
			}
		}

		/// <summary>
		/// Result is rounded to cents. Stage sums are added only when their switch is on, and
		/// instance sums only when court representation is on as well.
		/// </summary>
		protected virtual void UpdateGesamtsumme()
		{
			decimal result = 0;
			if (Basis.MitAussergerichtlichenKosten)
				result += Aussergerichtlich.Summe;
			if (Basis.MitGerichtlicherVertretung)
			{
				if (Basis.MitErsterInstanz)
					result += ErsteInstanz.Summe;
				if (Basis.MitZweiterInstanz)
					result += ZweiteInstanz.Summe;
				if (Basis.MitDritterInstanz)
					result += DritteInstanz.Summe;
			}
			KostensatzDaten.Gesamtsumme = Round(result);
		}

		/// <summary>
		/// The stored Summe is used as it stands, without checking Aussergerichtlich.Aktiv. The
		/// Basis switch alone decides whether it counts.
		/// </summary>
		protected virtual void UpdateSummeVorherigerInstanzenErste()
		{
			decimal result = 0;
			if (Basis.MitAussergerichtlichenKosten)
				result += Aussergerichtlich.Summe;
			ErsteInstanz.SummeVorherigerInstanzen = result;
		}

		protected virtual void UpdateSummeVorherigerInstanzenZweite()
		{
			decimal result = 0;
			if (Basis.MitAussergerichtlichenKosten)
				result += Aussergerichtlich.Summe;
			if (Basis.MitErsterInstanz)
				result += ErsteInstanz.Summe + ErsteInstanz.WeitereKosten;
			ZweiteInstanz.SummeVorherigerInstanzen = result;
		}

		protected virtual void UpdateSummeVorherigerInstanzenDritte()
		{
			decimal result = 0;
			if (Basis.MitAussergerichtlichenKosten)
				result += Aussergerichtlich.Summe;
			if (Basis.MitErsterInstanz)
				result += ErsteInstanz.Summe + ErsteInstanz.WeitereKosten;
			if (Basis.MitZweiterInstanz)
				result += ZweiteInstanz.Summe + ZweiteInstanz.WeitereKosten;
			DritteInstanz.SummeVorherigerInstanzen = result;
		}

		/// <summary>
		/// Builds one row per ratio i/Quotelung, for i from 0 to Quotelung, so Quotelung = 10 gives
		/// 11 rows from 0 to 1 in steps of 0.1. Validation keeps Quotelung between 1 and 1000,
		/// which also prevents division by zero here.
		/// </summary>
		protected virtual void UpdateQuotentabelle()
		{
			var entries = new List<Data.EintragQuotentabelle>();

			// normale Einträge
			for (int i = 0; i <= Quotentabelle.Quotelung; i++)
			{
				// Decimal division can give inexact ratios, for example 1/3 = 0.3333…, so
				// break-even quotes rarely match a row exactly unless they fall on a tidy step.
				decimal quote = ((decimal)i) / ((decimal)Quotentabelle.Quotelung);
				entries.Add(GetQuotenEintrag(quote));
			}

			// BreakEven Quote einfügen
			var breakEvenQuoten = new List<decimal>();
			if (Basis.MitErsterInstanz)
			{
				// The break-even ratio is K / (K + S), where K is the cumulative cost and S is the
				// claim. With K = 3000 and S = 7000 it is 0.3. When K + S is 0 the ratio is set to
				// 1 to avoid dividing by zero.
				decimal streitwert = (Quotentabelle.StreitwertIstKlageforderung) ? ErsteInstanz.Streitwert : Quotentabelle.AlternativeKlageforderung;
				decimal x = ErsteInstanz.KumulierteSumme + streitwert;
				decimal quote = (x != 0m) ? (ErsteInstanz.KumulierteSumme / x) : 1m;
				Quotentabelle.BreakEvenQuoteErsteInstanz = quote;
				breakEvenQuoten.Add(quote);
			}
			if (Basis.MitZweiterInstanz)
			{
				decimal streitwert = (Quotentabelle.StreitwertIstKlageforderung) ? ZweiteInstanz.Streitwert : Quotentabelle.AlternativeKlageforderung;
				decimal x = ZweiteInstanz.KumulierteSumme + streitwert;
				decimal quote = (x != 0m) ? (ZweiteInstanz.KumulierteSumme / x) : 1m;
				Quotentabelle.BreakEvenQuoteZweiteInstanz = quote;
				breakEvenQuoten.Add(quote);
			}
			if (Basis.MitDritterInstanz)
			{
				decimal streitwert = (Quotentabelle.StreitwertIstKlageforderung) ? DritteInstanz.Streitwert : Quotentabelle.AlternativeKlageforderung;
				decimal x = DritteInstanz.KumulierteSumme + streitwert;
				decimal quote = (x != 0m) ? (DritteInstanz.KumulierteSumme / x) : 1m;
				Quotentabelle.BreakEvenQuoteDritteInstanz = quote;
				breakEvenQuoten.Add(quote);
			}

			// A break-even ratio becomes a new row only if no row has exactly that ratio. Distinct
			// stops two instances with the same ratio from adding duplicate rows.
			foreach (var quote in breakEvenQuoten.Distinct().Where(q => !entries.Any(e => e.Quote == q)))
				entries.Add(GetQuotenEintrag(quote));

			// Einträge in Quotentabelle setzen
			foreach (var entry in entries.Where(e => breakEvenQuoten.Contains(e.Quote)))
				entry.IsBreakEvenQuote = true;

			// Sorting puts the inserted break-even rows among the regular steps.
			Quotentabelle.Eintraege = entries.OrderBy(x => x.Quote).ToList();
		}

		/// <summary>
		/// For ratio q, the claimant's result is q·S − (1 − q)·K and the opponent's is −q·(K + S).
		/// With S = 7000, K = 3000 and q = 0.3, the claimant gets 2100 − 2100 = 0, which is why K /
		/// (K + S) is the break-even ratio. The opponent gets −3000.
		/// </summary>
		private Data.EintragQuotentabelle GetQuotenEintrag(decimal quote)
		{
			var eintrag = new Data.EintragQuotentabelle { Quote = quote };
			if (Basis.MitErsterInstanz)
			{
				decimal streitwert = (Quotentabelle.StreitwertIstKlageforderung) ? ErsteInstanz.Streitwert : Quotentabelle.AlternativeKlageforderung;
				eintrag.ErsteInstanzKlaeger = quote * streitwert - (1m - quote) * ErsteInstanz.KumulierteSumme;
				eintrag.ErsteInstanzGegner = -quote * (ErsteInstanz.KumulierteSumme + streitwert);
			}
			if (Basis.MitZweiterInstanz)
			{
				decimal streitwert = (Quotentabelle.StreitwertIstKlageforderung) ? ZweiteInstanz.Streitwert : Quotentabelle.AlternativeKlageforderung;
				eintrag.ZweiteInstanzKlaeger = quote * streitwert - (1m - quote) * ZweiteInstanz.KumulierteSumme;
				eintrag.ZweiteInstanzGegner = -quote * (ZweiteInstanz.KumulierteSumme + streitwert);
			}
			if (Basis.MitDritterInstanz)
			{
				decimal streitwert = (Quotentabelle.StreitwertIstKlageforderung) ? DritteInstanz.Streitwert : Quotentabelle.AlternativeKlageforderung;
				eintrag.DritteInstanzKlaeger = quote * streitwert - (1m - quote) * DritteInstanz.KumulierteSumme;
				eintrag.DritteInstanzGegner = -quote * (DritteInstanz.KumulierteSumme + streitwert);
			}
			return eintrag;
		}

		#endregion

		#region AussergerichtlichenUpdateHandler

		protected virtual void UpdateGeschaeftsgebuehrGebuehrAussergerichtlich()
		{
			// Rounded to cents. Example: simple fee 300 with quota 1.3 gives 390.
			Aussergerichtlich.Geschaeftsgebuehr = Round(Aussergerichtlich.EinfacheGebuehr * Aussergerichtlich.QuoteGeschaeftsgebuehr);
		}

		protected virtual void UpdateEinigungsGebuehrAussergerichtlich()
		{
			Aussergerichtlich.Einigungsgebuehr = Aussergerichtlich.MitEinigungsgebuehr ?
				Round(_quoteEinigungsgebuehrAussergerichtlich * Aussergerichtlich.EinfacheGebuehr) : 0m;
		}

		/// <summary>
		/// The expense flat rate is a share of the fees, capped. With a share of 0.2, fees of 390
		/// and a cap of 20, min(78, 20) gives 20.
		/// </summary>
		protected virtual void UpdateAuslagenAussergerichtlich()
		{
			Aussergerichtlich.Auslagen = Round(
				Math.Min(_gebuehrenanteilAuslagenAussergerichtlich * (Aussergerichtlich.Geschaeftsgebuehr + Aussergerichtlich.Einigungsgebuehr), _maxAuslagenAussergerichtlich));
		}

		protected virtual void UpdateUmsatzsteuerUndSummeAussergerichtlich()
		{
			// The tax rate is a percentage, hence the factor 0.01. A basis of 410 at a rate of 19
			// gives 77.90 tax and a sum of 487.90.
			var basis = Aussergerichtlich.Geschaeftsgebuehr + Aussergerichtlich.Einigungsgebuehr + Aussergerichtlich.Auslagen;
			Aussergerichtlich.Umsatzsteuer = Round(basis * Aussergerichtlich.Umsatzsteuersatz * 0.01m);
			Aussergerichtlich.Summe = basis + Aussergerichtlich.Umsatzsteuer;
		}

		#endregion

		#region InstanzUpdateHandler

		protected virtual void UpdateVergleichsmehrwertbetrag(Data.InstanzDaten instanzDaten)
		{
			if (!instanzDaten.Aktiv)
			{
				instanzDaten.Vergleichsmehrwertbetrag = 0;
			}
		}

		/// <summary>
		/// Picks the quota by comparing object references with the three instance properties. Any
		/// other InstanzDaten object throws InvalidOperationException.
		/// </summary>
		protected virtual void UpdateQuoteGerichtskosten(Data.InstanzDaten instanzDaten)
		{
			if (instanzDaten.MitEinigungsgebuehr)
			{
				instanzDaten.QuoteGerichtskosten = (instanzDaten == ErsteInstanz) ? _quoteGerichtskostenEinigungErste : ((instanzDaten == ZweiteInstanz) ? _quoteGerichtskostenEinigungZweite : ((instanzDaten == DritteInstanz) ? _quoteGerichtskostenEinigungDritte : throw new InvalidOperationException("Falsche Instanz")));
			}
			else
			{
				instanzDaten.QuoteGerichtskosten = (instanzDaten == ErsteInstanz) ? _quoteGerichtskostenErste : ((instanzDaten == ZweiteInstanz) ? _quoteGerichtskostenZweite : ((instanzDaten == DritteInstanz) ? _quoteGerichtskostenDritte : throw new InvalidOperationException("Falsche Instanz")));
			}
		}

		/// <summary>
		/// Court costs are always included; the lawyer sums are added only when their switches are
		/// on. The result is rounded to cents.
		/// </summary>
		protected virtual void UpdateSumme(Data.InstanzDaten instanzDaten)
		{
			var result = instanzDaten.Gerichtskosten;
			if (instanzDaten.MitEigenenAnwaltskosten)
				result += instanzDaten.Vertretung.Summe;
			if (instanzDaten.MitGegnerAnwaltskosten)
				result += instanzDaten.Gegner.Summe;
			instanzDaten.Summe = Round(result);
		}

		/// <summary>
		/// Running total up to this stage: earlier stages, this instance's sum and its further
		/// costs. It is 0 when the instance is inactive, which also feeds a 0 cost into the
		/// Quotentabelle.
		/// </summary>
		protected virtual void UpdateKumulierteSumme(Data.InstanzDaten instanzDaten)
		{
			instanzDaten.KumulierteSumme = (instanzDaten.Aktiv) ? Round(instanzDaten.SummeVorherigerInstanzen + instanzDaten.Summe + instanzDaten.WeitereKosten) : 0m;
		}

		#endregion

		#region Anwaltskosten

		/// <summary>
		/// The procedure fee uses the simple fee on the dispute value alone. The appointment fee
		/// below uses the fee on dispute value plus settlement extra value.
		/// </summary>
		protected virtual void UpdateVerfahrensgebuehr(Data.AnwaltskostenDaten anwaltskostenDaten, Data.InstanzDaten instanzDaten)
		{
			anwaltskostenDaten.Verfahrensgebuehr = Round(anwaltskostenDaten.EinfacheGebuehr * anwaltskostenDaten.QuoteVerfahrensgebuehr);
		}

		protected virtual void UpdateDifferenzVerfahrensgebuehr(Data.AnwaltskostenDaten anwaltskostenDaten, Data.InstanzDaten instanzDaten)
		{
			if (instanzDaten.MitEinigungsgebuehr)
			{
				anwaltskostenDaten.DifferenzVerfahrensgebuehr = GetDifferenzVerfahrensGebuehrBeiEinigung(
					anwaltskostenDaten.QuoteVerfahrensgebuehr, anwaltskostenDaten.QuoteDifferenzVerfahrensgebuehr, anwaltskostenDaten.EinfacheGebuehr, anwaltskostenDaten.EinfacheGebuehrVergleichsmehrwert, anwaltskostenDaten.EinfacheGebuehrGesamt, anwaltskostenDaten.AnrechenbareGebuehr);
			}
			else
			{
				anwaltskostenDaten.DifferenzVerfahrensgebuehr = 0;
			}
		}

		/// <summary>
		/// The difference fee is the quota times the fee on the extra value, limited so that the
		/// combined procedure fees do not exceed the higher quota on the total value plus the
		/// credit. Example: qV = 1.3, qD = 0.8, simple fee 100, extra-value fee 60, total fee 140,
		/// credit 0. Then g41 = 48 and g42 − 130 = 182 − 130 = 52, so the result is 48. Negative
		/// results are clamped to 0.
		/// </summary>
		private decimal GetDifferenzVerfahrensGebuehrBeiEinigung(decimal quoteVerfahrensgebuehr, decimal quoteDifferenzVerfahrensgebuehr, decimal einfacheGebuehr, decimal einfacheGebuehrVergleichsmehrwert, decimal einfacheGebuehrGesamt, decimal anrechenbareGebuehr)
		{
			var g41 = quoteDifferenzVerfahrensgebuehr * einfacheGebuehrVergleichsmehrwert;
			var g42 = Math.Max(quoteDifferenzVerfahrensgebuehr, quoteVerfahrensgebuehr)
						  * einfacheGebuehrGesamt
						  + anrechenbareGebuehr;
			var g43 = Math.Min(g41, g42 - (quoteVerfahrensgebuehr * einfacheGebuehr));
			return Round(Math.Max(0, g43));
		}

		protected virtual void UpdateTerminsgebuehr(Data.AnwaltskostenDaten anwaltskostenDaten)
		{
			anwaltskostenDaten.Terminsgebuehr = Round(anwaltskostenDaten.EinfacheGebuehrGesamt * anwaltskostenDaten.QuoteTerminsgebuehr);
		}

		protected virtual void UpdateZusatzegebuehr(Data.AnwaltskostenDaten anwaltskostenDaten, Data.InstanzDaten instanzDaten)
		{
			anwaltskostenDaten.Zusatzgebuehr = GetZusatzegebuehr(instanzDaten.MitZusatzgebuehr, anwaltskostenDaten.QuoteZusatzgebuehr, anwaltskostenDaten.EinfacheGebuehr);
		}

		/// <summary>
		/// Returns 0 when the instance has no additional fee, otherwise the quota times the simple
		/// fee rounded to cents. It is shared with GetAnrechnung so both compute this fee the same
		/// way.
		/// </summary>
		private decimal GetZusatzegebuehr(bool mitZusatzegebuehr, decimal quoteZusatzegebuehr, decimal einfacheGebuehr)
		{
			if (!mitZusatzegebuehr)
				return 0;
			return Round(quoteZusatzegebuehr * einfacheGebuehr);
		}

		protected virtual void UpdateEinigungsgebuehr(Data.AnwaltskostenDaten anwaltskostenDaten, Data.InstanzDaten instanzDaten)
		{
			anwaltskostenDaten.Einigungsgebuehr = (instanzDaten.MitEinigungsgebuehr) ?
			GetEinigungsgebuehrBeiEinigung(anwaltskostenDaten.EinfacheGebuehr, anwaltskostenDaten.QuoteEinigungsgebuehr) : 0;
		}

		private decimal GetEinigungsgebuehrBeiEinigung(decimal einfacheGebuehr, decimal quoteEinigungsgebuehr)
		{
			return Round(einfacheGebuehr * quoteEinigungsgebuehr);
		}

		protected virtual void UpdateDifferenzEinigungsgebuehr(Data.AnwaltskostenDaten anwaltskostenDaten, Data.InstanzDaten instanzDaten)
		{
			if (instanzDaten.MitEinigungsgebuehr)
			{
				anwaltskostenDaten.DifferenzEinigungsgebuehr = GetDifferenzeinigungsgebuehrBeiEinigung(
					anwaltskostenDaten.QuoteEinigungsgebuehr, anwaltskostenDaten.QuoteDifferenzEinigungsgebuehr, anwaltskostenDaten.EinfacheGebuehrVergleichsmehrwert, anwaltskostenDaten.EinfacheGebuehrGesamt, anwaltskostenDaten.Einigungsgebuehr);
			}
			else
			{
				anwaltskostenDaten.DifferenzEinigungsgebuehr = 0;
			}
		}

		/// <summary>
		/// Same limiting scheme as the procedure fee. Example: qE = 1.0, qDE = 1.5, extra-value fee
		/// 60, total fee 140, settlement fee 100. Then g45 = 90 and g46 − 100 = 210 − 100 = 110, so
		/// the result is 90. Negative results are clamped to 0.
		/// </summary>
		private decimal GetDifferenzeinigungsgebuehrBeiEinigung(decimal quoteEinigungsgebuehr, decimal quoteDifferenzEinigungsgebuehr, decimal einfacheGebuehrVergleichsmehrwert, decimal einfacheGebuehrGesamt, decimal einigungsgebuehr)
		{
			var g45 = quoteDifferenzEinigungsgebuehr * einfacheGebuehrVergleichsmehrwert;
			var g46 = (Math.Max(quoteEinigungsgebuehr, quoteDifferenzEinigungsgebuehr) * einfacheGebuehrGesamt);
			var g47 = Math.Min(g45, g46 - einigungsgebuehr);
			return Round(Math.Max(g47, 0));
		}

		/// <summary>
		/// 	Zu (WPG-1)*Auslagen:
		///		Die Auslagenpauschale nach Nr. 7002 VV beträgt höchstens 20,00 Euro. Sollen mehrere Auftraggeber vertreten werden, kann sich der Betrag nach Nr. 7001 VV auf höchstens 30,00 Euro erhöhen.
		/// </summary>
		protected virtual void UpdateAuslagen(Data.AnwaltskostenDaten anwaltskostenDaten)
		{
			// AnrechenbareGebuehr is an input of this handler's registration but is not part of
			// this sum, so the credit does not reduce the expense base. Example: fees of 300 with
			// a share of 0.2 and a cap of 20 give min(60, 20) = 20.
			var teile = anwaltskostenDaten.Verfahrensgebuehr + anwaltskostenDaten.DifferenzVerfahrensgebuehr +
						anwaltskostenDaten.Einigungsgebuehr + anwaltskostenDaten.DifferenzEinigungsgebuehr +
						anwaltskostenDaten.Terminsgebuehr + anwaltskostenDaten.Zusatzgebuehr;
			anwaltskostenDaten.Auslagen = Round(Math.Min(_gebuehrenanteilAuslagen * teile, anwaltskostenDaten.MaximaleAuslagenpauschale));
		}

		/// <summary>
		/// The credit is subtracted before tax, so tax applies to the net amount. SonstigeKosten
		/// are taxed along with the fees. An inactive block gets 0 for both tax and sum, whatever
		/// fee amounts it still holds.
		/// </summary>
		protected virtual void UpdateUmsatzesteuerUndSumme(Data.AnwaltskostenDaten anwaltskostenDaten)
		{
			if (anwaltskostenDaten.Aktiv)
			{
				var teiler = (anwaltskostenDaten.Verfahrensgebuehr + anwaltskostenDaten.DifferenzVerfahrensgebuehr +
							  anwaltskostenDaten.Terminsgebuehr + anwaltskostenDaten.Zusatzgebuehr +
							  anwaltskostenDaten.Einigungsgebuehr + anwaltskostenDaten.DifferenzEinigungsgebuehr +
							  anwaltskostenDaten.Auslagen +
							  anwaltskostenDaten.SonstigeKosten
							  - anwaltskostenDaten.AnrechenbareGebuehr);
				anwaltskostenDaten.Umsatzsteuer = Round(0.01m * anwaltskostenDaten.Umsatzsteuersatz * teiler);
				anwaltskostenDaten.Summe = Round(teiler + anwaltskostenDaten.Umsatzsteuer);
			}
			else
			{
				anwaltskostenDaten.Umsatzsteuer = 0;
				anwaltskostenDaten.Summe = 0;
			}
		}

		#endregion
		#endregion

		#region Instanz
		protected virtual void UpdateStreitwert(Data.InstanzDaten instanzDaten)
		{
			instanzDaten.Streitwert = instanzDaten.Aktiv ? Round(Basis.Streitwert) : 0m;
		}

		/// <summary>
		/// The own side uses the instance's PKH flag for the fee table. An inactive instance sets
		/// all three simple fees to 0, so every amount built from them also becomes 0.
		/// </summary>
		protected virtual void UpdateEinfacheGebuehrenVertretung(Data.InstanzDaten instanzDaten)
		{
			if (instanzDaten.Aktiv)
			{
				GetEinfacheGebuehren(instanzDaten, instanzDaten.MitPkh, out var einfache, out var vergleichsmehrwert, out var gesamte);
				instanzDaten.Vertretung.EinfacheGebuehr = einfache;
				instanzDaten.Vertretung.EinfacheGebuehrVergleichsmehrwert = vergleichsmehrwert;
				instanzDaten.Vertretung.EinfacheGebuehrGesamt = gesamte;
			}
			else
			{
				instanzDaten.Vertretung.EinfacheGebuehr = 0m;
				instanzDaten.Vertretung.EinfacheGebuehrVergleichsmehrwert = 0m;
				instanzDaten.Vertretung.EinfacheGebuehrGesamt = 0m;
			}
		}

		/// <summary>
		/// The opponent always uses the normal table (PKH false), and gets zero simple fees when
		/// the opponent's lawyer costs are off, not only when the instance is inactive.
		/// </summary>
		protected virtual void UpdateEinfacheGebuehrenGegner(Data.InstanzDaten instanzDaten)
		{
			if (instanzDaten.Aktiv && instanzDaten.MitGegnerAnwaltskosten)
			{
				GetEinfacheGebuehren(instanzDaten, false, out var einfache, out var vergleichsmehrwert, out var gesamte);
				instanzDaten.Gegner.EinfacheGebuehr = einfache;
				instanzDaten.Gegner.EinfacheGebuehrVergleichsmehrwert = vergleichsmehrwert;
				instanzDaten.Gegner.EinfacheGebuehrGesamt = gesamte;
			}
			else
			{
				instanzDaten.Gegner.EinfacheGebuehr = 0;
				instanzDaten.Gegner.EinfacheGebuehrVergleichsmehrwert = 0;
				instanzDaten.Gegner.EinfacheGebuehrGesamt = 0;
			}
		}

		/// <summary>
		/// Without a settlement, the total fee equals the plain simple fee and the extra-value fee
		/// is 0. With one, the total is the fee on dispute value plus extra value, computed as a
		/// single amount rather than as the sum of two fees.
		/// </summary>
		private void GetEinfacheGebuehren(Data.InstanzDaten instanzDaten, bool mitPkh, out decimal einfach, out decimal vergleichsmehrwert, out decimal gesamt)
		{
			einfach = Round(_gebuehrenrechner.GetGebuehr(instanzDaten.Streitwert, Basis.Grundlage, mitPkh));
			vergleichsmehrwert = instanzDaten.MitEinigungsgebuehr ? Round(_gebuehrenrechner.GetGebuehr(instanzDaten.Vergleichsmehrwertbetrag, Basis.Grundlage, mitPkh)) : 0;
			gesamt = instanzDaten.MitEinigungsgebuehr ? Round(_gebuehrenrechner.GetGebuehr(instanzDaten.Vergleichsmehrwertbetrag + instanzDaten.Streitwert, Basis.Grundlage, mitPkh)) : einfach;
		}

		/// <summary>
		/// With a settlement that adds value, court costs are the smaller of two figures. The first
		/// is the split charge q·K(S) + qV·K(V). The second is the higher of the two quotas applied
		/// once to K(S + V). Otherwise court costs are simply q·K(S), rounded to cents. The
		/// two-argument GetGebuehr reads the court cost table, not the lawyer fee table.
		/// </summary>
		protected virtual void UpdateGerichtskosten(Data.InstanzDaten instanzDaten)
		{
			if (instanzDaten.Aktiv)
			{
				var kosten = _gebuehrenrechner.GetGebuehr(instanzDaten.Streitwert, Basis.GerichtskostenBasis);
				if (instanzDaten.Vergleichsmehrwertbetrag > 0 && instanzDaten.MitEinigungsgebuehr)
				{
					var kostenVergleichsabw = _gebuehrenrechner.GetGebuehr(instanzDaten.Vergleichsmehrwertbetrag, Basis.GerichtskostenBasis);
					var kostenVergleichsgesamt = _gebuehrenrechner.GetGebuehr(instanzDaten.Streitwert + instanzDaten.Vergleichsmehrwertbetrag, Basis.GerichtskostenBasis);
					var abwPKostenprodukt = instanzDaten.QuoteGerichtskosten * kosten + _quoteGerichtskostenAnteilVergleichsmehrwertbetrag * kostenVergleichsabw;
					var abwMaxKostenprodukt = Math.Max(_quoteGerichtskostenAnteilVergleichsmehrwertbetrag, instanzDaten.QuoteGerichtskosten) * kostenVergleichsgesamt;
					instanzDaten.Gerichtskosten = Round(Math.Min(abwPKostenprodukt, abwMaxKostenprodukt));
				}
				else
				{
					instanzDaten.Gerichtskosten = Round(instanzDaten.QuoteGerichtskosten * kosten);
				}
			}
			else
			{
				instanzDaten.Gerichtskosten = 0;
			}
		}

		/// <summary>
		/// Like the extra value, entered further costs are kept while the instance is active and
		/// cleared when it is switched off.
		/// </summary>
		protected virtual void UpdateWeitereKosten(Data.InstanzDaten instanzdaten)
		{
			if (!instanzdaten.Aktiv)
			{
				instanzdaten.WeitereKosten = 0;
			}
		}

		/// <summary>
		/// True as soon as any of the four dispute values is positive; zero and negative values do
		/// not count.
		/// </summary>
		protected virtual void UpdateIsStreitwertSet()
		{
			KostensatzDaten.IsStreitwertSet =
				Basis.Streitwert > 0
				|| ErsteInstanz.Streitwert > 0
				|| ZweiteInstanz.Streitwert > 0
				|| DritteInstanz.Streitwert > 0;
		}

		#endregion

		#region HelperMethods

		/// <summary>
		/// Splits the parties across the lawyers. Each lawyer beyond the first takes one client at
		/// the plain base quota, and the remaining clients go to one lawyer with the raise.
		/// Example: 3 clients and 2 lawyers give temp = 1, so the result is base + (base +
		/// GetErhoehung(2)). With 2 clients and 5 lawyers, temp = 2 and the rest is 0 clients, so
		/// the result is 2·base. Zero clients or zero lawyers give zero quotas.
		/// </summary>
		private Tuple<decimal, decimal, decimal> GetQuoteVerfahrensgebuehr(int mandanten, int anwaelte)
		{
			if (mandanten == 0 || anwaelte == 0) return Tuple.Create(0m, 0m, 0m);

			// Only one side of the pairing is 1 here. With one lawyer, all clients raise the
			// quota. With one client and several lawyers, GetErhoehung(1) adds nothing. Rounding
			// here is to two decimals, unlike the one-decimal quota handlers.
			if (mandanten == 1 || anwaelte == 1)
			{
				var quoteErste = Round(_basisQuoteGebuerhenErsteInstanz + GetErhoehung(mandanten));
				var quoteZweite = Round(_basisQuoteGebuerhenZweiteInstanz + GetErhoehung(mandanten));
				var quoteDritte = Round(_basisQuoteGebuerhenDritteInstanz + GetErhoehung(mandanten));
				return Tuple.Create(quoteErste, quoteZweite, quoteDritte);
			}
			else
			{
				var quoteEins = GetQuoteVerfahrensgebuehr(1, 1);
				var temp = Math.Min(anwaelte - 1, mandanten);
				var quoteRest = GetQuoteVerfahrensgebuehr(mandanten - temp, 1);
				return Tuple.Create(
					quoteEins.Item1 * temp + quoteRest.Item1,
					quoteEins.Item2 * temp + quoteRest.Item2,
					quoteEins.Item3 * temp + quoteRest.Item3);
			}
		}

		/// <summary>
		/// One client gives no raise. Each additional one adds one step, capped. Example: a step of
		/// 0.3 and a cap of 2.0 give 0.6 for 3 clients and 2.0 for 10 clients (2.7 capped). Counts
		/// of 0 or below give 0.
		/// </summary>
		private decimal GetErhoehung(int anzahltMandate)
		{
			if (anzahltMandate >= 2)
				return Math.Min(_stepGebuerhenQuote * (anzahltMandate - 1), _maxQuotenerhoehung);
			return 0;
		}

		/// <summary>
		/// Commercial rounding to two decimals by default: 2.345 becomes 2.35, where the default
		/// banker's rounding would give 2.34.
		/// </summary>
		private decimal Round(decimal value, int decimals = 2, MidpointRounding mode = MidpointRounding.AwayFromZero)
		{
			return Math.Round(value, decimals, mode);
		}

		/// <summary>
		/// The base credit is min(factor·business quota, cap) times the smaller of this instance's
		/// normal simple fee and the out-of-court simple fee. Example: 0.5·1.3 = 0.65 against a cap
		/// of 0.75 gives 0.65; with fees 400 and 300 the credit is 0.65·300 = 195. Without PKH that
		/// is the result.
		/// </summary>
		private decimal GetAnrechnung(Data.InstanzDaten instanz)
		{
			GetEinfacheGebuehren(instanz, false, out var einfacheGebuehr, out var einfacheGebuehrVergleichsmehrwert, out var einfacheGebuehrGesamt);
			var anrechenbareGesamt = Round(Math.Min(_factorAnrechnung * Aussergerichtlich.QuoteGeschaeftsgebuehr, _maxQuoteAnrechnung) * Math.Min(einfacheGebuehr, Aussergerichtlich.EinfacheGebuehr));
			if (!instanz.MitPkh)
			{
				return anrechenbareGesamt;
			}

			// With PKH, the fees are recomputed at the normal table minus the full credit and
			// compared with the stored fees, which were computed at the PKH table. Only the
			// positive excess of the stored fees over the recomputed ones is credited; otherwise
			// the credit is 0.
			var anrechenbareQuoteTeile = Round(instanz.Vertretung.QuoteVerfahrensgebuehr * einfacheGebuehr);
			var anrechenbareBeiEinigungTeile = instanz.MitEinigungsgebuehr
				? GetDifferenzVerfahrensGebuehrBeiEinigung(instanz.Vertretung.QuoteVerfahrensgebuehr, instanz.Vertretung.QuoteDifferenzVerfahrensgebuehr, einfacheGebuehr, einfacheGebuehrVergleichsmehrwert, einfacheGebuehrGesamt, anrechenbareGesamt)
				: 0;

			var termine = Round(einfacheGebuehrGesamt * instanz.Vertretung.QuoteTerminsgebuehr);
			var einigungGesamt = instanz.MitEinigungsgebuehr ? GetEinigungsgebuehrBeiEinigung(einfacheGebuehr, instanz.Vertretung.QuoteEinigungsgebuehr) : 0;
			var differenzEinigung = instanz.MitEinigungsgebuehr ? GetDifferenzeinigungsgebuehrBeiEinigung(instanz.Vertretung.QuoteEinigungsgebuehr, instanz.Vertretung.QuoteDifferenzEinigungsgebuehr, einfacheGebuehrVergleichsmehrwert, einfacheGebuehrGesamt, einigungGesamt) : 0;
			var zusatz = GetZusatzegebuehr(instanz.MitZusatzgebuehr, instanz.Vertretung.QuoteZusatzgebuehr, einfacheGebuehr);

			var abgerechneteGebuehren = anrechenbareQuoteTeile + anrechenbareBeiEinigungTeile + termine + einigungGesamt + differenzEinigung + zusatz - anrechenbareGesamt;
			// Uses the stored fee amounts, which come from the other handlers. Their registration
			// as inputs of UpdateAnrechenbareGebuehr makes the credit follow them.
			var abgerechneteGebuehrenAuslagen = instanz.Vertretung.Verfahrensgebuehr + instanz.Vertretung.DifferenzVerfahrensgebuehr + instanz.Vertretung.Terminsgebuehr + instanz.Vertretung.Einigungsgebuehr + instanz.Vertretung.DifferenzEinigungsgebuehr + instanz.Vertretung.Zusatzgebuehr;
			var ergebnis = abgerechneteGebuehrenAuslagen - abgerechneteGebuehren;

			return (ergebnis > 0) ? ergebnis : 0;
		}

		#region NotificationHandler

		private void AddUpdateHandler(Action action, IDictionary<INotifyPropertyChanged, List<string>> inputs, IDictionary<INotifyPropertyChanged, List<string>> outputs = null)
		{
			_notificationHandler.AddUpdateHandler(action, inputs, outputs);
		}

		/// <summary>
		/// Turns a flat argument list into a map from each notifier to the property names that
		/// follow it. Example: (Basis, "A", "B", ErsteInstanz, "C") gives {Basis: [A, B],
		/// ErsteInstanz: [C]}. No arguments give an empty map. Strings before the first notifier
		/// are dropped. Repeating a notifier makes Dictionary.Add throw ArgumentException, and any
		/// other argument type throws as well.
		/// </summary>
		private IDictionary<INotifyPropertyChanged, List<string>> GetPropertyDictionary(params object[] parameters)
		{
			var result = new Dictionary<INotifyPropertyChanged, List<string>>();
			INotifyPropertyChanged currentNotifier = null;
			var currentList = new List<string>();
			foreach (var item in parameters)
			{
				if (item is INotifyPropertyChanged)
				{
					if (currentNotifier != null)
						result.Add(currentNotifier, currentList);
					currentNotifier = (INotifyPropertyChanged)item;
					currentList = new List<string>();
				}
				else if (item is string)
				{
					currentList.Add((string)item);
				}
				else
				{
					throw new ArgumentException(String.Format("only {0} and {1} allowed", typeof(INotifyPropertyChanged), typeof(string)));
				}
			}
			if (currentNotifier != null)
				result.Add(currentNotifier, currentList);

			return result;
		}
		#endregion

		#region ValidationHandler

		/// <summary>
		/// Registers predicates that a new property value is checked against. Several predicates on
		/// one property all apply, as with Quotelung.
		/// </summary>
		private void InitializeValidationHandler()
		{
			InitializeValidationHandlerBasis();
			InitializeValidationHandlerAussergerichtlicheDaten();
			InitializeValidationHandlerInstanzDaten(ErsteInstanz);
			InitializeValidationHandlerInstanzDaten(ZweiteInstanz);
			InitializeValidationHandlerInstanzDaten(DritteInstanz);
			InitializeValidationHandlerQuotentabelle();
		}

		private void InitializeValidationHandlerBasis()
		{
			// Each predicate unboxes with a direct cast, so the property must carry exactly that
			// type. A decimal predicate on an int property would throw InvalidCastException.
			AddHandler(Basis, o => (decimal)o >= 0, nameof(Basis.Streitwert), nameof(Basis.Umsatzsteuersatz));
			AddHandler(Basis, o => (int)o > 0, nameof(Basis.AnzahlMandanten));
			AddHandler(Basis, o => (int)o >= 0, nameof(Basis.AnzahlGegner), nameof(Basis.AnzahlGegnerischeRA));
		}

		private void InitializeValidationHandlerAussergerichtlicheDaten()
		{
			AddHandler(Aussergerichtlich, o => (decimal)o >= 0, nameof(Aussergerichtlich.EinfacheGebuehr), nameof(Aussergerichtlich.QuoteGeschaeftsgebuehr), nameof(Aussergerichtlich.Geschaeftsgebuehr), nameof(Aussergerichtlich.Einigungsgebuehr), nameof(Aussergerichtlich.Auslagen), nameof(Aussergerichtlich.Umsatzsteuersatz), nameof(Aussergerichtlich.Umsatzsteuer), nameof(Aussergerichtlich.Summe));
			// The lambda reads the field when it runs, so the subclass's value from
			// InitializeParameters applies even though it is registered in the base class.
			AddHandler(Aussergerichtlich, o => (decimal)o <= this._maxQuoteGebuerhenAussergerichtlich, nameof(Aussergerichtlich.QuoteGeschaeftsgebuehr));
		}

		private void InitializeValidationHandlerInstanzDaten(Data.InstanzDaten instanz)
		{
			AddHandler(instanz, o => (decimal)o >= 0, nameof(instanz.Streitwert), nameof(instanz.QuoteGerichtskosten), nameof(instanz.Gerichtskosten), nameof(instanz.Vergleichsmehrwertbetrag), nameof(instanz.SummeVorherigerInstanzen), nameof(instanz.KumulierteSumme), nameof(instanz.WeitereKosten));
			InitializeValidationHandlerAnwaltskostenDaten(instanz.Vertretung);
			InitializeValidationHandlerAnwaltskostenDaten(instanz.Gegner);
		}

		private void InitializeValidationHandlerAnwaltskostenDaten(Data.AnwaltskostenDaten daten)
		{
			AddHandler(daten, o => (decimal)o >= 0, nameof(daten.EinfacheGebuehr), nameof(daten.EinfacheGebuehrVergleichsmehrwert), nameof(daten.EinfacheGebuehrGesamt), nameof(daten.QuoteVerfahrensgebuehr), nameof(daten.Verfahrensgebuehr), nameof(daten.DifferenzVerfahrensgebuehr), nameof(daten.AnrechenbareGebuehr), nameof(daten.QuoteTerminsgebuehr), nameof(daten.Terminsgebuehr), nameof(daten.QuoteEinigungsgebuehr), nameof(daten.Einigungsgebuehr), nameof(daten.DifferenzEinigungsgebuehr), nameof(daten.Zusatzgebuehr), nameof(daten.MaximaleAuslagenpauschale), nameof(daten.Auslagen), nameof(daten.SonstigeKosten), nameof(daten.Umsatzsteuersatz), nameof(daten.Umsatzsteuer), nameof(daten.Summe));
		}

		private void InitializeValidationHandlerQuotentabelle()
		{
			// These two predicates together keep Quotelung between 1 and 1000. That keeps the row
			// division in UpdateQuotentabelle away from zero and bounds the table at 1001 regular
			// rows.
			AddHandler(Quotentabelle, o => (int)o > 0, nameof(Quotentabelle.Quotelung));
			AddHandler(Quotentabelle, o => (int)o <= 1000, nameof(Quotentabelle.Quotelung));
			AddHandler(Quotentabelle, o => (decimal)o >= 0, nameof(Quotentabelle.BreakEvenQuoteErsteInstanz), nameof(Quotentabelle.BreakEvenQuoteZweiteInstanz), nameof(Quotentabelle.BreakEvenQuoteDritteInstanz), nameof(Quotentabelle.AlternativeKlageforderung));
		}

		private void AddHandler(Data.IBeforePropertyChanging beforePropertyChanging, Predicate<object> predicate, params string[] properties)
		{
			_notificationHandler.AddValidationHandler(beforePropertyChanging, predicate, properties);
		}
		#endregion
		#endregion
	}
}
