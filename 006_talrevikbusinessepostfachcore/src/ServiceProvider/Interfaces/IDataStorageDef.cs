/*
 * Holds the class ID string "DataStorage" for the data storage service.
 */
namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
  public class IDataStorageDef {
    public const string ClassID = "DataStorage";
  } // IDataStorageDef
}
