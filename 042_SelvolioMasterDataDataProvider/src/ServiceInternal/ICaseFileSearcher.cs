/*
 * Searches case files by text, optionally within a named pool, with a switch for including
 * archived files.
 */
using Selvolio.MasterData.DataProvider.Model;
using System.Collections.Generic;

namespace Selvolio.MasterData.DataProvider.ServiceInternal
{
    internal interface ICaseFileSearcher
    {
        IEnumerable<CaseFileM> Search(string searchText, string poolName = "");

        bool IncludeArchived { get; set; }
    }
}
