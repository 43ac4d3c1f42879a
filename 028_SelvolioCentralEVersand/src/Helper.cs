/*
 * Static helpers for the dispatch dialog. They cover grouping participants by kind name, building
 * a participant code, composing the e-mail subject with Akte placeholders replaced, and listing
 * users with their addresses. Other helpers tidy an Aktenzeichen or a file name, read key=value
 * command-line arguments, and turn plain text into a minimal HTML body. The methods are
 * independent except that GetBetreff relies on ReplacePlaceHolder, GetArgumentValue on
 * GetValueFromKeyValuePair, and TextToHtml on ReplaceWithBR.
 */
using Selvolio.Central.EVersand.Resources;
using galvolin;
using galvolin.bu.wdm;
using galvolin.business.textverarbeitung;
using galvolin.common.ramain;
using galvolin.stm;
using galvolin.tvp;
using SELVOLIO.Central.UI.Dialogs.ViewModel;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web;

namespace Selvolio.Central.EVersand
{
    public static class Helper
    {
        /// <summary>
        /// Four buckets used by GetBeteiligtengruppe; Weitere collects every kind not listed there.
        /// </summary>
        public enum Beteiligtengruppe
        {
            Mandanten, Gegner, Instanzen, Weitere
        }

        /// <summary>
        /// Matches the kind name exactly and case-sensitively. Null or any unlisted name, e.g.
        /// "ramandant" in lower case, returns Weitere.
        /// </summary>
        public static Beteiligtengruppe GetBeteiligtengruppe(string beteiligtenArt)
        {
            switch (beteiligtenArt)
            {
                case "RAMandant":
                case "RARechtsschutz":
                case "RAMandantPrivat":
                case "RAMandant Haftpflicht":
                case "RABeteiligtenvertreter":
                case "RASchuldner":
                case "RASchuldnervertreter":
                case "RAKorrespondenzanwalt":
                case "RATreuhänder_VereinfachtesInsolvenzverfahren":
                case "RATreuhänderVertretter_VereinfachtesInsolvenzverfahren":
                case "RATreuhänder_Restschuld":
                case "RATreuhändervertreter_Restschuld":
                    return Beteiligtengruppe.Mandanten;

                case "RAGegner":
                case "RAGegnerBevollmächtigter":
                case "RAGegnerRechtsschutz":
                case "RAGegnerHaftplicht":
                case "RAGläubiger":
                case "RAGläubigervertreter":
                case "RASonstigerUnterbeteiligterGegner":
                    return Beteiligtengruppe.Gegner;

                case "RAInstanz":
                case "RAGericht_2_Instanz":
                case "RAGericht_3_Instanz":
                case "RAGericht_4_Instanz":
                case "RASchlichtungsstelle":
                case "RASchiedsgericht":
                case "RAInsolvenzgericht":
                case "RABeschwerdegericht":
                    return Beteiligtengruppe.Instanzen;

                default:
                    return Beteiligtengruppe.Weitere;
            }
        }

