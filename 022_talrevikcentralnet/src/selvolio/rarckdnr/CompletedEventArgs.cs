// Results of the ...Async operations of rarckdnrSoapClient: the results array that OnEnd... returns, read by position.

using System;

namespace talrevik.central.net.selvolio.rarckdnr
{
    /// <summary>
    /// Wraps the completion data of GetOK so a handler gets a typed bool instead of a raw object
    /// array; every class below has this same shape and differs only in its name and in the type of
    /// Result.
    /// </summary>
    public class GetOKCompletedEventArgs : ResultsCompletedEventArgs
    {
        /// <summary>
        /// Passes all four values unchanged to ResultsCompletedEventArgs and adds no checks of its
        /// own, so a null or short results array is left to the base class.
        /// </summary>
        public GetOKCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxing to bool needs a boxed bool at position 0; a null element makes the unboxing
        /// throw NullReferenceException instead of giving false.
        /// </summary>
        public bool Result { get { return (bool)GetResult(0); } }
    }

    public class holePreisAusJuraStoreCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holePreisAusJuraStoreCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxing to double needs exactly a boxed double; a boxed float, decimal or int at
        /// position 0 throws InvalidCastException instead of being widened.
        /// </summary>
        public double Result { get { return (double)GetResult(0); } }
    }

    public class getRaeUserNameKdNrCompletedEventArgs : ResultsCompletedEventArgs
    {
        public getRaeUserNameKdNrCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// A cast to string lets null through, so an empty slot gives a null Result here, where the
        /// bool, int, long and double results throw instead; callers should test for null.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class JurasoftNeuregistrierungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public JurasoftNeuregistrierungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Result is read again through GetResult on each access, because this class keeps no field
        /// of its own.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class setMediathekCounterCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setMediathekCounterCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// An object at position 0 that is not a string throws InvalidCastException; the cast does
        /// not convert through ToString.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class setzeBankdatenKdNrCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setzeBankdatenKdNrCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// setzeBankdatenKdNr and setzeBankdaten, which follows, are read the same way: one string
        /// at position 0.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class setzeBankdatenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setzeBankdatenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    public class holeBankdatenKdNrCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holeBankdatenKdNrCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Like holeBankdaten below, this reads a string, and null passes through unchanged.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class holeBankdatenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holeBankdatenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    public class getRaeUserNameCompletedEventArgs : ResultsCompletedEventArgs
    {
        public getRaeUserNameCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    public class setzeSClipRechtCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setzeSClipRechtCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxing to long does not widen, so a boxed int at position 0 throws
        /// InvalidCastException; only a boxed Int64 gives a value.
        /// </summary>
        public long Result { get { return (long)GetResult(0); } }
    }

    public class setzeJuraStoreProduktCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setzeJuraStoreProduktCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// The same Int64 rule applies to setzeJuraStoreProdukt.
        /// </summary>
        public long Result { get { return (long)GetResult(0); } }
    }

    public class checkAW100LizenzCompletedEventArgs : ResultsCompletedEventArgs
    {
        public checkAW100LizenzCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// The value must be a boxed bool, and null throws NullReferenceException, as in GetOK.
        /// </summary>
        public bool Result { get { return (bool)GetResult(0); } }
    }

    public class getAnzahlAW100LizenzenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public getAnzahlAW100LizenzenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Unboxing to int needs a boxed Int32; a boxed long or short throws InvalidCastException.
        /// </summary>
        public int Result { get { return (int)GetResult(0); } }
    }

    public class getDownloadStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public getDownloadStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// getDownloadStatus follows the same Int32 rule as getAnzahlAW100Lizenzen.
        /// </summary>
        public int Result { get { return (int)GetResult(0); } }
    }

    public class setDownloadStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setDownloadStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// setDownloadStatus reads a bool, while getDownloadStatus reads an int, so the two are not
        /// interchangeable in handlers.
        /// </summary>
        public bool Result { get { return (bool)GetResult(0); } }
    }

    public class setzeRAEPostStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public setzeRAEPostStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// This string result and that of holeRAEPostStatus are both null-tolerant casts.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class holeRAEPostStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holeRAEPostStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    public class holeRARCBenutzerDatenPerKdNrCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holeRARCBenutzerDatenPerKdNrCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// holeRARCBenutzerDatenPerKdNr, holeRARCBenutzerDaten and holeRARCBenutzerdatenPerCID all
        /// read one string at position 0.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class holeRARCBenutzerDatenCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holeRARCBenutzerDatenCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    public class holeRARCBenutzerdatenPerCIDCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holeRARCBenutzerdatenPerCIDCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        public string Result { get { return (string)GetResult(0); } }
    }

    public class GetDataCompletedEventArgs : ResultsCompletedEventArgs
    {
        public GetDataCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// This is a reference cast: null gives a null DataSet, and an object of any other type
        /// throws InvalidCastException.
        /// </summary>
        public System.Data.DataSet Result { get { return (System.Data.DataSet)GetResult(0); } }
    }

    public class GetTestCompletedEventArgs : ResultsCompletedEventArgs
    {
        public GetTestCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// GetTest reads a bool, with the same unboxing rules as GetOK.
        /// </summary>
        public bool Result { get { return (bool)GetResult(0); } }
    }

    public class GetDataKennungCompletedEventArgs : ResultsCompletedEventArgs
    {
        public GetDataKennungCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// GetDataKennung reads a DataSet, with the same null-tolerant reference cast as GetData.
        /// </summary>
        public System.Data.DataSet Result { get { return (System.Data.DataSet)GetResult(0); } }
    }

    public class getSClipGroupUserCompletedEventArgs : ResultsCompletedEventArgs
    {
        public getSClipGroupUserCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// Because this is a reference cast, a derived node such as XmlElement or XmlDocument at
        /// position 0 is accepted, while a string of XML text is not parsed and throws
        /// InvalidCastException.
        /// </summary>
        public System.Xml.XmlNode Result { get { return (System.Xml.XmlNode)GetResult(0); } }
    }

    public class getSClipProduktStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public getSClipProduktStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// getSClipProduktStatus follows the same XmlNode cast as getSClipGroupUser.
        /// </summary>
        public System.Xml.XmlNode Result { get { return (System.Xml.XmlNode)GetResult(0); } }
    }

    public class checkSClipStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public checkSClipStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// checkSClipStatus reads an int, not an XmlNode like the other SClip status call.
        /// </summary>
        public int Result { get { return (int)GetResult(0); } }
    }

    public class AvvStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public AvvStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// The result must be a boxed Int32, and null throws NullReferenceException.
        /// </summary>
        public int Result { get { return (int)GetResult(0); } }
    }

    public class istRechercheProduktErlaubtCompletedEventArgs : ResultsCompletedEventArgs
    {
        public istRechercheProduktErlaubtCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// The result is an int, not a bool, so callers compare the number themselves; unboxing
        /// still needs a boxed Int32.
        /// </summary>
        public int Result { get { return (int)GetResult(0); } }
    }

    public class HoleBenutzerStatusCompletedEventArgs : ResultsCompletedEventArgs
    {
        public HoleBenutzerStatusCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// HoleBenutzerStatus reads a string, so a null Result is possible here.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class LeseProduktInfosCompletedEventArgs : ResultsCompletedEventArgs
    {
        public LeseProduktInfosCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// LeseProduktInfos reads a string, with the same null-tolerant cast.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

    public class holeRaePostBenutzerZuKdNrCompletedEventArgs : ResultsCompletedEventArgs
    {
        public holeRaePostBenutzerZuKdNrCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { }
        /// <summary>
        /// The last operation reads a string at position 0, like the other hole... calls.
        /// </summary>
        public string Result { get { return (string)GetResult(0); } }
    }

}
