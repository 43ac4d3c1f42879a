namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    /// <summary>
    /// Holds the factory class ID for generic feature implementations.
    /// </summary>
    public class IEPFGenericFeatureImplDef
    {
        public const string ClassID = "EPFGenericFeatureImpl";

    }
}
