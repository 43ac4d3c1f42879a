/*
 * Holds the short record of one case file for lists and data binding: the pool shortcut, the
 * reference number as passed in, its parsed RMReferenceNumber, short and long description, extra
 * text and flag, and the list of SB shortcuts. Every constructor ends in the five-argument one,
 * which parses the number once into Reference. Setters raise PropertyChanged only when the value
 * really changes. Equals compares the parsed number and three texts ignoring case, while ==
 * compares the display strings built by ToString(true), so the two can disagree.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Kurzinformationen über eine einzelne Aktennummer
    /// </summary>
    [Serializable()]
    [DebuggerDisplay("{ParsedReferenceNumber} - {ShortDescription} (PoolKuerzel: {PoolShortcut})")]
    public class RMReferenceShortInfo : INotifyPropertyChanged
    {
        /// <summary>
        /// The cast to List&lt;string&gt; picks the list overload; a bare null would match both the
        /// string and the list four-argument constructors and not compile.
        /// </summary>
        public RMReferenceShortInfo()
            : this("", "", "", (List<string>)null)         
        {   
        }
        
        
        /// <summary>
        /// Erzeugt eine Instanz mit den übergebenen Werten
        /// </summary>
        public RMReferenceShortInfo(string poolShortcut, string referenceNumber, string shortDescription)
            : this(poolShortcut, referenceNumber, shortDescription, "", (List<string>)null)
        {
        }


        /// <summary>
        /// Erzeugt eine Instanz mit den übergebenen Werten
        /// </summary>
        public RMReferenceShortInfo(string poolShortcut, string referenceNumber, string shortDescription, string referenceSB)
            : this(poolShortcut, referenceNumber, shortDescription, "", new List<string>(){referenceSB})
        {
        }


        /// <summary>
        /// Erzeugt eine Instanz mit den übergebenen Werten
        /// </summary>
        public RMReferenceShortInfo(string poolShortcut, string referenceNumber, string shortDescription, string longDescription, string referenceSB)
            : this(poolShortcut, referenceNumber, shortDescription, longDescription, new List<string>() { referenceSB })
        {
        }


        /// <summary>
        /// Erzeugt eine Instanz mit den übergebenen Werten
        /// </summary>
        public RMReferenceShortInfo(string poolShortcut, string referenceNumber, string shortDescription, List<string> referenceSBs)
            : this(poolShortcut, referenceNumber, shortDescription, "", referenceSBs)
        {
        }


        /// <summary>
        /// Erzeugt eine Instanz mit den übergebenen Werten
        /// </summary>
        public RMReferenceShortInfo(string poolShortcut, string referenceNumber, string shortDescription, string longDescription, List<string> referenceSBs)
            :base()
        {
            _poolShortcut = poolShortcut;
            _parsedReferenceNumber = referenceNumber;
            // The number is parsed only here. An empty string leaves the RMReferenceNumber at its
            // defaults, so Number is "" and ToString shows just the short description.
            _reference = new RMReferenceNumber(referenceNumber);
            _shortDescription = shortDescription;
            _longDescription = longDescription;
            // The list is stored as given, not copied, so later changes to the caller's list show
            // up in ReferenceSBs and MainSB. The single-SB constructors wrap their argument in a
            // new one-element list, even when that argument is null.
            _referenceSBs = referenceSBs;
        }


        public event PropertyChangedEventHandler PropertyChanged;
        protected void NotifyPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                // A null property name is passed on as an empty string.
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName ?? ""));
            }
        }


        string _poolShortcut = "";
        string _parsedReferenceNumber = "";
        string _shortDescription = "";
        string _longDescription = "";
        string _extraInfo = "";
        bool _extraFlag = false;
        RMReferenceNumber _reference = null;
        List<string> _referenceSBs = null;

        /// <summary>
        /// Pooltkürzel
        /// </summary>
        public string PoolShortcut
        {
            get { return _poolShortcut; }
            set
            {
                // The guard skips both the assignment and the event when nothing changes, so bound
                // views are not notified for no-op writes; the string comparison is ordinal and
                // case-sensitive.
                if (_poolShortcut == value) return;
                _poolShortcut = value;
                NotifyPropertyChanged("PoolShortcut");
            }
        }


        /// <summary>
        /// Gefilterte normalisierte Aktennummer
        /// </summary>
        public string ParsedReferenceNumber
        {
            // Holds the number exactly as passed to the constructor. Writing it later does not
            // reparse Reference, so the two can differ.
            get { return _parsedReferenceNumber; }
            set
            {
                if (_parsedReferenceNumber == value) return;
                _parsedReferenceNumber = value;
                NotifyPropertyChanged("ParsedReferenceNumber");
            }
        }


        /// <summary>
        /// Aktenbeschreibung
        /// </summary>
        public string ShortDescription
        {
            get { return _shortDescription; }
            set
            {
                if (_shortDescription == value) return;
                _shortDescription = value;
                NotifyPropertyChanged("ShortDescription");
            }
        }


        /// <summary>
        /// Lange Aktenbeschreibung
        /// </summary>
        public string LongDescription
        {
            get { return _longDescription; }
            set
            {
                if (_longDescription == value) return;
                _longDescription = value;
                NotifyPropertyChanged("LongDescription");
            }
        }


        /// <summary>
        /// Zusatzinformation
        /// </summary>
        public string ExtraInfo
        {
            get { return _extraInfo; }
            set
            {
                if (_extraInfo == value) return;
                _extraInfo = value;
                NotifyPropertyChanged("ExtraInfo");
            }
        }



        /// <summary>
        /// Zusatzflagge
        /// </summary>
        public bool ExtraFlag
        {
            get { return _extraFlag; }
            set
            {
                if (_extraFlag == value) return;
                _extraFlag = value;
                NotifyPropertyChanged("ExtraFlag");
            }
        }



        /// <summary>
        /// Liefert True, wenn es sich um eine 50er Aktennummer handelt
        /// </summary>
        [XmlIgnore]
        public bool Is50Reference
        {
            get
            {
                // False when no parsed reference is held; otherwise true only when the parsed year
                // is 50.
                return (_reference != null) ? _reference.Is50Reference : false;
            }
        }


        /// <summary>
        /// Liefert das 1. SB-Kürzel aus ReferenceSBs (ReferenceSBs[0]).
        /// </summary>
        [XmlIgnore]
        public string MainSB
        {
            get
            {
                // Derived from the first entry of ReferenceSBs on every read; a null or empty list
                // gives "".
                return (_referenceSBs != null && _referenceSBs.Count > 0) ? _referenceSBs[0] : "";
            }
            set { }
        }
        

        /// <summary>
        /// Informationen über die Referenz (Aktennummer)
        /// </summary>
        public RMReferenceNumber Reference
        {
            get { return _reference; }
            set
            {
                // This compares object identity, since RMReferenceNumber defines no == operator. A
                // null assignment is replaced by an empty parsed number, so this setter never
                // leaves Reference null.
                if (_reference == value) return;
                _reference = value ?? new RMReferenceNumber();
                NotifyPropertyChanged("Reference");
            }
        }


        /// <summary>
        /// Auflistung der SB`s
        /// </summary>
        public List<string> ReferenceSBs
        {
            get { return _referenceSBs; }
            set
            {
                // This is also an identity comparison: reassigning the same list instance after
                // changing its items raises no event.
                if (_referenceSBs == value) return;
                _referenceSBs = value;
                NotifyPropertyChanged("ReferenceSBs");
            }
        }
        
        
        public override bool Equals(object obj)
        {
            RMReferenceShortInfo aktenFixKurzinfo = obj as RMReferenceShortInfo;

            if (aktenFixKurzinfo == null)
            {
                return false;
            }

            // Reference numbers match by their parsed Number ignoring case, so inputs whose
            // ParsedReferenceNumber differs still count as equal when they parse to the same
            // Number. ExtraInfo, ExtraFlag and the SB list are not compared.
            return _reference.Equals(aktenFixKurzinfo.Reference) &&
                _shortDescription.Equals(aktenFixKurzinfo.ShortDescription, StringComparison.OrdinalIgnoreCase) &&
                _longDescription.Equals(aktenFixKurzinfo.LongDescription, StringComparison.OrdinalIgnoreCase) &&
                _poolShortcut.Equals(aktenFixKurzinfo.PoolShortcut, StringComparison.OrdinalIgnoreCase);
        }


        public bool Equals(string poolShortcut, string referenceNumber)
        {
            // Matches against Reference.Number, the parsed form, not the raw
            // ParsedReferenceNumber; both parts are compared ignoring case.
            return _poolShortcut.Equals(poolShortcut, StringComparison.OrdinalIgnoreCase) &&
                   _reference.Number.Equals(referenceNumber, StringComparison.OrdinalIgnoreCase);
        }


        public bool IsEmpty()
        {
            // Uses the variant with the pool shortcut, so an instance that has only a pool
            // shortcut is not empty. With no shortcut, number or description, the formatted " "
            // trims to "".
            return string.IsNullOrEmpty(ToString(true));
        }


        /// <summary>
        /// Liefert eine String-Repräsentation ohne Pool-Kürzel
        /// </summary>
        public override string ToString()
        {
            string nr = (_reference != null) ? _reference.ToString() : "";
            
            // Example: Number "12/24" and short description "Kauf" give "12/24 Kauf"; Trim drops
            // the separating space when either part is empty.
            return string.Format("{0} {1}", nr, _shortDescription).Trim();
        }

        public string ToString(bool includePoolShortcut)
        {
            // With pool shortcut "A", the example above becomes "A 12/24 Kauf".
            if (includePoolShortcut)
                return string.Format("{0} {1}", _poolShortcut, ToString()).Trim();
            else
                return ToString();
        }
                

        public static bool operator == (RMReferenceShortInfo a, RMReferenceShortInfo b)
        {
            // ReferenceEquals also covers both operands being null, which counts as equal.
            if (ReferenceEquals(a, b)) // gleiche Objektinstanz
            {
                return true;
            }
            // oder eines der Objekte hat den Wert Null
            if ((object)a == null || (object)b == null)
            {
                return false;
            }
            // Only the display texts are compared, ordinal and case-sensitive, so LongDescription,
            // ExtraInfo, ExtraFlag and the SB list do not affect ==.
            return a.ToString(true) == b.ToString(true);
        }


        public static bool operator != (RMReferenceShortInfo a, RMReferenceShortInfo b)
        {
            // Defined through ==, so both operators always agree.
            return !(a == b);
        }
        
    }    
}
