using System.Collections;

namespace Selvolio.Common.Settings
{
    /// <summary>
    /// A setting that selects several of its items (<see cref="ManyOfMany{T}"/>), seen without its item type.
    /// </summary>
    public interface IManyOfMany : ISetting<IEnumerable>, IHasItems
    {
    }
}
