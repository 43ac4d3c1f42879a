using galvolin.common.ramain;

namespace galvolin.ui
{
	/// <summary>
	/// One INI file, read and written through the runtime's profile functions.
	/// </summary>
	public class IniFile
	{
		private readonly string _path;

		public IniFile(string path)
		{
			_path = path;
		}

		public string Read(string section, string key, string defaultValue)
		{
			return RARuntime.Instance.RAGetProfile(section, key, defaultValue, _path);
		}

		public void Write(string section, string key, string value)
		{
			RARuntime.Instance.RAPutProfile(section, key, value, _path);
		}
	}
}
