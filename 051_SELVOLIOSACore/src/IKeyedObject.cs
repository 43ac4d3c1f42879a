namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// An object identified by a key (KeyedObjectBase, KeyedObjectCollectionBase).
    /// </summary>
    public interface IKeyedObject<T>
    {
        T Key { get; set; }
    }
}
