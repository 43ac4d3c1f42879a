/*
 * Parses an Aktennummer string into numeric parts and formats them back. The constructor either
 * reads an address reference after a "*A" prefix, or fixes up the slash position and matches one
 * of two regular expressions, chosen by UIGlobalVars.isSQL. The two constructor flags decide
 * whether sub-file and participant parts are allowed, and the Get methods reuse them when building
 * strings. OK and HauptaktenNummerOK report the outcome; any exception while parsing leaves OK
 * false.
 */
using System;
using System.Text.RegularExpressions;


namespace galvolin.ui
{
    /// <summary>
    /// Zur Aufnahme und zur Interpretation unterschiedlicher 
    /// Aktennummer-Angaben in Kontext SelvoLio NET
    /// </summary>
    public class uiAktennummer 
    {
        /// <summary>
        /// Laufende Nummer der Hauptakte
        /// </summary>
        public int LaufendeNummer;

        /// <summary>
        /// Jahrgang der Hauptakte
        /// </summary>
        public int Jahrgang;

        /// <summary>
        /// Untaktennummer optional
        /// </summary>
        public int UnteraktenNummer;

        /// <summary>
        /// Korrespondenzbuchstabe optional
        /// </summary>
        public string BeteiligtenArt;

        /// <summary>
        /// Nummer eines Beteiligten optional
        /// </summary>
        public int BeteiligtenNummer;

        /// <summary>
        /// enthält der von Benutzer eingegebene Text Adressdaten?
        /// </summary>
        public int Adressnummer;
        /// <summary>
        /// Adressnummer and Adressname are set only by the "*A" branch: a numeric remainder goes to
        /// Adressnummer, any other text to Adressname.
        /// </summary>
        public string Adressname;

        /// <summary>
        /// enthält der von Benutzer eingegebene Text die Aktennummer 
        /// der Hauptakte (Laufende Nummer/Jahrgang)
        /// </summary>
        public bool HauptaktenNummerOK;

        /// <summary>
        /// theroretisch ist die gesamte Aufnahme der
        /// Aktennummeranteile OK
        /// </summary>
        public bool OK;

        /// <summary>
        /// Both are set once in the constructor. They decide whether a sub-file or participant part
        /// makes OK false, and whether the Get methods append it.
        /// </summary>
        private bool _mitUnterakten;
        private bool _mitKorrespondenzBuchstabe;

        /// <summary>
        /// Returns the index of the first character whose code is below 47 or above 57 and is not
        /// 45. If every character passes, it returns the string's length; a null argument throws.
        /// </summary>
        internal int EnthältBuchstaben(string sEingabe)
        {
            int i = 0;
            for (i = 0; i <= sEingabe.Length - 1; i++)
            {
                int zs = sEingabe.Substring(i, 1).ToCharArray()[0];
                if (zs < 47 | zs > 57)
                {
                    if (zs != 45)
                    {
                        break;
                    }
                }
            }
            return i;
        }


