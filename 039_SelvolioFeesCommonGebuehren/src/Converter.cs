/*
 * Maps the separate input enums (lawyer basis plus PKH flag, combined lawyer-PKH basis, notary
 * basis, court-cost basis) onto the single Gebuehrenart that Gebuehrenrechner uses to pick a fee
 * table. It also folds a Gebuehrenart into its yearless Grundgebuehrenart family. Every method is
 * a plain switch with no shared state. Each value outside the declared members of its enum yields
 * None, which Gebuehrenrechner.GetTable rejects with an ArgumentException, so unknown input
 * surfaces as an exception when a fee is computed.
 */
namespace Selvolio.Fees.Common.Gebuehren
{
    public static class Converter
    {
        /// <summary>
        /// mitPkh picks the Pkh variant of the same year, so Rvg2013 with true gives Rvg2013Pkh.
        /// The flag is ignored for None, so None with true still gives None.
        /// </summary>
        public static Gebuehrenart AsGebuehrenart(RaGebuehrengrundlage gebuehrengrundlage, bool mitPkh = false)
        {
            switch (gebuehrengrundlage)
            {
                case RaGebuehrengrundlage.None:
                    return Gebuehrenart.None;
                case RaGebuehrengrundlage.Rvg2004:

                    if (!mitPkh)
                    {
                        return Gebuehrenart.Rvg2004;
                    }
                    else
                    {
                        return Gebuehrenart.Rvg2004Pkh;
                    }


                case RaGebuehrengrundlage.Rvg2013:

                    if (!mitPkh)
                    {
                        return Gebuehrenart.Rvg2013;
                    }
                    else
                    {
                        return Gebuehrenart.Rvg2013Pkh;
                    }

                case RaGebuehrengrundlage.Rvg2021:

                    if (!mitPkh)
                    {
                        return Gebuehrenart.Rvg2021;
                    }
                    else
                    {
                        return Gebuehrenart.Rvg2021Pkh;
                    }
                // Reached only by integers cast to the enum outside its declared members; these
                // map to None rather than throw.
                default:
                    return Gebuehrenart.None;
            }
        }

        /// <summary>
        /// Maps each member to the Gebuehrenart of the same name. It gives the same result as the
        /// overload above with the matching flag: Rvg2021Pkh here equals Rvg2021 with mitPkh true
        /// there.
        /// </summary>
        public static Gebuehrenart AsGebuehrenart(RaGebuehrengrundlagePkh gebuehrengrundlage)
        {
            switch (gebuehrengrundlage)
            {
                case RaGebuehrengrundlagePkh.None:
                    return Gebuehrenart.None;
                case RaGebuehrengrundlagePkh.Rvg2004:
                    return Gebuehrenart.Rvg2004;
                case RaGebuehrengrundlagePkh.Rvg2004Pkh:
                    return Gebuehrenart.Rvg2004Pkh;
                case RaGebuehrengrundlagePkh.Rvg2013:
                    return Gebuehrenart.Rvg2013;
                case RaGebuehrengrundlagePkh.Rvg2013Pkh:
                    return Gebuehrenart.Rvg2013Pkh;
                case RaGebuehrengrundlagePkh.Rvg2021:
                    return Gebuehrenart.Rvg2021;
                case RaGebuehrengrundlagePkh.Rvg2021Pkh:
                    return Gebuehrenart.Rvg2021Pkh;
                default:
                    return Gebuehrenart.None;
            }
        }

        /// <summary>
        /// Maps to the two GNotKG kinds by name; Gebuehrenrechner serves both from one table.
        /// </summary>
        public static Gebuehrenart AsGebuehrenart(NotarGebuehrengrundlage gebuehrengrundlage)
        {
            switch (gebuehrengrundlage)
            {
                case NotarGebuehrengrundlage.None:
                    return Gebuehrenart.None;
                case NotarGebuehrengrundlage.GNotKG2013:
                    return Gebuehrenart.GNotKG2013;
                case NotarGebuehrengrundlage.GNotKG2021:
                    return Gebuehrenart.GNotKG2021;
                default:
                    return Gebuehrenart.None;
            }
        }

        
        /// <summary>
        /// Maps by name, including Gkg2004, so that value reaches the Gkg2004 table through
        /// GetGebuehr.
        /// </summary>
        public static Gebuehrenart AsGebuehrenart(Gerichtskostengrundlage gebuehrengrundlage)
        {
            switch (gebuehrengrundlage)
            {
                case Gerichtskostengrundlage.None:
                    return Gebuehrenart.None;
                case Gerichtskostengrundlage.Gkg2004:
                    return Gebuehrenart.Gkg2004;
                case Gerichtskostengrundlage.Gkg2013:
                    return Gebuehrenart.Gkg2013;
                case Gerichtskostengrundlage.Gkg2021:
                    return Gebuehrenart.Gkg2021;
                default:
                    return Gebuehrenart.None;
            }
        }

        /// <summary>
        /// Drops the year and keeps only the family: the three Rvg years fall to Rvg and their Pkh
        /// variants to RvgPkh, so Rvg2021Pkh gives RvgPkh and not Rvg.
        /// </summary>
        public static Grundgebuehrenart AsGrundGebuehrenart(Gebuehrenart gebuehrenart)
        {
            switch (gebuehrenart)
            {
                case Gebuehrenart.None:
                    return Grundgebuehrenart.None;
                case Gebuehrenart.Rvg2004:
                case Gebuehrenart.Rvg2013:
                case Gebuehrenart.Rvg2021:
                    return Grundgebuehrenart.Rvg;
                case Gebuehrenart.Rvg2004Pkh:
                case Gebuehrenart.Rvg2013Pkh:
                case Gebuehrenart.Rvg2021Pkh:
                    return Grundgebuehrenart.RvgPkh;
                case Gebuehrenart.Gkg2004:
                case Gebuehrenart.Gkg2013:
                case Gebuehrenart.Gkg2021:
                    return Grundgebuehrenart.Gkg;
                case Gebuehrenart.GNotKG2013:
                case Gebuehrenart.GNotKG2021:
                    return Grundgebuehrenart.GNotKG;
                default:
                    return Grundgebuehrenart.None;
            }
        }
    }
}
