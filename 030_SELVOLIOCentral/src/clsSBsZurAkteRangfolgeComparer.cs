using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Eine clsSBsZurAkte-Instanz kann nach Rang/Reihenfolge sortiert werden
    /// (clsSBsZurAkte.SortByRang ruft Items.Sort auf, welches duch eine Instanz dieser Klasse
    /// die unterschiedlichen Rangfolgen der Items ermitteln kann.
    /// </summary>
    public class clsSBsZurAkteRangfolgeComparer : System.Collections.Generic.Comparer<galvolin.stm.clsSBsZurAkte>
    {
        #region Felder
        
        /// <summary>
        /// Ascending is the default when no flag is given; only the constructor sets this field.
        /// </summary>
        bool _sortDescending = false;

        #endregion
        #region Konstruktoren

        /// <summary>
        /// Erzeugt eine Instanz mit der angegebenen Sortierung
        /// </summary>
        /// <param name="sortDescending">true, falls Absteigend sortiert werden soll. Default: false (Aufsteigend sortiert wird)</param>
        public clsSBsZurAkteRangfolgeComparer(bool sortDescending)
            : base()
        {
            _sortDescending = sortDescending;
        }

        #endregion

        #region Methoden

        public override int Compare(galvolin.stm.clsSBsZurAkte x, galvolin.stm.clsSBsZurAkte y)
        {
            // Nulls sort before any item: two nulls are equal, a null x is less than y, and a null
            // y is less than x.
            if (x == null)
            {
                return (y == null) ? 0 : -1;
            }
            else if (y == null && x != null)
            {
                return 1;
            }
            // If reading or comparing lReihenfolge throws, the pair counts as equal (0) instead of
            // failing the sort.
            int ascResult = 0;
            try
            {
                ascResult = x.lReihenfolge.CompareTo(y.lReihenfolge);
            }
            catch { }
            // Descending order negates the ascending result, so equal ranks stay 0 either way.
            return _sortDescending ? ascResult * -1 : ascResult;
        }
        

        #endregion

    }
}
