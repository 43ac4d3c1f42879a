/*
 * Holds three 64-bit storage amounts: quota, normal and shared.
 */
namespace talrevik.common.dropbox
{
  public struct QuotaInfo
  {
    public long quota;
    public long normal;
    public long shared;
  }
}
