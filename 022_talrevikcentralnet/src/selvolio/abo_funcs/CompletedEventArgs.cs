// Results of the ...Async operations of abo_funcsSoapClient: the results array that OnEnd... returns, read by position.

using System;

namespace talrevik.central.net.selvolio.abo_funcs
{
    /// <summary>
    /// Passed to the handler of the GeraetUeberschreiben call. The constructor hands its four
    /// arguments unchanged to ResultsCompletedEventArgs, which keeps the results array itself
    /// rather than a copy.
    /// </summary>
    public class GeraetUeberschreibenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public GeraetUeberschreibenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Reads slot 0 through GetResult, which throws first if the call failed or was cancelled.
        /// The string cast passes a null slot through as null and throws InvalidCastException for a
        /// slot of another type.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Same shape as GeraetUeberschreiben: one string at slot 0, read again on every access, since
    /// nothing is cached.
    /// </summary>
    public class DatenpoolLoeschenACompletedEventArgs : ResultsCompletedEventArgs
    {
        public DatenpoolLoeschenACompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// If the array from the completing call holds no element, reading Result throws
    /// IndexOutOfRangeException after the error check passes.
    /// </summary>
    public class DatenpoolLoeschenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public DatenpoolLoeschenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Result is the string at slot 0. The userState given to the call comes back unchanged as
    /// UserState.
    /// </summary>
    public class DatenpoolRegistrierungACompletedEventArgs : ResultsCompletedEventArgs
    {
        public DatenpoolRegistrierungACompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// One string at slot 0. Check Error and Cancelled before reading Result to avoid the
    /// TargetInvocationException or InvalidOperationException that GetResult raises.
    /// </summary>
    public class DatenpoolRegistrierungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public DatenpoolRegistrierungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Result is the string at slot 0. When Error is set, reading it throws a
    /// TargetInvocationException with that error as InnerException.
    /// </summary>
    public class ProduktAktivierungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ProduktAktivierungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Unlike most classes here, the single result is a bool.
    /// </summary>
    public class IstTestKdNrCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstTestKdNrCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxing to bool throws NullReferenceException on a null slot, and InvalidCastException
        /// on a boxed value of another type such as the string "true".
        /// </summary>
        public bool Result { get { return (bool)GetResult(0); } }
    }

    /// <summary>
    /// The single result is an int.
    /// </summary>
    public class NeueKundennummerCompletedEventArgs : ResultsCompletedEventArgs
    {
        public NeueKundennummerCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxes slot 0 exactly as int, so a boxed long or short there throws
        /// InvalidCastException instead of converting.
        /// </summary>
        public int Result { get { return (int)GetResult(0); } }
    }

    /// <summary>
    /// Two results: the value ausgabe at slot 0, then the bool Result at slot 1. This order must
    /// match the array the completing call fills.
    /// </summary>
    public class seitenberechtigungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public seitenberechtigungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// A null slot yields null here, while Result at slot 1 would throw on null.
        /// </summary>
        public string ausgabe { get { return (string)GetResult(0); } }
        /// <summary>
        /// Each property read repeats the error check, so both throw the same way on a failed call.
        /// </summary>
        public bool Result { get { return (bool)GetResult(1); } }
    }

