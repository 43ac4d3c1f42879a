// Stand-in for DropNet's models (DropNet.Models): the members 026 reads.
namespace DropNet.Models
{
  public class UserLogin
  {
    public string Token { get; set; }
    public string Secret { get; set; }
  }

  public class MetaData
  {
    public string Hash { get; set; }
    public string Path { get; set; }
  }

  public class AccountInfo
  {
    public Quota quota_info { get; set; }
  }

  public class Quota
  {
    public long quota { get; set; }
    public long normal { get; set; }
    public long shared { get; set; }
  }
}
