/*
 * Holds the class ID "SendToTarget" and the tag name "CMD" for the send-to-target service.
 */
namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
  public class ISendToTargetServiceDef {
    public const string ClassID = "SendToTarget";
    public const string CmdTag = "CMD";
  } // ISendToTargetServiceDef
}