    /// <summary>
    /// Slot 0 as string. A null array makes the read throw NullReferenceException even when the
    /// call succeeded.
    /// </summary>
    public class PasswortVergessenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public PasswortVergessenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Result is the string at slot 0, and reading it never changes the stored array.
    /// </summary>
    public class LeseKommentarDatenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseKommentarDatenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, cast without conversion, so a non-string value throws
    /// InvalidCastException.
    /// </summary>
    public class LeseWebakteInfosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseWebakteInfosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. A cancelled call makes Result throw InvalidOperationException
    /// instead of returning null.
    /// </summary>
    public class InterneEmailLoginCompletedEventArgs : ResultsCompletedEventArgs
    {
        public InterneEmailLoginCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, passed on as raw text without any parsing in this class.
    /// </summary>
    public class KundenInfoCompletedEventArgs : ResultsCompletedEventArgs
    {
        public KundenInfoCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. The class has no member besides the constructor and Result.
    /// </summary>
    public class DASDAPPListeCompletedEventArgs : ResultsCompletedEventArgs
    {
        public DASDAPPListeCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// One string at slot 0, the same layout as DASDAPPListe.
    /// </summary>
    public class DASDAPPCompletedEventArgs : ResultsCompletedEventArgs
    {
        public DASDAPPCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. Error stays readable without throwing, unlike Result.
    /// </summary>
    public class DASDVIEWABOCompletedEventArgs : ResultsCompletedEventArgs
    {
        public DASDVIEWABOCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, returned after the error and cancellation check.
    /// </summary>
    public class SetzeWeitereAboEinstellungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public SetzeWeitereAboEinstellungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Two results: selvoLioLizenz at slot 0 and the bool Result at slot 1. Both getters run the
    /// error check before indexing.
    /// </summary>
    public class RmLizenzByRefCompletedEventArgs : ResultsCompletedEventArgs
    {
        public RmLizenzByRefCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Casts to SelvoLioLizenz, so a null slot comes back as null, which a caller must handle
        /// before using the object.
        /// </summary>
        public SelvoLioLizenz selvoLioLizenz { get { return (SelvoLioLizenz)GetResult(0); } }
        /// <summary>
        /// Unboxed as bool, so a null at slot 1 throws NullReferenceException.
        /// </summary>
        public bool Result { get { return (bool)GetResult(1); } }
    }

    /// <summary>
    /// Unlike RmLizenzByRef, the SelvoLioLizenz object itself is Result, at slot 0, and there is no
    /// bool.
    /// </summary>
    public class RmLizenzCompletedEventArgs : ResultsCompletedEventArgs
    {
        public RmLizenzCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// A reference-type cast: null passes, and a slot of another type throws
        /// InvalidCastException.
        /// </summary>
        public SelvoLioLizenz Result { get { return (SelvoLioLizenz)GetResult(0); } }
    }

    /// <summary>
    /// Result is the string at slot 0, and this class does not parse it.
    /// </summary>
    public class RmLizenzAsJsonCompletedEventArgs : ResultsCompletedEventArgs
    {
        public RmLizenzAsJsonCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Two results laid out like RmLizenzByRef: selvoLioLizenzierungObj at slot 0 and the bool
    /// Result at slot 1.
    /// </summary>
    public class SelvoLioLizenzierungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public SelvoLioLizenzierungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// The cast makes no copy, so the handler gets the very instance stored in the array.
        /// </summary>
        public SelvoLioLizenzierungObj selvoLioLizenzierungObj { get { return (SelvoLioLizenzierungObj)GetResult(0); } }
        /// <summary>
        /// Slot 1 must hold a boxed bool, or this getter throws.
        /// </summary>
        public bool Result { get { return (bool)GetResult(1); } }
    }

