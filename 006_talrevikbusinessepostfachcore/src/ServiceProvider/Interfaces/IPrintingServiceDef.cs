/*
 * Holds the class ID string "PrintingService" for the printing service.
 */
namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
  public class IPrintingServiceDef {
    public const string ClassID = "PrintingService";
  } // IPrintingServiceDef
}
