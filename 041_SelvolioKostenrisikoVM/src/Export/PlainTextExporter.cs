/*
 * Renders a cost-risk view model as a plain-text report, one "label:     value" line per figure.
 * ExportToPlainText writes the base data first, then the out-of-court section if it is enabled,
 * then the court section. Each enabled instance is handed to AddInstanzToPlainText, which calls
 * AddAnwaltskostenToPlainText once for the own lawyer and once for the opposing side. Every amount
 * is formatted through AsEuro. The only state the helpers share is the StringBuilder passed down
 * to them, so their call order is the order of lines in the output.
 */
using System.Text;
using System.Collections.Generic;
using Selvolio.Kostenrisiko.VM.ViewModel;
using System.Linq;

namespace Selvolio.Kostenrisiko.VM.Export
{
    internal static class PlainTextExporter
    {
        /// <summary>
        /// A non-breaking space keeps a number together with its unit (% or €) when the exported
        /// text is wrapped.
        /// </summary>
        private const char _nonBreakingWS = '\u00A0';

        public static string ExportToPlainText(KostensatzViewModel kostensatzVM)
        {
            var plainTextBuilder = new StringBuilder();

            plainTextBuilder.AppendLine("Basisdaten");
            // String concatenation treats a null label as empty, so a missing label yields a line
            // that starts with the colon rather than an exception.
            plainTextBuilder.AppendLine(kostensatzVM.BasisVM.LbStreitwert + ":     " + AsEuro(kostensatzVM.BasisVM.Basis.Streitwert));
            // The VAT rate bypasses AsEuro and uses default decimal formatting for the current
            // culture, followed by a non-breaking space and a percent sign.
            plainTextBuilder.AppendLine($"{kostensatzVM.BasisVM.LbUmsatzsteuer}:     {kostensatzVM.BasisVM.Basis.Umsatzsteuersatz}{_nonBreakingWS}%");
            plainTextBuilder.AppendLine(kostensatzVM.BasisVM.LbAnzahlMandanten + ":     " + kostensatzVM.BasisVM.Basis.AnzahlMandanten);
            plainTextBuilder.AppendLine(kostensatzVM.BasisVM.LbAnzahlGegner + ":     " + kostensatzVM.BasisVM.Basis.AnzahlGegner);
            plainTextBuilder.AppendLine(kostensatzVM.BasisVM.LbAnzahlGegnerRA + ":     " + kostensatzVM.BasisVM.Basis.AnzahlGegnerischeRA);

            // The blank line written at the start of each section separates it from the one
            // before.
            if (kostensatzVM.BasisVM.Basis.MitAussergerichtlichenKosten)
            {
                plainTextBuilder.AppendLine();
                plainTextBuilder.AppendLine("Außergerichtliche Vertretung");
                plainTextBuilder.AppendLine(kostensatzVM.AussergerichtlichVM.LbGeschaeftsgebuehr + ":     " + AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Geschaeftsgebuehr));
                plainTextBuilder.AppendLine(kostensatzVM.AussergerichtlichVM.LbEinigungsgebuehr + ":     " + AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Einigungsgebuehr));
                plainTextBuilder.AppendLine(kostensatzVM.AussergerichtlichVM.LbAuslagenpauschale + ":     " + AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Auslagen));
                plainTextBuilder.AppendLine(kostensatzVM.AussergerichtlichVM.LbUmsatzsteuer + ":     " + AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Umsatzsteuer));
                plainTextBuilder.AppendLine(kostensatzVM.AussergerichtlichVM.LbSumme + ":     " + AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Summe));
            }

            if (kostensatzVM.BasisVM.Basis.MitGerichtlicherVertretung)
            {
                // Instances are collected in the fixed order first, second, third, and gaps are
                // allowed; with only the first and third flagged, exactly those two sections are
                // written, in that order.
                var visibileInstances = new List<InstanzViewModel>();

                if (kostensatzVM.BasisVM.Basis.MitErsterInstanz)
                {
                    visibileInstances.Add(kostensatzVM.ErsteInstanzVM);
                }

                if (kostensatzVM.BasisVM.Basis.MitZweiterInstanz)
                {
                    visibileInstances.Add(kostensatzVM.ZweiteInstanzVM);
                }

                if (kostensatzVM.BasisVM.Basis.MitDritterInstanz)
                {
                    visibileInstances.Add(kostensatzVM.DritteInstanzVM);
                }

                // The heading is written only when at least one instance is enabled, so court
                // representation with no instances adds no heading and no blank line.
                if (visibileInstances.Any())
                {
                    plainTextBuilder.AppendLine();
                    plainTextBuilder.AppendLine("Gerichtliche Vertretung");
                }

                foreach (var instance in visibileInstances)
                {
                    AddInstanzToPlainText(plainTextBuilder, instance);
                }
            }

            return plainTextBuilder.ToString();
        }

        private static void AddInstanzToPlainText(StringBuilder builder, InstanzViewModel instanzVM)
        {
            // A null header label produces an empty line.
            builder.AppendLine(instanzVM.LbInstanzHeader ?? "");

            builder.AppendLine(instanzVM.LbStreitwert + ":     " + AsEuro(instanzVM.Instanz.Streitwert));
            builder.AppendLine(instanzVM.LbVergleichsmehrwertbetrag + ":     " + AsEuro(instanzVM.Instanz.Vergleichsmehrwertbetrag));
            builder.AppendLine(instanzVM.LbVertretungHeader ?? "");

            // The same helper formats the own representation and then the opposing side, each
            // under its own header line.
            AddAnwaltskostenToPlainText(builder, instanzVM.VertretungVM);

            builder.AppendLine(instanzVM.LbGegnerHeader ?? "");

            AddAnwaltskostenToPlainText(builder, instanzVM.GegnerVM);

            builder.AppendLine(instanzVM.LbGerichtskosten + ":     " + AsEuro(instanzVM.Instanz.Gerichtskosten));
            builder.AppendLine(instanzVM.LbSummeInstanz + ":     " + AsEuro(instanzVM.Instanz.Summe));
            builder.AppendLine(instanzVM.LbWeitereKosten + ":     " + AsEuro(instanzVM.Instanz.WeitereKosten));
            builder.AppendLine(instanzVM.LbKummulierteSumme + ":     " + AsEuro(instanzVM.Instanz.KumulierteSumme));
        }

        private static void AddAnwaltskostenToPlainText(StringBuilder builder, AnwaltskostenViewModel anwaltskostenVM)
        {
            builder.AppendLine(anwaltskostenVM.LbVerfahrensgebuehrLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.Verfahrensgebuehr));

            // ShowEinigung gates two separate groups. The differential procedural fee is written
            // here, before the appointment fee, and the settlement fee pair follows after it, so
            // the lines are not grouped by flag.
            if (anwaltskostenVM.ShowEinigung)
            {
                builder.AppendLine(anwaltskostenVM.LbDifferenzVerfahrensgebuehrLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.DifferenzVerfahrensgebuehr));
            }

            // The creditable fee line appears only when the view model asks for it.
            if (anwaltskostenVM.ShowAnrechenbareGebuehr)
            {
                builder.AppendLine(anwaltskostenVM.LbAnrechenbareGebuehrLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.AnrechenbareGebuehr));
            }

            builder.AppendLine(anwaltskostenVM.LbTerminsgebuehrLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.Terminsgebuehr));

            if (anwaltskostenVM.ShowEinigung)
            {
                builder.AppendLine(anwaltskostenVM.LbEinigungsgebuehrLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.Einigungsgebuehr));
                builder.AppendLine(anwaltskostenVM.LbDifferenzEinigungsgebuehrLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.DifferenzEinigungsgebuehr));
            }

            builder.AppendLine(anwaltskostenVM.LbAuslagenLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.Auslagen));
            builder.AppendLine(anwaltskostenVM.LbSonstigeKostenLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.SonstigeKosten));
            builder.AppendLine(anwaltskostenVM.LbUmsatzsteuerLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.Umsatzsteuer));
            builder.AppendLine(anwaltskostenVM.LbSummeLong + ":     " + AsEuro(anwaltskostenVM.Anwaltskosten.Summe));
        }

        /// <summary>
        /// "#,0.00" adds group separators and exactly two decimals using the current culture's
        /// symbols. For example, 1234.5 becomes "1.234,50 €" under German culture and "1,234.50 €"
        /// under invariant culture, with a non-breaking space before the euro sign in both.
        /// </summary>
        private static string AsEuro(decimal value)
        {
            return $"{value:#,0.00}{_nonBreakingWS}€";
        }
    }
}
