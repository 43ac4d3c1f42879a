/*
 * Merges newly found cloud boxes into an existing list, dropping each new box that matches an
 * entry already there by source path or by drive mapping.
 */
namespace ra.business.cloudbox.Logic;

using System.Collections.Generic;
using ra.business.cloudbox.Model;

internal class CloudBoxArrayHelper
{
    #region internal methods

    internal static void MergeBoxes(List<CloudBox> mergeIn, IEnumerable<CloudBox> newValues)
    {
        // Each accepted box is added at once, so a duplicate later in newValues is caught by the
        // same check.
        foreach (CloudBox box in newValues)
            if (!containsSimilarBox(mergeIn, box))
                mergeIn.Add(box);
    }

    #endregion

    #region private methods

    private static bool containsSimilarBox(List<CloudBox> mergeIn, CloudBox search)
    {
        foreach (CloudBox current in mergeIn)
        {
            if (current.SourcePath.Equals(search.SourcePath))
                return true;

            if (!string.IsNullOrEmpty(search.Mapping) && current.Mapping.Equals(search.Mapping))
                return true;
        }

        return false;
    }

    #endregion
}
