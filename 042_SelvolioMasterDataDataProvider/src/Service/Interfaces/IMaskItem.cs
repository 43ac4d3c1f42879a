/*
 * An item that pairs a set of text contents with a display color.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Selvolio.MasterData.DataProvider.Service.Interfaces
{
    public interface IMaskItem
    {
        IEnumerable<string> Contents { get; set; }

        Color Color { get; set; }
    }
}
