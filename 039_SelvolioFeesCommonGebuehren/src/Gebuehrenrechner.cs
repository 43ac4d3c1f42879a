/*
 * Computes fees from a streitwert using step tables: each table is a list of bands, and the fee is
 * the sum of a per-step amount over every step needed to reach the value. Public overloads accept
 * the lawyer, PKH, court-cost and notary enums. They convert these through Converter to
 * Gebuehrenart, resolve the table in GetTable, and then either sum the fee in GetGebuehrAusTabelle
 * or list the step bounds in GetSchwellwerte. The tables are static read-only lists built once and
 * shared by all instances. Obsolete overloads keep an older pair of enums working over the same
 * tables.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Fees.Common.Gebuehren
{
    /// <summary>
    /// Holds no instance state; every instance reads the same static tables, so one instance can
    /// serve any number of calls.
    /// </summary>
    public class Gebuehrenrechner
    {
        /// <summary>
        /// Same pairing as Converter.AsGebuehrenart with a PKH flag, but onto the obsolete enum.
        /// That enum has no None member, so a value outside the three declared ones throws instead
        /// of mapping to a neutral value.
        /// </summary>
        [Obsolete("Verwende Methode in Converter")]
        private GebuehrengrundlageWithPkh GetGebuehrengrundlageWithPkh(Gebuehrengrundlage gebuehrengrundlage, bool mitPkh)
        {
            switch (gebuehrengrundlage)
            {
                case Gebuehrengrundlage.Rvg2004:

                    if (!mitPkh)
                    {
                        return GebuehrengrundlageWithPkh.Rvg2004;
                    }
                    else
                    {
                        return GebuehrengrundlageWithPkh.Rvg2004Pkh;
                    }

                case Gebuehrengrundlage.Rvg2013:

                    if (!mitPkh)
                    {
                        return GebuehrengrundlageWithPkh.Rvg2013;
                    }
                    else
                    {
                        return GebuehrengrundlageWithPkh.Rvg2013Pkh;
                    }

                case Gebuehrengrundlage.Rvg2021:

                    if (!mitPkh)
                    {
                        return GebuehrengrundlageWithPkh.Rvg2021;
                    }
                    else
                    {
                        return GebuehrengrundlageWithPkh.Rvg2021Pkh;
                    }

                default:
                    throw new NotImplementedException($"Cannot deal with {gebuehrengrundlage}");
            }
        }

        /// <summary>
        /// Central dispatch from Gebuehrenart to its static table. None throws ArgumentException
        /// and Rvg2004Pkh throws NotImplementedException, so callers going through Converter get an
        /// exception for these, never a zero fee.
        /// </summary>
        private IEnumerable<Entry> GetTable(Gebuehrenart gebuehrenart)
        {
            switch (gebuehrenart)
            {
                case Gebuehrenart.None:
                    throw new ArgumentException("Uninitialized Gebuehrenart", nameof(gebuehrenart));
                case Gebuehrenart.Rvg2004:
                    return _gebuehrenRvg2004;
                case Gebuehrenart.Rvg2004Pkh:
                    throw new NotImplementedException($"Values for {gebuehrenart} not implemented.");
                case Gebuehrenart.Rvg2013:
                    return _gebuehrenRvg2013;
                case Gebuehrenart.Rvg2013Pkh:
                    return _gebuehrenRvg2013Pkh;
                case Gebuehrenart.Rvg2021:
                    return _gebuehrenRvg2021;
                case Gebuehrenart.Rvg2021Pkh:
                    return _gebuehrenRvg2021Pkh;
                case Gebuehrenart.Gkg2004:
                    return _gerichtskostenGkg2004;
                case Gebuehrenart.Gkg2013:
                    return _gerichtskostenGkg2013;
                case Gebuehrenart.Gkg2021:
                    return _gerichtskostenGkg2021;
                case Gebuehrenart.GNotKG2013:
                // Both GNotKG kinds are served from the one GNotKG table.
                case Gebuehrenart.GNotKG2021:
                    return _gebuehrenGNotKG2013;
                default:
                    throw new NotImplementedException($"Values for {gebuehrenart} not implemented.");
            }
        }

        /// <summary>
        /// Same lookup for the obsolete enum; it can only reach the lawyer tables.
        /// </summary>
        [Obsolete("Verwende GetTable(Gebuehrenart gebuehrenart)")]
        private IEnumerable<Entry> GetTable(GebuehrengrundlageWithPkh gebuehrengrundlage)
        {
            switch (gebuehrengrundlage)
            {
                case GebuehrengrundlageWithPkh.Rvg2004:
                    return _gebuehrenRvg2004;
                case GebuehrengrundlageWithPkh.Rvg2004Pkh:
                    throw new NotImplementedException($"not table for {GebuehrengrundlageWithPkh.Rvg2004Pkh}");
                case GebuehrengrundlageWithPkh.Rvg2013:
                    return _gebuehrenRvg2013;
                case GebuehrengrundlageWithPkh.Rvg2013Pkh:
                    return _gebuehrenRvg2013Pkh;
                case GebuehrengrundlageWithPkh.Rvg2021:
                    return _gebuehrenRvg2021;
                case GebuehrengrundlageWithPkh.Rvg2021Pkh:
                    return _gebuehrenRvg2021Pkh;
                default:
                    throw new NotImplementedException($"not table for {gebuehrengrundlage}");
            }
        }


        /// <summary>
        /// The basis and flag are paired first, so an undeclared basis throws before any table is
        /// read.
        /// </summary>
        [Obsolete("Verwende Methode mit RaGebuehrengrundlage")]
        public IEnumerable<decimal> GetSchwellwerte(Gebuehrengrundlage gebuehrengrundlage, bool mitPkh = false)
        {
            return GetSchwellwerte(GetGebuehrengrundlageWithPkh(gebuehrengrundlage, mitPkh));
        }

        [Obsolete("Verwende Methode mit RaGebuehrengrundlagePkh")]
        public IEnumerable<decimal> GetSchwellwerte(GebuehrengrundlageWithPkh gebuehrengrundlage)
        {
            var tabelle = GetTable(gebuehrengrundlage);

            return GetSchwellwerte(tabelle);
        }

        /// <summary>
        /// Every non-obsolete GetSchwellwerte overload converts its input to Gebuehrenart and lands
        /// here; None or Rvg2004Pkh throws from GetTable.
        /// </summary>
        public IEnumerable<decimal> GetSchwellwerte(Gebuehrenart gebuehrenart)
        {
            return GetSchwellwerte(GetTable(gebuehrenart));
        }

        public IEnumerable<decimal> GetSchwellwerte(RaGebuehrengrundlage gebuehrengrundlage, bool mitPkh = false)
        {
            return GetSchwellwerte(Converter.AsGebuehrenart(gebuehrengrundlage, mitPkh));
        }

        public IEnumerable<decimal> GetSchwellwerte(RaGebuehrengrundlagePkh gebuehrengrundlage)
        {
            return GetSchwellwerte(Converter.AsGebuehrenart(gebuehrengrundlage));
        }

        public IEnumerable<decimal> GetSchwellwerte(Gerichtskostengrundlage gebuehrengrundlage)
        {
            return GetSchwellwerte(Converter.AsGebuehrenart(gebuehrengrundlage));
        }

        public IEnumerable<decimal> GetSchwellwerte(NotarGebuehrengrundlage gebuehrengrundlage)
        {
            return GetSchwellwerte(Converter.AsGebuehrenart(gebuehrengrundlage));
        }

        /// <summary>
        /// Lists the upper bound of every fee step, that is each running width at which the fee
        /// grows. Entries are walked in stored order, so this relies on the table being sorted by
        /// ascending Limit. Example with the RVG 2013 table: the first entry yields 500; the second
        /// yields 1000, 1500 and 2000; the third yields 3000 up to 10000 in steps of 1000; and so
        /// on up to 30000000.
        /// </summary>
        private IEnumerable<decimal> GetSchwellwerte(IEnumerable<Entry> table)
        {
            var result = new List<decimal>();

            decimal akkumulierteBreite = 0.0M;

            foreach (var entry in table)
            {
                // The Value > 0 check keeps zero-fee entries, such as the closing catch-all with
                // Limit decimal.MaxValue, out of the result, so the list ends at the last step
                // that raises the fee.
                while (akkumulierteBreite < entry.Limit && entry.Value > 0)
                {
                    akkumulierteBreite += entry.StepSize;
                    result.Add(akkumulierteBreite);
                }
            }

            return result;
        }

        /// <summary>
        /// Switches directly onto the tables without GetTable; Rvg2004Pkh throws
        /// NotSupportedException here, not the NotImplementedException that GetTable raises.
        /// </summary>
        [Obsolete("GetGebuehr() verwenden und RaGebuehrengrundlage")]
        public decimal GetVerfahrensgebuehr(GebuehrengrundlageWithPkh grundlage, decimal streitwert)
        {
            switch (grundlage)
            {
                case GebuehrengrundlageWithPkh.Rvg2004:
                    return GetGebuehrAusTabelle(streitwert, _gebuehrenRvg2004);

                case GebuehrengrundlageWithPkh.Rvg2013:
                    return GetGebuehrAusTabelle(streitwert, _gebuehrenRvg2013);

                case GebuehrengrundlageWithPkh.Rvg2013Pkh:
                    return GetGebuehrAusTabelle(streitwert, _gebuehrenRvg2013Pkh);

                case GebuehrengrundlageWithPkh.Rvg2021:
                    return GetGebuehrAusTabelle(streitwert, _gebuehrenRvg2021);

                case GebuehrengrundlageWithPkh.Rvg2021Pkh:
                    return GetGebuehrAusTabelle(streitwert, _gebuehrenRvg2021Pkh);

                case GebuehrengrundlageWithPkh.Rvg2004Pkh:
                    throw new NotSupportedException($"Verfahrensgebühr für {grundlage} not supported");

                default:
                    throw new NotImplementedException($"cannot deal with {grundlage}");
            }
        }

        [Obsolete("GetGebuehr() verwenden und RaGebuehrengrundlage")]
        public decimal GetVerfahrensgebuehr(Gebuehrengrundlage gebuehrengrundlage, decimal streitwert, bool mitPkh = false)
        {
            return GetVerfahrensgebuehr(GetGebuehrengrundlageWithPkh(gebuehrengrundlage, mitPkh), streitwert);
        }

        /// <summary>
        /// Handles only Gkg2013 and Gkg2021; None and Gkg2004 fall to the default and throw,
        /// whereas GetGebuehr with the same enum reaches the Gkg2004 table.
        /// </summary>
        [Obsolete("GetGebuehr() verwenden")]
        public decimal GetGerichtskosten(Gerichtskostengrundlage grundlage, decimal streitwert)
        {
            switch (grundlage)
            {
                case Gerichtskostengrundlage.Gkg2013:
                    return GetGebuehrAusTabelle(streitwert, _gerichtskostenGkg2013);

                case Gerichtskostengrundlage.Gkg2021:
                    return GetGebuehrAusTabelle(streitwert, _gerichtskostenGkg2021);

                default:
                    throw new NotImplementedException($"cannot deal with {grundlage}");
            }
        }

        
        /// <summary>
        /// All other GetGebuehr overloads funnel here. GetTable runs as an argument before
        /// GetGebuehrAusTabelle starts, so an unusable kind throws even when streitwert is zero or
        /// negative.
        /// </summary>
        public decimal GetGebuehr(decimal streitwert, Gebuehrenart gebuehrenart)
        {
            return GetGebuehrAusTabelle(streitwert, GetTable(gebuehrenart));
        }


        public decimal GetGebuehr(decimal streitwert, RaGebuehrengrundlage gebuehrengrundlage, bool mitPkh = false)
        {
            return GetGebuehr(streitwert, Converter.AsGebuehrenart(gebuehrengrundlage, mitPkh));
        }

        public decimal GetGebuehr(decimal streitwert, RaGebuehrengrundlagePkh gebuehrengrundlage)
        {
            return GetGebuehr(streitwert, Converter.AsGebuehrenart(gebuehrengrundlage));
        }

        public decimal GetGebuehr(decimal streitwert, Gerichtskostengrundlage gebuehrengrundlage)
        {
            return GetGebuehr(streitwert, Converter.AsGebuehrenart(gebuehrengrundlage));
        }

        public decimal GetGebuehr(decimal streitwert, NotarGebuehrengrundlage gebuehrengrundlage)
        {
            return GetGebuehr(streitwert, Converter.AsGebuehrenart(gebuehrengrundlage));
        }

        /// <summary>
        /// Walks the scale step by step. The running bound curranktFee starts at zero; while it is
        /// below streitwert, the entry with the smallest Limit above it supplies the step width and
        /// the fee added for that step. Example with the RVG 2013 table and streitwert 1200: 0 to
        /// 500 adds 45, 500 to 1000 adds 35, and 1000 to 1500 adds 35; 1500 is not below 1200, so
        /// the result is 115. A streitwert just above a bound pays the whole next step.
        /// </summary>
        private decimal GetGebuehrAusTabelle(decimal streitwert, IEnumerable<Entry> tabelle)
        {
            // A streitwert of zero or below returns 0 without reading the table.
            if (streitwert <= 0.0m) return 0.0m;

            decimal curranktFee = 0.0m;

            decimal gebuehr = 0.0m;

            while (curranktFee < streitwert)
            {
                // Filtering and sorting on each pass make the result independent of table order,
                // unlike GetSchwellwerte. First would throw InvalidOperationException if no Limit
                // lay above curranktFee; the closing decimal.MaxValue entry of each table prevents
                // that while curranktFee is below streitwert.
                var entry = tabelle
                    .Where(e => e.Limit > curranktFee)
                    .OrderBy(e => e.Limit)
                    .First();

                // Past the last real limit, the catch-all entry takes one huge step with Value 0,
                // so the fee stays at its value for that limit. For example, any streitwert above
                // 30000000 costs the same as 30000000 in the RVG 2013 table.
                curranktFee += entry.StepSize;
                gebuehr += entry.Value;
            }

            return gebuehr;
        }

        /// <summary>
        /// Each Entry reads (Limit, StepSize, Value): up to Limit, every started StepSize adds
        /// Value. The steps land exactly on 30000000, and the closing entry's step then brings the
        /// running bound from there to decimal.MaxValue.
        /// </summary>
        private static IReadOnlyList<Entry> GetGebuehrentabelleRvg2004()
        {
            // RVG 2004.

            return new List<Entry>
            {
                new Entry(300, 300, 25),
                new Entry(1500, 300, 20),

                new Entry(5000, 500, 28),
                new Entry(10000, 1000, 37),
                new Entry(25000, 3000, 40),
                new Entry(50000, 5000, 72),
                new Entry(200000, 15000, 77),
                new Entry(500000, 30000, 118),
                new Entry(30000000, 50000, 150),
                new Entry(decimal.MaxValue, decimal.MaxValue - 30000000, 0),
            }.AsReadOnly();
        }

        private static IReadOnlyList<Entry> GetGebuehrentabelleRvg2013()
        {
            // RVG 2013

            return new List<Entry>
            {
                new Entry(500, 500, 45),
                new Entry(2000, 500, 35),
                new Entry(10000, 1000, 51),
                new Entry(25000, 3000, 46),
                new Entry(50000, 5000, 75),
                new Entry(200000, 15000, 85),
                new Entry(500000, 30000, 120),
                new Entry(30000000, 50000, 150),
                new Entry(decimal.MaxValue, decimal.MaxValue - 30000000, 0),
            }.AsReadOnly();
        }

        /// <summary>
        /// Matches the RVG 2013 table up to 4000, then uses smaller values. The entry with StepSize
        /// 29970000 takes the bound from 30000 to 30000000 in one step, so every streitwert above
        /// 30000 adds a flat 35 once.
        /// </summary>
        private static IReadOnlyList<Entry> GetGebuehrentabelleRvg2013Pkh()
        {
            return new List<Entry>
            {
                new Entry(500, 500, 45),
                new Entry(2000, 500, 35),
                new Entry(4000, 1000, 51),
                new Entry(5000, 1000, 5),
                new Entry(10000, 1000, 10),
                new Entry(25000, 3000, 14),
                new Entry(30000, 5000, 35),
                new Entry(30000000, 29970000, 35),
                new Entry(decimal.MaxValue, decimal.MaxValue - 30000000, 0),
            }.AsReadOnly();
        }

        private static IReadOnlyList<Entry> GetGebuehrentabelleRvg2021()
        {
            // https://www.gesetze-im-internet.de/rvg/anlage_1.html


            return new List<Entry>
            {
                new Entry(500, 500, 49),
                new Entry(2000, 500, 39),
                new Entry(10000, 1000, 56),
                new Entry(25000, 3000, 52),
                new Entry(50000, 5000, 81),
                new Entry(200000, 15000, 94),
                new Entry(500000, 30000, 132),
                new Entry(30000000, 50000, 165),
                new Entry(decimal.MaxValue, decimal.MaxValue - 30000000, 0),
            }.AsReadOnly();
        }

        /// <summary>
        /// Same shape as the 2013 PKH table with higher values. Here the long step of 29950000
        /// starts at 50000, so any streitwert beyond 50000 adds one flat 50.
        /// </summary>
        private static IReadOnlyList<Entry> GetGebuehrentabelleRvg2021Pkh()
        {
            return new List<Entry>
            {
                new Entry(500, 500, 49),
                new Entry(2000, 500, 39),
                new Entry(4000, 1000, 56),
                new Entry(5000, 1000, 6),
                new Entry(10000, 1000, 11),
                new Entry(25000, 3000, 15),
                new Entry(50000, 5000, 39),
                new Entry(30000000, 29950000, 50),
                new Entry(decimal.MaxValue, decimal.MaxValue - 30000000, 0),
            }.AsReadOnly();
        }

        /// <summary>
        /// Court-cost scale with the same step boundaries as the RVG 2004 table up to 30000000, but
        /// different values per step.
        /// </summary>
        private static IReadOnlyList<Entry> GetGerichtskostentabelleGkg2004()
        {
            return new List<Entry>
            {
                new Entry(300, 300, 25),
                new Entry(1500, 300, 10),
                new Entry(5000, 500, 8),
                new Entry(10000, 1000, 15),
                new Entry(25000, 3000, 23),
                new Entry(50000, 5000, 29),
                new Entry(200000, 15000, 100),
                new Entry(500000, 30000, 150),
                new Entry(30000000, 50000, 150),
                new Entry(decimal.MaxValue, 30000000, 0),
            }.AsReadOnly();
        }

        /// <summary>
        /// Nur für Streitwerte bis zu 30 Millionen Euro.
        /// </summary>
        private static IReadOnlyList<Entry> GetGerichtskostentabelleGkg2013()
        {
            // Step boundaries match the RVG 2013 table; only the fee per step differs.
            return new List<Entry>
            {
                new Entry(500, 500, 35),
                new Entry(2000, 500, 18),
                new Entry(10000, 1000, 19),
                new Entry(25000, 3000, 26),
                new Entry(50000, 5000, 35),
                new Entry(200000, 15000, 120),
                new Entry(500000, 30000, 179),
                new Entry(30000000, 50000, 180),
                new Entry(decimal.MaxValue, decimal.MaxValue - 30000000, 0),
            }.AsReadOnly();
        }

        private static IReadOnlyList<Entry> GetGerichtskostentabelleGkG2021()
        {
            return new List<Entry>
            {
                new Entry(500, 500, 38),
                new Entry(2000, 500, 20),
                new Entry(10000, 1000, 21),
                new Entry(25000, 3000, 29),
                new Entry(50000, 5000, 38),
                new Entry(200000, 15000, 132),
                new Entry(500000, 30000, 198),
                new Entry(30000000, 50000, 198),
                new Entry(decimal.MaxValue, decimal.MaxValue - 30000000, 0),
            }.AsReadOnly();
        }

        // https://www.gesetze-im-internet.de/gnotkg/kostenverzeichnis.html

        private static IReadOnlyList<Entry> GetGebuehrentabelleGNotKG2013()
        {
            // A longer scale than the others: steps grow to 1000000, and the fee keeps rising up
            // to 60000000, where the catch-all entry takes over.
            return new List<Entry>
            {
                new Entry(500, 500, 15),
                new Entry(2000, 500, 4),
                new Entry(10000, 1000, 6),
                new Entry(25000, 3000, 8),
                new Entry(50000, 5000, 10),
                new Entry(200000, 15000, 27),
                new Entry(500000, 30000, 50),
                new Entry(5000000, 50000, 80),
                new Entry(10000000, 200000, 130),
                new Entry(20000000, 250000, 150),
                new Entry(30000000, 500000, 280),
                new Entry(60000000, 1000000, 120),
                new Entry(decimal.MaxValue, decimal.MaxValue - 60000000, 0),
            }.AsReadOnly();
        }

        /// <summary>
        /// Built once on first use of the class and shared by every instance. The builders read no
        /// fields, so the order of these initializers does not matter, and the read-only wrappers
        /// keep callers from changing the list contents.
        /// </summary>
        private static readonly IReadOnlyList<Entry> _gebuehrenRvg2004 = GetGebuehrentabelleRvg2004();
        private static readonly IReadOnlyList<Entry> _gebuehrenRvg2013 = GetGebuehrentabelleRvg2013();
        private static readonly IReadOnlyList<Entry> _gebuehrenRvg2013Pkh = GetGebuehrentabelleRvg2013Pkh();
        private static readonly IReadOnlyList<Entry> _gebuehrenRvg2021 = GetGebuehrentabelleRvg2021();
        private static readonly IReadOnlyList<Entry> _gebuehrenRvg2021Pkh = GetGebuehrentabelleRvg2021Pkh();
        private static readonly IReadOnlyList<Entry> _gerichtskostenGkg2004 = GetGerichtskostentabelleGkg2004();
        private static readonly IReadOnlyList<Entry> _gerichtskostenGkg2013 = GetGerichtskostentabelleGkg2013();
        private static readonly IReadOnlyList<Entry> _gerichtskostenGkg2021 = GetGerichtskostentabelleGkG2021();
        private static readonly IReadOnlyList<Entry> _gebuehrenGNotKG2013 = GetGebuehrentabelleGNotKG2013();

        /// <summary>
        /// One band of a fee scale: below Limit, the scale advances in steps of StepSize, and each
        /// step adds Value. It is immutable once built.
        /// </summary>
        private class Entry
        {
            public decimal Limit { get; }

            public decimal StepSize { get; }

            public decimal Value { get; }

            public Entry(decimal limit, decimal stepSize, decimal value)
            {
                Limit = limit;
                StepSize = stepSize;
                Value = value;
            }
        }
    }
}
