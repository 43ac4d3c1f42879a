namespace Selvolio.Kostenrisiko.VM
{
    using Selvolio.Kostenrisiko.Data;
    using Selvolio.Kostenrisiko.VM.ViewModel;
    using System.Collections.Generic;

    /// <summary> Shared helpers of the exporters. </summary>
    internal static class Utils
    {
        private const char _nonBreakingWS = '\u00A0';

        /// <summary> Amount with thousands separators, two decimals and the euro sign (current culture). </summary>
        public static string AsEuro(decimal value)
        {
            return $"{value:#,0.00}{_nonBreakingWS}€";
        }

        /// <summary> The instances switched on in the basic data, by instance number (1 to 3), in that order. </summary>
        public static IDictionary<int, InstanzDaten> GetInstanzMap(KostensatzDaten kostensatz)
        {
            var result = new SortedDictionary<int, InstanzDaten>();
            if (kostensatz.Basis.MitErsterInstanz) { result.Add(1, kostensatz.ErsteInstanz); }
            if (kostensatz.Basis.MitZweiterInstanz) { result.Add(2, kostensatz.ZweiteInstanz); }
            if (kostensatz.Basis.MitDritterInstanz) { result.Add(3, kostensatz.DritteInstanz); }
            return result;
        }

        /// <summary> The view models of the instances switched on in the basic data, in instance order. </summary>
        public static IEnumerable<InstanzViewModel> GetInstanzdatenVMs(KostensatzViewModel kostensatzVM)
        {
            var result = new List<InstanzViewModel>();
            var basis = kostensatzVM.BasisVM.Basis;
            if (basis.MitErsterInstanz) { result.Add(kostensatzVM.ErsteInstanzVM); }
            if (basis.MitZweiterInstanz) { result.Add(kostensatzVM.ZweiteInstanzVM); }
            if (basis.MitDritterInstanz) { result.Add(kostensatzVM.DritteInstanzVM); }
            return result;
        }
    }
}