    /// <summary>
    /// Result is slot 0 as a string, with no conversion in this class.
    /// </summary>
    public class ServerZeitCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ServerZeitCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. A failed call throws from GetResult before the array is touched.
    /// </summary>
    public class LoginCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LoginCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, read through the base class's GetResult.
    /// </summary>
    public class VvBusinessCheckCompletedEventArgs : ResultsCompletedEventArgs
    {
        public VvBusinessCheckCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Although the name ends in Check, Result is typed string, not bool.
    /// </summary>
    public class RmoBenutzerOnlineCheckCompletedEventArgs : ResultsCompletedEventArgs
    {
        public RmoBenutzerOnlineCheckCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. Reading it several times returns the same stored element each time.
    /// </summary>
    public class LeseProduktInfosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseProduktInfosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Result is typed string, not bool, and slot 0 is returned as the text it holds.
    /// </summary>
    public class IstProduktDirektAbonnierbarCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstProduktDirektAbonnierbarCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. This class adds nothing to the base beyond typed access.
    /// </summary>
    public class AbonnementEntfernenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AbonnementEntfernenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, the same layout as the ProduktAbonnierenUndAktivieren classes
    /// below.
    /// </summary>
    public class ProduktAbonnierenUndAktivierenAnderenNutzerCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ProduktAbonnierenUndAktivierenAnderenNutzerCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. The MultiLiz variant keeps the single-result layout.
    /// </summary>
    public class ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Result is typed string at slot 0, so no int unboxing happens here, unlike NeueKundennummer.
    /// </summary>
    public class AnzahlAbosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AnzahlAbosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Also a string at slot 0. Any conversion to a number is left to the caller.
    /// </summary>
    public class AnzahlAktivierungenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AnzahlAktivierungenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, the same as EMailKonto below.
    /// </summary>
    public class EMailKontoACompletedEventArgs : ResultsCompletedEventArgs
    {
        public EMailKontoACompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. When Cancelled is true, Result throws rather than returning a
    /// default.
    /// </summary>
    public class EMailKontoCompletedEventArgs : ResultsCompletedEventArgs
    {
        public EMailKontoCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. A null array makes the read throw NullReferenceException once the
    /// error check passes.
    /// </summary>
    public class gueltiger_benutzernameCompletedEventArgs : ResultsCompletedEventArgs
    {
        public gueltiger_benutzernameCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, read only after GetResult's error check.
    /// </summary>
    public class PasswortAendernCompletedEventArgs : ResultsCompletedEventArgs
    {
        public PasswortAendernCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. The Erweitert variant keeps the single-string layout.
    /// </summary>
    public class ProduktAbonnierenUndAktivierenErweitertCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ProduktAbonnierenUndAktivierenErweitertCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. Nothing is checked at construction, so errors surface only when
    /// Result is read.
    /// </summary>
    public class ProduktAbonnierenUndAktivierenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ProduktAbonnierenUndAktivierenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, like its counterpart without MultiLiz above.
    /// </summary>
    public class ProduktAbonnierenUndAktivierenMultiLizCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ProduktAbonnierenUndAktivierenMultiLizCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Three results in fixed slots: fehler_nr at 0, fehler_meldung at 1 and the bool Result at 2.
    /// The completing call's array must hold at least three elements.
    /// </summary>
    public class JurionRegistrierungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public JurionRegistrierungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxed to int: a null slot throws NullReferenceException, and a boxed value of another
        /// type throws InvalidCastException.
        /// </summary>
        public int fehler_nr { get { return (int)GetResult(0); } }
        /// <summary>
        /// String at slot 1, and a null value is returned as null.
        /// </summary>
        public string fehler_meldung { get { return (string)GetResult(1); } }
        /// <summary>
        /// Slot 2 as bool. With a shorter array this throws IndexOutOfRangeException, even when the
        /// other two reads succeed.
        /// </summary>
        public bool Result { get { return (bool)GetResult(2); } }
    }

