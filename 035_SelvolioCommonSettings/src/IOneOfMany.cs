namespace Selvolio.Common.Settings
{
    /// <summary>
    /// A setting that selects one of its items (<see cref="OneOfMany{T}"/>), seen without its item type.
    /// </summary>
    public interface IOneOfMany : ISetting, IHasItems
    {
    }
}
