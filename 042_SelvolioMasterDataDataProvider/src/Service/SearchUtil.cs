using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Selvolio.MasterData.DataProvider.Model;
using Selvolio.MasterData.DataProvider.Service;
using Selvolio.MasterData.DataProvider.ServiceInternal;

namespace galvolin.common
{
    /// <summary>
    /// The search that the case-file sources share: runs the searcher and adds its hits to the
    /// result list on the context of the list's owner.
    /// </summary>
    internal static class SearchUtil
    {
        /// <summary>
        /// False when the search was cancelled before its hits were added.
        /// </summary>
        public static bool SearchIntern(string searchText, CancellationTokenSource cancellationToken, SynchronizationContext uiContext,
            RangeObservableCollection<CaseFileM> resultlist, ICaseFileSearcher searcher, bool includeArchived, string poolName)
        {
            searcher.IncludeArchived = includeArchived;
            List<CaseFileM> hits = searcher.Search(searchText, poolName ?? string.Empty).ToList();
            if (cancellationToken != null && cancellationToken.IsCancellationRequested)
            {
                return false;
            }
            uiContext.Send(_ => resultlist.AddRange(hits), null);
            return true;
        }
    }

    /// <summary>
    /// Gives a thread that has no synchronization context a plain one.
    /// </summary>
    public static class SyncUtil
    {
        public static void CreateNewAndSetSyncContext()
        {
            SynchronizationContext.SetSynchronizationContext(new SynchronizationContext());
        }
    }
}

namespace galvolin.common.globalDefinitions
{
}

namespace galvolin.common.routine
{
}
