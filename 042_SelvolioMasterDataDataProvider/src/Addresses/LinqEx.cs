/*
 * Lazily parses strings to ints and drops any that fail int.TryParse; for example, ["7","x"," 8"]
 * yields 7 and 8.
 */
using System.Collections.Generic;

namespace Selvolio.MasterData.DataProvider.Addresses
{
    internal static class LinqEx
    {
        public static IEnumerable<int> SelectWhereIntTryParse(this IEnumerable<string> l)
        {
            foreach (var x in l)
            {
                if (int.TryParse(x, out int i))
                {
                    yield return i;
                }
            }
        }
    }
}