        public uiAktennummer(string strAktennummer, bool MitUnterakten, bool MitKorrespondenzBuchstabe)
        {
            _mitUnterakten = MitUnterakten;
            _mitKorrespondenzBuchstabe = MitKorrespondenzBuchstabe;
            

            try
            {
                Clear();
                if (string.IsNullOrEmpty(strAktennummer))
                {
                    OK = false; return;
                }

                // For example, "*A123" sets Adressnummer to 123 and "*Axyz" sets Adressname to
                // "xyz". OK is true either way and no regex is applied.
                if (strAktennummer.Length > 2 && strAktennummer.StartsWith("*A"))
                {
                    var zs = strAktennummer.Substring(2);
                    int addr = -1;
                    if (int.TryParse(zs, out addr) == true)
                    {
                        Adressnummer = addr;
                    }
                    else
                    {
                        Adressname = zs;
                    }
                    OK = true;
                    return;
                }

                int nFN = strAktennummer.IndexOf("/");
                int nLaenge = strAktennummer.Length;
                // A slash that is missing or at index 0 is handled by inserting a slash before the
                // last two characters, so "12321" becomes "123/21". Inputs of one or two
                // characters stay unchanged.
                if (nFN < 1)
                {
                    if (strAktennummer.Length > 2)
                    {
                        strAktennummer = strAktennummer.Substring(0, strAktennummer.Length - 2) + "/" + strAktennummer.Substring(strAktennummer.Length - 2);
                    }
                }
                else if ((nFN > 0) & (nFN == (strAktennummer.Length - 1)))
                {
                    // A slash in last position makes the text all but its last two characters,
                    // then "/0", then the final character.
                    strAktennummer = strAktennummer.Substring(0, strAktennummer.Length - 2) + "/0" + strAktennummer.Substring(strAktennummer.Length - 1);
                }
                Match m = default(Match);
                // The SQL pattern allows up to NumberOfDigitsCaseFileRecordNr running-number
                // digits, two sub-file digits and three participant digits. The other pattern
                // allows five, one and two.
                if (UIGlobalVars.isSQL == true)
                {
                    m = regexAktennrSql.Match(strAktennummer);
                }
                else
                {
                    m = regexAktennr.Match(strAktennummer);
                }

                // OK starts true, and each missing or disallowed part below turns it false.
                // HauptaktenNummerOK becomes true only when the year is read while OK is still
                // true.
                OK = true;
                HauptaktenNummerOK = false;

                if (m.Success)
                {
                    if (m.Groups["LaufendeNummer"].Success)
                    {
                        LaufendeNummer = int.Parse(m.Groups["LaufendeNummer"].Value);
                    }
                    else
                    {
                        OK = false;
                    }

                    if (m.Groups["Jahrgang"].Success)
                    {
                        // getFullYear widens the year, so "21" becomes 2021 and "75" becomes 1975.
                        Jahrgang = getFullYear(int.Parse(m.Groups["Jahrgang"].Value));
                        if (OK) { HauptaktenNummerOK = true; }
                    }
                    else
                    {
                        OK = false;
                    }

                    // When sub-files are allowed the part is optional; when they are not, its
                    // presence makes OK false.
                    if (_mitUnterakten == true)
                    {
                        if (m.Groups["UnteraktenNummer"].Success)
                        {
                            UnteraktenNummer = int.Parse(m.Groups["UnteraktenNummer"].Value);
                        }
                    }
                    else if (m.Groups["UnteraktenNummer"].Success)
                    {
                        OK = false;
                    }

                    // A participant number can only follow an uppercase letter, because the regex
                    // nests it inside the letter's group. A letter makes OK false when
                    // participants are not allowed.
                    if (_mitKorrespondenzBuchstabe == true)
                    {
                        if (m.Groups["BeteiligtenArt"].Success)
                        {
                            BeteiligtenArt = m.Groups["BeteiligtenArt"].Value;
                        }


                        if (m.Groups["BeteiligtenNummer"].Success)
                        {
                            BeteiligtenNummer = int.Parse(m.Groups["BeteiligtenNummer"].Value);
                        }

                    }
                    else if (m.Groups["BeteiligtenArt"].Success)
                    {
                        OK = false;
                    }
                }
                else
                {
                    OK = false;
                }
            }
            catch (Exception)
            {
                // An int.Parse overflow on a long digit run, like any other exception, ends here;
                // parts read before it keep their values.
                OK = false;
            }

        }
        
        /// <summary>
        /// clears all properties 
        /// </summary>
        public void Clear()
        {
            // Adressnummer, Adressname and both OK flags are left untouched.
            LaufendeNummer =
            Jahrgang =
            UnteraktenNummer =
            BeteiligtenNummer = 0;

            BeteiligtenArt = "";

        }

        /// <summary>
        /// builds a string with the primary aktennumber
        /// of the form "laufendenummer/YY"
        /// </summary>
        /// <returns>string with the primary aktennumber</returns>
        public string GetAktennummerHauptakte()
        {
            string hstr = "";
            if (OK && LaufendeNummer > 0)
            {
                // Only the last two digits of the year are used: 123 with 2005 gives "123/05". A
                // failed parse or a running number of 0 gives an empty string.
                hstr = LaufendeNummer.ToString() + "/" + (Jahrgang % 100).ToString("00");
            }
            return hstr;
        }