        /// <summary>
        /// Returns a non-empty sKennzeichen unchanged. Otherwise it builds a prefix plus a number,
        /// taking the number from lUnterbeteiligte when non-zero and from lRangfolge otherwise.
        /// Example: a Gegner with lUnterbeteiligte 0 and lRangfolge 2 gives "G2", and with
        /// lUnterbeteiligte 3 it gives "G3". A null participant gives an empty string. If an
        /// exception occurs, its message text is returned in place of a code.
        /// </summary>
        public static string GetBeteiligtenkuerzel(clsAktenbeteiligter cBeteiligter)
        {
            string beteiligtenkuerzel = string.Empty;
            try
            {
                if (cBeteiligter != null)
                {
                    int Nr;

                    if (cBeteiligter.lUnterbeteiligte != 0)
                        Nr = cBeteiligter.lUnterbeteiligte;
                    else
                        Nr = cBeteiligter.lRangfolge;

                    if (cBeteiligter.sKennzeichen != string.Empty)
                        return cBeteiligter.sKennzeichen;
                    switch (cBeteiligter.lBeteiligtenArt)
                    {
                        case RABeteiligtenArt.Mandant:
                            beteiligtenkuerzel = "M" + Nr.ToString();
                            break;

                        case RABeteiligtenArt.Gegner:
                            beteiligtenkuerzel = "G" + Nr.ToString();
                            break;

                        case RABeteiligtenArt.GegnerVertreter:
                            beteiligtenkuerzel = "GBEV" + Nr.ToString();
                            break;

                        case RABeteiligtenArt.RsVersicherung:
                            beteiligtenkuerzel = "RSV" + Nr.ToString();
                            break;

                        // SonstigeRs shares the RSV prefix with RsVersicherung.
                        case RABeteiligtenArt.SonstigeRs:
                            beteiligtenkuerzel = "RSV" + Nr.ToString();
                            break;

                        case RABeteiligtenArt.InstanzAndereGerichte:
                            beteiligtenkuerzel = "I" + Nr.ToString();
                            break;

                        case RABeteiligtenArt.KorrespondenzAnwalt:
                            beteiligtenkuerzel = "K" + Nr.ToString();
                            break;

                        // Other kinds fall back to sKennzeichen, which is empty at this point,
                        // because a non-empty one has already returned above.
                        default:
                            beteiligtenkuerzel = cBeteiligter.sKennzeichen;
                            break;
                    }
                }
                return beteiligtenkuerzel;
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }

        /// <summary>
        /// If user-defined subjects are enabled and an Akte is given, the subject comes from
        /// EMailBetreffProvider. It includes the participant's three subject lines when the
        /// provider needs them. Otherwise originalBetreff is used. Both paths then replace
        /// placeholders against the Akte.
        /// </summary>
        public static string GetBetreff(clsAkte oAkte, clsAktenbeteiligter oAktenbeteiligter, string originalBetreff)
        {
            EMailBetreffProvider lBetreffProvider = new EMailBetreffProvider(false);

            if (lBetreffProvider.UseUserdefined && oAkte != null)
            {
                lBetreffProvider.SetAkte(oAkte);
                if (lBetreffProvider.IsBeteiligtenbetreffNeeded && oAktenbeteiligter != null)
                {
                    lBetreffProvider.SetBeteiligtenbetreff(oAktenbeteiligter.sBetreffzeile1, oAktenbeteiligter.sBetreffzeile2, oAktenbeteiligter.sBetreffzeile3);
                }

                string lZeile0 = lBetreffProvider.EMailBetreff;
                ReplacePlaceHolder(ref lZeile0, ref oAkte);
                return lZeile0;
            }
            else
            {
                ReplacePlaceHolder(ref originalBetreff, ref oAkte);
                return originalBetreff;
            }
        }


        /// <summary>
        /// Only acts when there is an Akte and the subject contains both '&lt;' and '&gt;'. The
        /// subject is wrapped in "&lt;&amp;&amp;+&gt;" and "&lt;&amp;&amp;-&gt;" and handed to
        /// ReplaceRubrumWDM together with the Akte's number. subject must not be null when akte is
        /// set.
        /// </summary>
        private static void ReplacePlaceHolder(ref string subject, ref clsAkte akte)
        {
            if ((akte != null) && (subject.Contains("<")) && (subject.Contains(">")))
            {
                // The using block disposes the placeholder component even if the replacement
                // throws.
                using (XPlatzhalter locPlcHldrDLL = new XPlatzhalter(false, null))
                {
                    locPlcHldrDLL.xmodus = (XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.PLATZHALTER_AKTE);
                    subject = locPlcHldrDLL.ReplaceRubrumWDM(ref akte, akte.sAktennummer, "<&&+>" + subject + "<&&->");
                }
            }
        }

        /// <summary>
        /// Returns a <see cref="IEnumerable{T}"/> of all users together with their address, if they have one
        /// </summary>
        public static IEnumerable<UserInfo> GetUsersWithAnAddress()
        {
            // The data path is set to RAPlatz.sDatPath before any lookup, so every GetAdresse call
            // in the query reads from that directory.
            AdressenClass ac = new AdressenClass();
            Adresse address = new Adresse();
            ac.AdressDLL_NeuerDatenPath = RARuntime.Instance.RAPlatz.sDatPath;

            // GetAdresse fills address and returns nothing; the read is wrapped so the query can run it.
            bool Read(string adressNr) { ac.GetAdresse(adressNr, ref address, "", "", false, true); return true; }

            // The LINQ query is deferred, so addresses are read only as the result is enumerated.
            // A user whose lookup leaves Nr empty gets a null Address.
            return from u in RARuntime.Instance.RABenutzer.Users
                   let emptyAddress = (Read(u.AdressNr) && string.IsNullOrEmpty(address.Nr))
                   select new UserInfo { User = u, Address = emptyAddress ? null : address };
        }

        /// <summary>
        /// Removes one leading and one trailing '-' and then the surrounding whitespace; null or
        /// empty input is returned as it came. Example: "-12/34 -" becomes "12/34 -", then "12/34
        /// ", and finally "12/34" after Trim.
        /// </summary>
        public static string FormatAZ(string aktenzeichen)
        {


            if (!string.IsNullOrEmpty(aktenzeichen))
            {
                //BUG #1266 - 001 : leerzeichen vor und nach dem akz trimmen
                if (aktenzeichen.StartsWith("-"))
                    aktenzeichen = aktenzeichen.Substring(1);

                if (aktenzeichen.EndsWith("-"))
                    aktenzeichen = aktenzeichen.Substring(0, aktenzeichen.Length - 1);

                aktenzeichen = aktenzeichen.Trim();
            }

            return aktenzeichen;
        }

        /// <summary>
        /// Replaces each of the characters \ / : * ? " &lt; &gt; | with '_'. Example: "A/B:1"
        /// becomes "A_B_1".
        /// </summary>
        public static string AdjustPath(string Input)
        {
            string sWork = Input;

            sWork = Regex.Replace(sWork, "[\\\\/:*?\"<>|]", "_");

            return sWork;
        }

        /// <summary>
        /// Liefert den Wert für einen Parameter namens <paramref name="key"/> aus der Nutzeranforderung.
        /// </summary>
        /// <typeparam name="T">Datentyp des Parameters.</typeparam>
        /// <param name="key">Name des Parameters.</param>
        /// <param name="args">Alle von der Kommandozeile übergebenen Parameter.</param>
        /// <param name="keyValueSeperator">Zeichen zum Trennen von Schlüssel und Wert</param>
        /// <returns>Den Wert des Parameters.</returns>
        public static T GetArgumentValue<T>(string key, string[] args, string keyValueSeperator)
        {
            // Matches arguments whose trimmed text starts with key followed by "=", ignoring case.
            // The separator parameter is used only when splitting the matched argument.
            var paramList = from arg in args
                            where !string.IsNullOrEmpty(arg) && arg.Trim().StartsWith(key + "=", StringComparison.CurrentCultureIgnoreCase)
                            select arg.Trim();

            // If a key appears more than once, the last occurrence wins: "mode=a" and "MODE=b" for
            // key "mode" yield "b". A missing key returns default(T), such as 0 for int or null
            // for string.
            if (paramList.Count() > 0)
            {
                string value = GetValueFromKeyValuePair(paramList.Last(), keyValueSeperator);
                // The text is converted with the TypeDescriptor converter for T, so T needs a
                // converter that can parse it.
                return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFromString(value);
            }
            else
            {
                return default(T);
            }
        }

        /// <summary>
        /// Everything after the first separator is the value, so separators inside it survive:
        /// "path=a=b" gives "a=b". Empty pieces are dropped before rejoining. "key=" yields an
        /// empty value. Enclosing double quotes are removed last, so name="x y" gives x y.
        /// </summary>
        private static string GetValueFromKeyValuePair(string keyValuePair, string keyValueSeperator)
        {
            string result = string.Empty;

            if (!string.IsNullOrEmpty(keyValuePair))
            {
                var items = keyValuePair.Split(new string[] { keyValueSeperator }, StringSplitOptions.RemoveEmptyEntries);
                if (items.Length >= 2)
                {
                    result = string.Join(keyValueSeperator, items, 1, items.Length - 1);
                }
                else if (items.Length == 1 && !keyValuePair.TrimEnd().EndsWith(keyValueSeperator))
                {
                    result = items[0];
                }

                result = result.Trim('"');
            }

            return result;
        }

        /// <summary>
        /// HTML-encodes first, so the markup added afterwards is not escaped. It then turns each
        /// run of line breaks into "&lt;br /&gt;&lt;br /&gt;", keeps double spaces visible as "
        /// &amp;nbsp;", and wraps the result in html and body tags. Example: "x  y" becomes
        /// "&lt;html&gt;&lt;body&gt;x &amp;nbsp;y&lt;/body&gt;&lt;/html&gt;".
        /// </summary>
        public static string TextToHtml(string text)
        {

            text = HttpUtility.HtmlEncode(text);
            text = ReplaceWithBR(text);
            text = text.Replace("\r\n", "\r");
            text = text.Replace("\n", "\r");
            text = text.Replace("\r", "<br>\r\n");
            text = text.Replace("  ", " &nbsp;");
            text = "<html><body>" + text + "</body></html>";

            return text;

        }

        private static string ReplaceWithBR(string target)
        {
            // One or more consecutive CR or LF characters count as a single break, so blank lines
            // collapse: "a\r\n\r\nb" and "a\nb" both give "a<br /><br />b".
            Regex regex = new Regex("(\r\n|\r|\n)+");
            return regex.Replace(target, "<br /><br />");
        }
    }
}
