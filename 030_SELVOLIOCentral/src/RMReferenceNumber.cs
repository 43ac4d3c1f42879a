using System;
using System.Xml.Serialization;
using SELVOLIO.SA.Core;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Die Klasse repräsentiert eine einzelne (Haupt-)Aktennummer.
    /// </summary>
    [Serializable()]
    public class RMReferenceNumber
    {
        #region Properties

        private string _parsedValue = "";
        private string _number = "";
        private string _year2Digit = "";
        private string _sortString = "";
        private int _serial = 0;
        private int _year = 0;
        private int _subReference = 0;

        /// <summary>
        /// An empty string leaves every field at its default, so a default instance has an empty
        /// Number and Year 0.
        /// </summary>
        public RMReferenceNumber()
            : this("")
        {
        }

        /// <summary>
        /// Erzeugt eine Instanz und interpretiert den übergebenen Hauptaktenanteil / String
        /// Das Ergebnis kann über Is50Reference überprüft werden.
        /// </summary>
        public RMReferenceNumber(string referenceNumber)
        {
            // Null or empty input is not parsed, so the fields keep their initial values.
            ParseInto(referenceNumber, this);
        }

        /// <summary>
        /// Hauptaktenanteil im Originalformat
        /// </summary>
        public string ParsedValue
        {
            get { return _parsedValue; }
            set { _parsedValue = value; }
        }


        /// <summary>
        /// Normalisierte Aktennummer als String
        /// </summary>
        public string Number
        {
            get { return _number; }
            set { _number = value; }
        }


        /// <summary>
        /// Jahr letzte 2 Ziffer
        /// </summary>
        public string Year2Digit
        {
            get { return _year2Digit; }
            set { _year2Digit = value; }
        }


        /// <summary>
        /// Kombination aus Jahr (4-Stellen), Lfd. Nr.(5 Stellen), SubNummer(3 Stellen)
        /// </summary>
        public string SortString
        {
            get { return _sortString; }
            set { _sortString = value; }
        }


        /// <summary>
        /// Serial der Hauptaktennummer
        /// </summary>
        public int Serial
        {
            get { return _serial; }
            set { _serial = value; }
        }


        /// <summary>
        /// Jahr der Hauptaktennummer. Bei Eingabe wird 2-Stellig erweitert
        /// </summary>
        public int Year
        {
            get { return _year; }
            set { _year = value; }
        }

        /// <summary>
        /// Unterakte
        /// </summary>
        public int SubReference
        {
            get { return _subReference; }
            set { _subReference = value; }
        }


        /// <summary>
        /// True, falls 50er Aktennummer übergeben wurde
        /// </summary>
        [XmlIgnore]
        public bool Is50Reference
        {
            get { return Year == 50; }
        }
        
        #endregion

        #region Methoden

        /// <summary>
        /// Ermittelt bystandsfrei den übergebenen Hauptaktennummern-Anteil (referenceNumber)
        /// und speichert die Werte im Ergebnisparameter (rmReferenceNumber)
        /// </summary>
        public static void ParseInto(string referenceNumber, RMReferenceNumber rmReferenceNumber)
        {
            // Year stays 0 when nothing is parsed; that is what keeps Is50Reference false for
            // empty input.
            int year = 0;
                
            // The target must not be null, even when the input string is empty.
            if (rmReferenceNumber == null) throw new ArgumentNullException("rmReferenceNumber");

            if (!string.IsNullOrEmpty(referenceNumber))
            {
                var aktennummer = new galvolin.stm.clsAktennummer(referenceNumber, true, false);

                // For a 50 reference the year is cut to its two-digit form and parsed back to an
                // int, so Is50Reference can compare it with 50. Otherwise the full year from
                // Jahrgang is kept.
                year = RMReferenceHelper.Is50Reference(referenceNumber)
                    ? SELVOLIO.SA.Core.Util.ToInt(SELVOLIO.SA.Core.DateTimeHelper.YearToTwoDigitYear(aktennummer.Jahrgang))
                    : aktennummer.Jahrgang;

                rmReferenceNumber.ParsedValue = referenceNumber;
                rmReferenceNumber.Serial = aktennummer.LaufendeNummer;
                rmReferenceNumber.Year = year;                
                // Year2Digit is derived from the year computed above, not taken from the input
                // string.
                rmReferenceNumber.Year2Digit = SELVOLIO.SA.Core.DateTimeHelper.YearToTwoDigitYear(year);
                rmReferenceNumber.SubReference = aktennummer.UnteraktenNummer;
                rmReferenceNumber.Number = aktennummer.GetAktennummerMitUnterakte();
                // Fixed-width padding makes ordinal string order match numeric order. Example:
                // year 2021, serial 123, subreference 4 gives "202100123004". Values wider than
                // the padding grow the string and break that order.
                rmReferenceNumber.SortString = rmReferenceNumber.Year.ToString("0000") +
                                      rmReferenceNumber.Serial.ToString("00000")
                        + rmReferenceNumber.SubReference.ToString("000");
            }
        }

        /// <summary>
        /// Equality uses only the normalized Number, ignoring case. GetHashCode is not overridden
        /// to match.
        /// </summary>
        public override bool Equals(object obj)
        {
            RMReferenceNumber refNumber = obj as RMReferenceNumber;

            if (refNumber == null)
            {
                return false;
            }

            return Number.Equals(refNumber.Number, StringComparison.OrdinalIgnoreCase);
        }


        /// <summary>
        /// Returns the normalized number with its subreference, not ParsedValue.
        /// </summary>
        public override string ToString()
        {
            return Number;
        }
        
        #endregion
    }
}