        /// <summary>
        /// builds a string with aktennumber and the subnumber 
        /// of the form "laufendenummer/YY-n" or "laufendenummer/YY" 
        /// </summary>
        /// <returns>string with aktennumber and subnumber</returns>
        public string GetAktennummerMitUnterakte()
        {
            string hstr = GetAktennummerHauptakte();
            // Appends "-n" only for a positive sub-file number when sub-files are allowed, for
            // example "123/05-2".
            if (OK && _mitUnterakten && (UnteraktenNummer > 0))
            {
                hstr += "-" + UnteraktenNummer.ToString();
            }
            return hstr;
        }

        /// <summary>
        /// builds a string with aktennumber and korrespondenzbuchstabe
        /// </summary>
        /// <returns>string with aktennumber and korrepondenzbuchstabe</returns>
        public string GetAktennummerFull()
        {
            string hstr = GetAktennummerMitUnterakte();
            // Both a letter and a positive number are needed, so a lone "A" is dropped; letter A
            // with number 5 gives "123/05-2A5".
            if (OK && _mitKorrespondenzBuchstabe && (!string.IsNullOrEmpty(BeteiligtenArt)) && (BeteiligtenNummer > 0))
            {
                hstr += BeteiligtenArt + BeteiligtenNummer.ToString();
            }
            return hstr;
        }

        /// <summary>
        /// Orders by year, then running number, then sub-file number, returning -1, 0 or 1, so 5/21
        /// sorts before 3/22. Participant parts and OK are ignored.
        /// </summary>
        public int CompareAktennummerParts(uiAktennummer parts)
        {
            
            if (Jahrgang < parts.Jahrgang) { return -1; }
            if (Jahrgang > parts.Jahrgang) { return (1); }

            if (LaufendeNummer < parts.LaufendeNummer) { return (-1); }
            if (LaufendeNummer > parts.LaufendeNummer) { return (1); }

            if (UnteraktenNummer < parts.UnteraktenNummer) { return (-1); }
            if (UnteraktenNummer > parts.UnteraktenNummer) { return (1); }

            return 0;
        }


        /// <summary>
        /// gets the fullyear by the given year
        /// </summary>
        /// <param name="jahrgang"></param>
        /// <returns></returns>
        private static int getFullYear(int jahrgang)
        {
            try
            {
                // Below 50 maps to the 2000s and 50 to 100 to the 1900s: 49 gives 2049, 50 gives
                // 1950, 100 gives 2000. Anything above 100 is kept as a full year.
                if (jahrgang < 50)
                {
                    return jahrgang + 2000;
                }
                if (jahrgang > 100)
                {
                    return jahrgang;
                }
                return jahrgang + 1900;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public static int AktenJahrgang(string Aktennummer, int posit)
        {
            // Reads the two characters right after posit: "123/21" with posit 3 gives 2021. A
            // short string or non-digits make Substring or Convert.ToInt32 throw to the caller.
            return getFullYear(
                Convert.ToInt32(Aktennummer.Substring(posit + 1, 2)));
        }

        /// <summary>
        /// Both patterns anchor the whole string and treat the slash as optional; the year takes
        /// one, two or four digits.
        /// </summary>
        private static Regex regexAktennr = new Regex(
            @"^(?<LaufendeNummer>\d{1,5})(\/)?(?<Jahrgang>(\d{1,2}|\d{4}))(-(?<UnteraktenNummer>\d{1}))?((?<BeteiligtenArt>[A-Z])(?<BeteiligtenNummer>\d{1,2})?)?$");

        /// <summary>
        /// The digit limit is joined into the pattern once, when the static field is initialised,
        /// so later changes to NumberOfDigitsCaseFileRecordNr have no effect.
        /// </summary>
        private static Regex regexAktennrSql = new Regex(
            @"^(?<LaufendeNummer>\d{1," + UIGlobalVars.NumberOfDigitsCaseFileRecordNr + @"})(\/)?(?<Jahrgang>(\d{1,2}|\d{4}))(-(?<UnteraktenNummer>\d{1,2}))?((?<BeteiligtenArt>[A-Z])(?<BeteiligtenNummer>\d{1,3})?)?$");

    }


}