    /// <summary>
    /// String result at slot 0. The MitKdNr and Erweitert variants below share this layout.
    /// </summary>
    public class LeseNutzerInfosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseNutzerInfosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// The same one-string layout as LeseNutzerInfos.
    /// </summary>
    public class LeseNutzerInfosMitKdNrCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseNutzerInfosMitKdNrCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, as in the other LeseNutzerInfos classes.
    /// </summary>
    public class LeseNutzerInfosMitKdNrErweitert2CompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseNutzerInfosMitKdNrErweitert2CompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, independent of the Erweitert2 class above.
    /// </summary>
    public class LeseNutzerInfosMitKdNrErweitertCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseNutzerInfosMitKdNrErweitertCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, returned as stored in the results array.
    /// </summary>
    public class AboStatusKundeCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AboStatusKundeCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. The three variants below repeat this layout.
    /// </summary>
    public class AlleNutzerInfosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AlleNutzerInfosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, reached through the same GetResult path.
    /// </summary>
    public class AlleNutzerInfosOhneBilddatenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AlleNutzerInfosOhneBilddatenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class AlleNutzerInfosErweitert2CompletedEventArgs : ResultsCompletedEventArgs
    {
        public AlleNutzerInfosErweitert2CompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. Reading it after an error throws rather than yielding null.
    /// </summary>
    public class AlleNutzerInfosErweitertCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AlleNutzerInfosErweitertCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Result is a string, not a bool, at slot 0.
    /// </summary>
    public class IstDeSyncAktivErweitertCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstDeSyncAktivErweitertCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// The same string-at-slot-0 layout as the Erweitert variant.
    /// </summary>
    public class IstDeSyncAktivCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstDeSyncAktivCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Typed string at slot 0, unlike the bool Result of IstTestKdNr.
    /// </summary>
    public class IstProduktAktivErweitertCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstProduktAktivErweitertCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Also typed string at slot 0.
    /// </summary>
    public class IstProduktAktivCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstProduktAktivCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. The MultiLiz, Plus and plain IstProduktAbonniert classes share this
    /// layout.
    /// </summary>
    public class IstProduktAbonniertMultiLizCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstProduktAbonniertMultiLizCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class IstProduktAbonniertPlusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstProduktAbonniertPlusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, read with the same error check as the rest.
    /// </summary>
    public class IstProduktAbonniertCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstProduktAbonniertCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. The class has no setter, so it cannot be changed once constructed.
    /// </summary>
    public class SetzeKommRechtCompletedEventArgs : ResultsCompletedEventArgs
    {
        public SetzeKommRechtCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. Compare setDG2WSAVersionInfos below, whose Result is a bool.
    /// </summary>
    public class checkDG2WSAVersionInfosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public checkDG2WSAVersionInfosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, the same as DeSync below.
    /// </summary>
    public class DeSyncACompletedEventArgs : ResultsCompletedEventArgs
    {
        public DeSyncACompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class DeSyncCompletedEventArgs : ResultsCompletedEventArgs
    {
        public DeSyncCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// A single bool result at slot 0.
    /// </summary>
    public class setDG2WSAVersionInfosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setDG2WSAVersionInfosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxes slot 0 to bool, so a null there throws NullReferenceException after the error
        /// check passes.
        /// </summary>
        public bool Result { get { return (bool)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. A null slot returns null, not an empty string.
    /// </summary>
    public class GetTokenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public GetTokenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class GetUserinfoByTokenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public GetUserinfoByTokenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Result is typed string at slot 0, so no bool unboxing happens.
    /// </summary>
    public class UserExistsCompletedEventArgs : ResultsCompletedEventArgs
    {
        public UserExistsCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class tblAbonnementsCompletedEventArgs : ResultsCompletedEventArgs
    {
        public tblAbonnementsCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class BenutzernameSpeichernCompletedEventArgs : ResultsCompletedEventArgs
    {
        public BenutzernameSpeichernCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. The Speichern and InKanzleiVorhanden classes share this layout.
    /// </summary>
    public class BenutzernameCompletedEventArgs : ResultsCompletedEventArgs
    {
        public BenutzernameCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class BenutzernameInKanzleiVorhandenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public BenutzernameInKanzleiVorhandenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0, typed string like IstBenutzernameGueltig below.
    /// </summary>
    public class IstPasswortGueltigCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstPasswortGueltigCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class IstBenutzernameGueltigCompletedEventArgs : ResultsCompletedEventArgs
    {
        public IstBenutzernameGueltigCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// Two strings: text at slot 0 and Result at slot 1. Mixing up the two indexes would swap them
    /// silently, since both casts succeed.
    /// </summary>
    public class ohne_ungueltige_zeichenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public ohne_ungueltige_zeichenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// The value text, and null passes through the string cast.
        /// </summary>
        public string text { get { return (string)GetResult(0); } }
        /// <summary>
        /// Slot 1, and the error check runs again on this read.
        /// </summary>
        public string Result { get { return (string)GetResult(1); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class SingleSignOnCompletedEventArgs : ResultsCompletedEventArgs
    {
        public SingleSignOnCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class jurion_zugangsdatenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public jurion_zugangsdatenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0.
    /// </summary>
    public class LeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    /// <summary>
    /// String result at slot 0. Like every class here, it is constructed by passing all four
    /// arguments to the base.
    /// </summary>
    public class GeraetLoeschenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public GeraetLoeschenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

}
