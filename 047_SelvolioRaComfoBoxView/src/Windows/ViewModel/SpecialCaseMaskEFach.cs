/*
 * Supplies the next free number for the E-fach selection list. The base class builds the content,
 * while this mask picks a number that is neither a folder under the data path's "e-fach" directory
 * nor an existing key. The constructor sets help keyword 7000 and a help file address.
 */
using Selvolio.RaComfoBox.DataProvider.Model;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    class SpecialCaseMaskEFach : SpecialCaseMaskBase
    {
        public SpecialCaseMaskEFach(int maskId) : base(maskId)
        {
            this.HelpKeyword = "7000";
            this.Helpfile = "https://help.example/wiki2/index.php/Auswahlliste_bearbeiten:_E-Eingangsf%C3%A4cher";
        }

        public override DataTable CreateContent(RaComfoBoxDefinition def, out int index)
        {
            return base.CreateContent(def, out index);
        }

        public override string GetNextValue(IEnumerable<string> keys, RaComfoBoxDefinition currentDefinition)
        {
            List<int> range = Enumerable.Range(0, currentDefinition.MaxRows).ToList();
            var path = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "e-fach");
            // With MaxRows 5, format "00", folders 00 and 01 present and key "02" taken, the first
            // free value is 3, which is returned as "03".
            var n = range.FirstOrDefault(i => !Directory.Exists(Path.Combine(path, i.ToString(currentDefinition.NumberFormat))) && !keys.Contains(i.ToString(currentDefinition.NumberFormat)));

            // FirstOrDefault gives 0 when nothing is free, and 0 maps to an empty string.
            return n == 0 ? string.Empty : n.ToString(currentDefinition.NumberFormat);
        }
    }
}
