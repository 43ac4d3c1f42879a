/*
 * Holds two case-file searchers. StammdatenCaseFileSearcher gets a routines object from its
 * factory for each search and may point it at a named pool. It reads the name index into a
 * colNamSuche and maps each hit to a CaseFileM. GroupedSortByShortNameDecorator wraps any
 * searcher, passes IncludeArchived through to it and sorts its hits by short description. OrderBy
 * is a stable sort, so hits with equal descriptions keep the inner order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Selvolio.MasterData.DataProvider.Model;
using galvolin.stm;

namespace Selvolio.MasterData.DataProvider.ServiceInternal
{
    /// <summary>
    /// Searches the case-file name index of the master data (clsAktenroutinen.AktenDLL_LeseNamDateien);
    /// each search gets routines of its own from the factory.
    /// </summary>
    internal class StammdatenCaseFileSearcher : ICaseFileSearcher
    {
        /// <summary>
        /// Called once per Search, so each search works on the routines object the factory returns
        /// for that call.
        /// </summary>
        private readonly Func<clsAktenroutinen> _routinesFactory;

        public bool IncludeArchived { get; set; }

        /// <summary>
        /// Only the starting value; SearchUtil.SearchIntern assigns IncludeArchived again before
        /// every search.
        /// </summary>
        public StammdatenCaseFileSearcher(Func<clsAktenroutinen> routinesFactory, bool includeArchived)
        {
            _routinesFactory = routinesFactory;
            IncludeArchived = includeArchived;
        }

        public IEnumerable<CaseFileM> Search(string searchText, string poolName = "")
        {
            var routines = _routinesFactory();
            // A null or empty pool name leaves the routines on their own pool; SearchUtil passes
            // an empty string instead of null.
            if (!string.IsNullOrEmpty(poolName))
            {
                routines.sAlternativerPool = poolName;
            }
            var found = new colNamSuche();
            // A local copy is passed because the call takes the flag by ref; whatever it writes
            // back does not reach the property.
            var includeArchived = IncludeArchived;
            routines.AktenDLL_LeseNamDateien(searchText, ref found, ref includeArchived);
            // Number is trimmed, null texts become empty and a Referat of 0 gives an empty section
            // (a Referat of 3 gives "3"). Sign and Note keep their empty defaults. ToList builds
            // the list before the method returns.
            return found.Select(f => new CaseFileM
            {
                Number = (f.sAktenNr ?? string.Empty).Trim(),
                ShortDescription = f.sAktenkurzbezeichnung ?? string.Empty,
                Description = f.sAktenlangbezeichnung ?? string.Empty,
                CaseOwner = f.sAktensachbearbeiter ?? string.Empty,
                Section = f.lReferat == 0 ? string.Empty : f.lReferat.ToString(),
                IsAbgelegt = f.bAbgelegt
            }).ToList();
        }
    }

    /// <summary>
    /// Orders the hits of another searcher by short description; hits of one short description
    /// keep the order the inner searcher gave them.
    /// </summary>
    internal class GroupedSortByShortNameDecorator : ICaseFileSearcher
    {
        private readonly ICaseFileSearcher _inner;

        public GroupedSortByShortNameDecorator(ICaseFileSearcher inner)
        {
            _inner = inner;
        }

        public bool IncludeArchived
        {
            // Reads and writes go to the wrapped searcher, which is the one that searches.
            get { return _inner.IncludeArchived; }
            set { _inner.IncludeArchived = value; }
        }

        public IEnumerable<CaseFileM> Search(string searchText, string poolName = "")
        {
            // The comparison ignores case under the current culture, so "abc" and "ABC" sort as
            // equal and keep the order the inner searcher gave them.
            return _inner.Search(searchText, poolName).OrderBy(c => c.ShortDescription, StringComparer.CurrentCultureIgnoreCase).ToList();
        }
    }
}
