/*
 * Parses an e-mail subject into the routing values held by EakteFields: a file number with year, a
 * postkorb, an inbox slot (Eingangsfach), pool, folder, colour, keyword, owner and the remaining
 * subject text. GetEakteFieldsFromSubject takes a postkorb from the caller and has a shortcut for
 * a positive one. extractSubjectLogic instead starts with no postkorb and uses a marker that
 * GetDmsMark reads from an ini file. Both methods collect every regex match, take the first
 * non-empty capture of each named group, normalise the numbers and check a postkorb against
 * existing user directories. A subject that does not match, or any exception inside the try block,
 * gives a default EakteFields; results are logged through the nested Logger.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

using galvolin.common.ramain;

using talrevik.business.epostfach.core.Framework.Helper.EPFHelper;
namespace talrevik.business.epostfach.core.Framework.Helper.EPFHelper
{
    /// <summary>
    /// Starts with empty strings, Postkorb -1 and all flags false; this is the default object both
    /// parsers return when nothing matches.
    /// </summary>
    public class EakteFields
    {
        private string _akte = string.Empty;

        public string Akte
        {
            get => _akte;
            set
            {
                _akte = value;
                // IsAkteSet is set only here, so assigning null or an empty Akte clears it again.
                IsAkteSet = !string.IsNullOrEmpty(value);
            }
        }

        public int Besitzer { get; set; }

        public string Betreff { get; set; } = string.Empty;

        public string Eingangsfach { get; set; } = string.Empty;

        public string Farbe { get; set; } = string.Empty;

        public bool IsAkteSet { get; private set; }

        public bool IsEingangsfachSet { get; set; }

        public bool IsEpkType { get; set; }

        /// <summary>
        /// Only the -1 default counts as unset; the validation in the parsers can store 0, which
        /// still counts as set.
        /// </summary>
        public bool IsPostkorbSet => Postkorb > -1;

        public bool IsPrimaryLogic { get; set; }

        public string Ordner { get; set; } = string.Empty;

        public string Pool { get; set; } = string.Empty;

        public int Postkorb { get; set; } = -1;

        public string Schlagwort { get; set; } = string.Empty;

        public override string ToString() => $"Akte: {Akte}, Pool: {Pool}, Betreff: {Betreff}, E-Fach: {Eingangsfach}, Postkorb: {Postkorb}";
    }

    public static class SubjectAnalyzer
    {
        /// <summary>
        /// Taken once when the class is initialised and shared by both Logger methods.
        /// </summary>
        private static CEPFFrameWork _theFW = CEPFFrameWork.getInstance();

        public static EakteFields GetEakteFieldsFromSubject(string subject, int postkorb)
        {
            // The Trim call is outside the try block, so a null subject throws to the caller
            // instead of giving a default result.
            subject = subject.Trim();
            var matches = new List<Match>();

            try
            {

                // File-number pattern: 1 to 5 digits, an optional '/' or '-', a 2- or 4-digit
                // year, an optional '-' with up to two sub-file digits, and an optional 'M' with
                // one digit; "123/24-1M2" gives Aktennr 123, Jahrgang 24, Unterakte 1, Mandant 2.
                var isAkte = @"(?<Aktennr>\d{1,5})([\/-])?(?<Jahrgang>(\d{2}|\d{4}))(-(?<Unterakte>\d{1,2})?)?((M(?<Mandant>\d))?)";
                // Case-sensitive test for the primary form at the start of the subject: a file
                // number followed by '#' or '##', an optional file number followed by "ea" or by
                // "pe" and digits, or a file number followed by "pk" and digits; "123/24#Rechnung"
                // passes.
                bool isAktePostkorbEingangsfach = new Regex($"^({isAkte}(#|##)|{isAkte}?ea|{isAkte}?pe\\d+|{isAkte}pk\\d+)").IsMatch(subject);

                // Every part of this pattern is optional, so it matches any subject and the branch
                // below depends only on the caller's postkorb and the primary-form test.
                Regex extendKorbReg =
                    new Regex($@"^(?<akte>{isAkte}?)(\s*(?<betreff>.*))?");
                if (postkorb > 0 && extendKorbReg.IsMatch(subject) && !isAktePostkorbEingangsfach)
                {
                    foreach (Match m in extendKorbReg.Matches(subject))
                    {
                        matches.Add(m);
                    }

                    // Here Akte keeps the raw leading text, for example "123-24", and is not
                    // rebuilt as number/year as in the branch further down.
                    string akte = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["akte"]?.Value))?.Groups["akte"].Value ?? string.Empty;
                    string betreff = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["betreff"]?.Value))?.Groups["betreff"].Value ?? string.Empty;


                    var result = new EakteFields
                    {
                        Akte = akte,
                        Postkorb = postkorb,
                        Betreff = betreff,
                        IsPrimaryLogic = false
                    };

                    // This shortcut keeps the caller's postkorb without the user-directory check
                    // done below.
                    Logger.Append($"Subject parsed with Postkorb set - {result}");
                    return result;
                }

                // A bare file number followed by whitespace or the end, with no marker, is
                // rejected; "123/24 Rechnung" returns the default object with Postkorb -1.
                if (new Regex($"^{isAkte}(\\s+|$)").IsMatch(subject))
                {
                    Logger.AppendError("Invalid subject (e.g. Akte without '#')");
                    return new EakteFields();
                }

                // The "enr:" test needs the token at index 2 or later, so "enr:" at the very start
                // does not switch the mode on.
                bool isEpkMode = subject.StartsWith("pe") || subject.StartsWith("eakte#") || (subject.IndexOf("enr:", System.StringComparison.InvariantCultureIgnoreCase) > 1);


                // The first alternative needs leading digits and spans the whole subject: file
                // number, then pk digits, pe digits, "ea" or one or two '#', then the rest as
                // betreff. The second finds key:value tokens anywhere, such as pool:, epo:,
                // ordner:, est: and esb:, and betreff: stops at '#'. A token is not accepted if
                // "##" occurs before its end. Both alternatives fill the same group names.
                var reg = new Regex($@"^(?<akte>{isAkte}?){(isEpkMode ? "?" : string.Empty)}(pk(?<postkorb>(\d*))?|pe(?<eingangsfach>(\d*))?|ea|(#{{1,2}})?)(?<betreff>.*)?$|(\b(?=\w*:\b)\w*akte:(?<akte>{isAkte})|enr:(?<akte>{isAkte})|benutzer:(?<postkorb>\w*)|benutzernummer:(?<postkorb>\w*)|epk:(?<postkorb>\w*)|betreff:(?<betreff>([^#]+))|pool:(?<pool>\w*)|epo:(?<pool>\w*)|schlagwort:(?<schlagwort>\w*)|ordner:(?<ordner>\w*)|unt:(?<ordner>\w*)|est:(?<farbe>[#\w]*)|esb:(?<besitzer>\w*))(?<!(##).*)", RegexOptions.IgnoreCase);

                if (reg.IsMatch(subject))
                {
                    foreach (Match m in reg.Matches(subject))
                    {
                        matches.Add(m);
                    }

                    var akte = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["akte"]?.Value))?.Groups["akte"].Value;
                    var aktenr = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["Aktennr"]?.Value))?.Groups["Aktennr"].Value ?? null;
                    var jahr = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["Jahrgang"]?.Value))?.Groups["Jahrgang"].Value ?? null;
                    // "pe" without digits leaves the inbox unset.
                    var isFachSet = !string.IsNullOrEmpty(matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["eingangsfach"]?.Value))?.Groups["eingangsfach"].Value);

                    string fach = null;
                    if (isFachSet)
                    {
                        fach = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["eingangsfach"]?.Value))?.Groups["eingangsfach"].Value;
                        if (!string.IsNullOrEmpty(fach) && fach.Equals("z", System.StringComparison.OrdinalIgnoreCase))
                        {
                            fach = "0";
                        }

                        int.TryParse(fach, out var payload);
                        // Values from 0 to 99 become two digits and anything else becomes "00";
                        // "pe7" gives "07" and "pe150" gives "00".
                        fach = payload > -1 && payload < 100 ? payload.ToString("00") : "00";
                    }

                    if (isAktePostkorbEingangsfach)
                    {
                        // If the subject is not in primary form, a positive caller postkorb has
                        // already returned above, so only a value of 0 or less can reach this
                        // point.
                        postkorb = -1; // higher priority for subject split
                    }

                    // Comes from pk digits or from benutzer:, benutzernummer: or epk: values,
                    // which may also hold letters.
                    var pk = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["postkorb"]?.Value))?.Groups["postkorb"].Value; // - if this == "z" then '0'
                    if (pk != null)
                    {
                        if (pk.Equals("z", System.StringComparison.OrdinalIgnoreCase))
                        {
                            pk = "0";
                        }

                        // Text that cannot be parsed becomes 0 and then still goes through the
                        // directory check below.
                        int.TryParse(pk, out var payload);
                        if (payload > 250 || payload < 0)
                        {
                            postkorb = 0;
                        }
                        else
                        {
                            var pk1 = pk;
                            // A number from 0 to 250 is kept only if a user's BenutzerPfad exists
                            // on disk and its last folder name equals the captured text exactly;
                            // "pk012" parses to 12 but needs a folder named "012", otherwise the
                            // postkorb becomes 0.
                            postkorb = new RABenutzerListe(true).Where(b => !string.IsNullOrEmpty(b.BenutzerPfad) && Directory.Exists(b.BenutzerPfad) && Path.GetFileName(b.BenutzerPfad).Equals(pk1)).Any() ? payload : 0;
                        }
                    }

                    var pool = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["pool"]?.Value))?.Groups["pool"].Value;
                    // Null when no match has a non-empty betreff; the other fields below are null
                    // in the same way and do not keep the empty defaults.
                    var betreff = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["betreff"]?.Value))?.Groups["betreff"].Value.Trim();
                    var ordner = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["ordner"]?.Value))?.Groups["ordner"].Value;
                    var farbe = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["farbe"]?.Value))?.Groups["farbe"].Value;
                    var schlagwort = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["schlagwort"]?.Value))?.Groups["schlagwort"].Value;
                    var sBesitzer = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["besitzer"]?.Value))?.Groups["besitzer"].Value;

                    int besitzer = 0; //- if this == "z" then 0
                    if (sBesitzer != null && sBesitzer.Equals("z", System.StringComparison.OrdinalIgnoreCase))
                    {
                        besitzer = 0;
                    }
                    else
                    {
                        // An owner that cannot be parsed, or a missing one, leaves 0.
                        int.TryParse(sBesitzer, out besitzer);
                    }

                    var result = new EakteFields
                    {
                        Akte = aktenr == null ? string.Empty : aktenr + "/" + jahr,
                        Betreff = betreff,
                        Besitzer = besitzer,
                        IsEingangsfachSet = isFachSet,
                        IsPrimaryLogic = isAktePostkorbEingangsfach,
                        Eingangsfach = fach,
                        Farbe = farbe,
                        Ordner = ordner,
                        Postkorb = postkorb,
                        Pool = pool,
                        Schlagwort = schlagwort
                    };

                    Logger.Append($"Subject parsed - {result}");
                    return result;
                }
            }
            catch (System.Exception) { }

            // Reached when the pattern does not match or when any step inside the try block
            // throws.
            return new EakteFields();
        }


        /// <summary>
        /// Follows the same steps as GetEakteFieldsFromSubject but takes no postkorb from the
        /// caller, does not reject a bare file number, and uses the configured DMS mark where the
        /// other method uses '#' or "ea".
        /// </summary>
        public static EakteFields extractSubjectLogic(string subject)
        {
            subject = subject.Trim();
            var matches = new List<Match>();

            // Read before the try block, so a failure while reading the ini file reaches the
            // caller.
            var dmsMark = GetDmsMark();

            try
            {
                var isAkte = @"(?<Aktennr>\d{1,5})([\/-])?(?<Jahrgang>(\d{2}|\d{4}))(-(?<Unterakte>\d{1,2})?)?((M(?<Mandant>\d))?)";
                // The mark alternative is left out when the mark is empty; the pe and pk forms are
                // the same as in the other method.
                bool isAktePostkorbEingangsfach = new Regex($"^({(string.IsNullOrEmpty(dmsMark) ? string.Empty : isAkte + "?" + dmsMark)}|{isAkte}?pe\\d+|{isAkte}pk\\d+)").IsMatch(subject);
                
                bool isEpkMode = subject.StartsWith("pe") || subject.StartsWith("eakte#") || (subject.IndexOf("enr:", System.StringComparison.InvariantCultureIgnoreCase) > 1);

               // The key:value alternative comes first here, behind a run of whole words each with
               // an optional space, and ordner: also takes '|', '-' and whitespace. The anchored
               // file-number alternative requires a '/' or '-' separator. Its marker group always
               // ends with an empty alternative, so a file number followed directly by text also
               // matches.
               var reg = new Regex(@"((?=(\w+))\2\s?)*" +
                    $@"(\b(?=\w*:\b)\w*akte:(?<akte>{isAkte})|enr:(?<akte>{isAkte})|benutzer:(?<postkorb>\w*)|benutzernummer:(?<postkorb>\w*)|epk:(?<postkorb>\w*)|betreff:(?<betreff>([^#]+))|pool:(?<pool>\w*)|epo:(?<pool>\w*)|schlagwort:(?<schlagwort>\w*)|ordner:(?<ordner>[\w|\-|\s]*)|unt:(?<ordner>\w*)|est:(?<farbe>[#\w]*)|esb:(?<besitzer>\w*))(?<!(##).*)|" +
                    $@"^(?<akte>(?<Aktennr>\d{{1,5}})([\/-])(?<Jahrgang>(\d{{2}}|\d{{4}}))(-(?<Unterakte>\d{{1,2}})?)?((M(?<Mandant>\d))?)?){(isEpkMode ? "?" : string.Empty)}(pk(?<postkorb>(\d*))?|pe(?<eingangsfach>(\d*))?|{(string.IsNullOrEmpty(dmsMark) ? string.Empty : dmsMark + "|")})(?<betreff>.*)?$"
                    , RegexOptions.IgnoreCase);

                if (reg.IsMatch(subject))
                {
                    foreach (Match m in reg.Matches(subject))
                    {
                        matches.Add(m);
                    }

                    var akte = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["akte"]?.Value))?.Groups["akte"].Value;
                    var aktenr = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["Aktennr"]?.Value))?.Groups["Aktennr"].Value ?? null;
                    var jahr = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["Jahrgang"]?.Value))?.Groups["Jahrgang"].Value ?? null;
                    var isFachSet = !string.IsNullOrEmpty(matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["eingangsfach"]?.Value))?.Groups["eingangsfach"].Value);

                    string fach = null;
                    if (isFachSet)
                    {
                        fach = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["eingangsfach"]?.Value))?.Groups["eingangsfach"].Value;
                        if (!string.IsNullOrEmpty(fach) && fach.Equals("z", System.StringComparison.OrdinalIgnoreCase))
                        {
                            fach = "0"; // Check for inbox of current user -> 00
                        }

                        int.TryParse(fach, out var payload);
                        fach = payload > -1 && payload < 100 ? payload.ToString("00") : "00";

                    }

                    // Starts unset, so IsPostkorbSet becomes true only when the subject names a
                    // postkorb.
                    var postkorb = -1;
                    var pk = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["postkorb"]?.Value))?.Groups["postkorb"].Value; // - if this == "z" then '0'
                    if (pk != null)
                    {
                        if (pk.Equals("z", System.StringComparison.OrdinalIgnoreCase))
                        {
                            pk = "0";
                        }

                        int.TryParse(pk, out var payload);
                        if (payload > 250 || payload < 0)
                        {
                            postkorb = 0;
                        }
                        else
                        {
                            var pk1 = pk;
                            // Same directory check as in GetEakteFieldsFromSubject: a matching
                            // user folder keeps the number, otherwise the postkorb becomes 0.
                            postkorb = new RABenutzerListe(true).Where(b => !string.IsNullOrEmpty(b.BenutzerPfad) && Directory.Exists(b.BenutzerPfad) && Path.GetFileName(b.BenutzerPfad).Equals(pk1)).Any() ? payload : 0;
                        }
                    }

                    var pool = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["pool"]?.Value))?.Groups["pool"].Value;
                    var betreff = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["betreff"]?.Value))?.Groups["betreff"].Value.Trim();
                    var ordner = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["ordner"]?.Value))?.Groups["ordner"].Value;
                    var farbe = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["farbe"]?.Value))?.Groups["farbe"].Value;
                    var schlagwort = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["schlagwort"]?.Value))?.Groups["schlagwort"].Value;
                    var sBesitzer = matches.FirstOrDefault(l => !string.IsNullOrEmpty(l.Groups["besitzer"]?.Value))?.Groups["besitzer"].Value;

                    int besitzer = 0; //- if this == "z" then 0
                    if (sBesitzer != null && sBesitzer.Equals("z", System.StringComparison.OrdinalIgnoreCase))
                    {
                        besitzer = 0;
                    }
                    else
                    {
                        int.TryParse(sBesitzer, out besitzer);
                    }

                    // As in the other method, Akte is rebuilt as number/year and fields with no
                    // capture stay null.
                    var result = new EakteFields
                    {
                        Akte = aktenr == null ? string.Empty : aktenr + "/" + jahr,
                        Betreff = betreff,
                        Besitzer = besitzer,
                        IsEingangsfachSet = isFachSet,
                        IsPrimaryLogic = isAktePostkorbEingangsfach,
                        Eingangsfach = fach,
                        Farbe = farbe,
                        Ordner = ordner,
                        Postkorb = postkorb,
                        Pool = pool,
                        Schlagwort = schlagwort
                    };

                    Logger.Append($"Subject parsed - {result}");
                    return result;
                }
            }
            catch (System.Exception) { }

            return new EakteFields();
        }

        /// <summary>
        /// Gives "ea" when the ini file under the pool's benutzer folder is missing or does not
        /// contain the text "SaveToDmsMark" anywhere. Otherwise it reads that key from the
        /// "Allgemein" section and escapes regex metacharacters so the value can be placed inside
        /// the patterns above.
        /// </summary>
        private static string GetDmsMark()
        {
            var iniPath = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "benutzer", "32eloakt.ini.neu");
            if (!File.Exists(iniPath))
            {
                return "ea";
            }

            if (File.ReadAllText(iniPath).IndexOf("SaveToDmsMark", System.StringComparison.OrdinalIgnoreCase) < 0)
            {
                return "ea";
            }

            string profileValue = RARuntime.Instance.RAGetProfile("Allgemein", "SaveToDmsMark", "", iniPath);
            // Each listed character gets a backslash in front of it, one character after another
            // in list order; "a.b" becomes "a\.b".
            new List<string> { "^", @"\", "$", ".", "*", "+", "?", "|" }.ForEach(rc =>
            {
                var x = @"\" + rc;
                profileValue = new Regex(x).Replace(profileValue, x);
            });

            return profileValue;
        }

        /// <summary>
        /// Sends messages to the shared framework instance, passing that instance as the sender.
        /// </summary>
        private class Logger
        {
            public static void Append(string text = "")
            {
                _theFW.logInfo(_theFW, text);
            }

            public static void AppendError(string text = "")
            {
                _theFW.logErr(_theFW, text);
            }
        }
    }
}
