/*
 * Builds a new list of display strings for the DKS route values on each call.
 */
using galvolin.bu.dms;
using galvolin.bu.dms.Data;
using System.Collections.ObjectModel;

namespace Selvolio.EAkte.Shared.Views.Model
{
    public class DksWegObj
    {
        public static ObservableCollection<string> DksWegList()
        {
            var theWegCollection = new CDKSWeg();
            var theSortedWayCollection = new ObservableCollection<string>();

            // Walks positions 0 to TheValueCount - 1 in the order CDKSWeg gives them and skips
            // null entries. Each string is display value, three spaces, description, so "P" and
            // "Post" give "P   Post"; nothing is sorted here.
            for (int i = 0; i <= theWegCollection.TheValueCount - 1; i++)
            {
                var theWay = theWegCollection.getValueAt(i);
                if (theWay != null)
                {
                    string value = theWay.TheDisplayValue + "   " + theWay.TheDescription;
                    theSortedWayCollection.Add(value);
                }
            }
            return theSortedWayCollection;
        }
    }
}
