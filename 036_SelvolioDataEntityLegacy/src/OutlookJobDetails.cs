/*
 * Adds folder and store strings to one job, sharing its JobKey and pointing back through the Jobs
 * reference.
 */
namespace Selvolio.Data.Entity.Legacy;


public class OutlookJobDetails
{
    public int JobKey { get; set; }
    public string OutlookFolderEntryId { get; set; }
    public string OutlookStoreId { get; set; }
    public string FolderName { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual Jobs Jobs { get; set; }
}
