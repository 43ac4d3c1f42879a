namespace talrevik.central.net.Ftp
{
	/// <summary>
	/// Parameters of a ValidateIP event (ValidateIPHandler); no FTP server here raises it.
	/// </summary>
	public class ValidateIP_EventArgs
	{
	}
}
