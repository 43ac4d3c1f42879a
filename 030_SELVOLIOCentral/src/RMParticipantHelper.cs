/*
 * Turns a case participant record into short display strings: a code built from a prefix, a side
 * letter and the rank, a German label for the participant kind, and the name from the linked
 * address. Each static method works on the record alone. A null record or an unhandled kind gives
 * an empty string, except for the name, which falls back to a placeholder, so callers need no null
 * checks of their own. The name is looked up through RMAddressHelper.GetAddress.
 */
using galvolin.stm;

namespace SELVOLIO.Central
{
    public class RMParticipantHelper
    {
        #region Static Functions

        /// <summary>
        /// Builds the code as prefix plus "M" for a client or "G" for an opponent, followed by the
        /// rank. For example, prefix "X" with an opponent of rank 2 gives "XG2". Every other kind
        /// gives "".
        /// </summary>
        public static string GetParticipantDKZ(clsAktenbeteiligter beteiligter, string dkzPrefix)
        {
            if (beteiligter == null) { return ""; }
            switch (beteiligter.lBeteiligtenArt)
            {
                case RABeteiligtenArt.AKTENBETEILIGTER_MANDANT:
                    return string.Format("{0}M{1}", dkzPrefix, beteiligter.lRangfolge);
                case RABeteiligtenArt.AKTENBETEILIGTER_GEGNER:
                    return string.Format("{0}G{1}", dkzPrefix, beteiligter.lRangfolge);
            }
            return "";
        }

        /// <summary>
        /// Maps the participant kind to a fixed label. Several representative kinds share
        /// "Vertreter" and several further-party kinds share "Weitere", so the label alone does not
        /// identify the kind. Kinds not listed give "".
        /// </summary>
        public static string GetParticipantTypeString(clsAktenbeteiligter participant)
        {
            if (participant == null) return "";

            switch (participant.lBeteiligtenArt)
            {
                case RABeteiligtenArt.AKTENBETEILIGTER_MANDANT:
                    return "Mandant";
                case RABeteiligtenArt.AKTENBETEILIGTER_VERTRETER_MANDANT:
                    return "Vertreter";
                case RABeteiligtenArt.AKTENBETEILIGTER_GEGNER:
                    return "Gegner";
                case RABeteiligtenArt.AKTENBETEILIGTER_BEVOLLMAECHTIGTER:
                    return "Bevollmächt.";
                case RABeteiligtenArt.AKTENBETEILIGTER_HAFTPFLICHTGEGNER:
                    return "Haftpflicht Gegner";
                case RABeteiligtenArt.AKTENBETEILIGTER_RECHTSSCHUTZGEGNER:
                    return "Rechtschutz Gegner";
                case RABeteiligtenArt.AKTENBETEILIGTER_ZWEITEINSTANZ:
                    return "2. Instanz";
                case RABeteiligtenArt.AKTENBETEILIGTER_DRITTEINSTANZ:
                    return "3. Instanz";
                case RABeteiligtenArt.AKTENBETEILIGTER_VIERTEINSTANZ:
                    return "4. Instanz";
                case RABeteiligtenArt.AKTENBETEILIGTER_GLAEUBIGER:
                    return "Gläubiger";
                case RABeteiligtenArt.AKTENBETEILIGTER_VERTRETERGLAEUBIGER:
                    return "Vertreter";
                case RABeteiligtenArt.AKTENBETEILIGTER_INSTANZ:
                    // The generic instance kind takes its number from the rank, so rank 5 gives
                    // "5. Instanz". The second to fourth instance kinds above use fixed labels
                    // instead.
                    return participant.lRangfolge + ". Instanz";
                case RABeteiligtenArt.AKTENBETEILIGTER_WEITERE_IN_BETEILIGT:
                    return "Weitere";
                case RABeteiligtenArt.AKTENBETEILIGTER_VERTRETERVERSICHERUNGSNEHMER:
                    return "Vertreter";
                case RABeteiligtenArt.AKTENBETEILIGTER_HAFTPFLICHTVERSICHERUNGSNEHMER:
                    return "Haftpflicht";
                case RABeteiligtenArt.AKTENBETEILIGTER_RECHTSSCHUTZVERSICHERUNGSNEHMER:
                    return "Rechtschutz";
                case RABeteiligtenArt.AKTENBETEILIGTER_SCHULDNER:
                    return "Schuldner";
                case RABeteiligtenArt.AKTENBETEILIGTER_VERTRETERSCHULDNER:
                    return "Vertreter";
                case RABeteiligtenArt.AKTENBETEILIGTER_WEITERE:
                    return "Weitere";
                case RABeteiligtenArt.AKTENBETEILIGTER_BEVOLLMAECHTIGTER_GEGNERSEITIG:
                    return "Weitere";
                case RABeteiligtenArt.AKTENBETEILIGTER_GEGNERISCHE_PARTEIEN:
                    return "Weitere";
            }
            return "";
        }

        /// <summary>
        /// Returns "&lt;Unbekannt&gt;" when the participant is null, has no positive address
        /// number, or the lookup finds no address. If the address exists but its name is null, the
        /// result is "" rather than the placeholder.
        /// </summary>
        public static string GetParticipantName(clsAktenbeteiligter participant)
        {
            string ret = "<Unbekannt>";
            Adresse addr = null;

            if (participant != null)
            {
                if (participant.lAdressnummer > 0)
                {
                    addr = SELVOLIO.Central.RMAddressHelper.GetAddress(participant.lAdressnummer, false);
                    if (addr != null)
                    {
                        ret = addr.Vor_Nachname ?? "";
                    }
                }
            }

            return ret;
        }
        #endregion
    }
}
