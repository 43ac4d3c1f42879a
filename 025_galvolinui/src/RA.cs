using System;
using galvolin.common.contracts;
using galvolin.common.ramain;

namespace galvolin.ui
{
	/// <summary>
	/// The paths, user and settings of the running suite, as the controls read them, taken from
	/// the runtime (RARuntime) and its current user.
	/// </summary>
	public static class RA
	{
		public static string DatPath
		{
			get { return RARuntime.Instance.RAPlatz.sDatPath; }
		}

		public static string PoolPath
		{
			get { return RARuntime.Instance.RAPlatz.sPoolPath; }
		}

		public static string ExePath
		{
			get { return RARuntime.Instance.RAPlatz.sExePath; }
		}

		/// <summary>The local install drive that holds ra\winexe.</summary>
		public static string ExeRaPath
		{
			get { return modVariablen.gsLocalInstallDrive; }
		}

		public static string HelpPath
		{
			get { return RARuntime.Instance.RAPlatz.sHelpPath; }
		}

		public static int UserNumber
		{
			get { return RAclsBenutzer.Instance.lNummer; }
		}

		public static string EuroZeichen
		{
			get { return RAclsBenutzer.Instance.sEuroZeichen; }
		}

		public static bool GetProfileBoolean(string section, string entry, bool defaultValue, string iniFile)
		{
			return RARuntime.Instance.RAGetProfileBoolean(section, entry, defaultValue, iniFile);
		}

		/// <summary>
		/// Whether the current user may change shared settings such as pick lists: the main user,
		/// an administrator or a user with the right to change settings.
		/// </summary>
		public static bool ActiveUserMayDoThat()
		{
			return RARuntime.Instance.RAbUserIsAdmin || RAclsBenutzer.Instance.IsHauptbenutzer
				|| (RAclsBenutzer.Instance.lRechte & (int)Rechtvariable.FLAG_USER_SET) != 0;
		}
	}
}
