/*
 * Registers a file extension with the Windows shell by writing the usual association keys through
 * RegistryHelper.ClassesRoot: the extension points to a name, which holds the display name, the
 * default icon and the open command. It then tells the shell the associations changed so that
 * Explorer picks them up.
 */
using System;


using System.Runtime.InteropServices;

using System.Management;
using System.ServiceProcess;
using SELVOLIO.SA.Core.Interface;
using SELVOLIO.SA.Core.Win32;

namespace SELVOLIO.SA.Core
{
	public class WindowsSystemHelper
	{
		//====================================================================================  
		// PUBLIC INTERFACE 
		//====================================================================================
		#region 'Windows Registry'
		public static bool RegisterExtension(string extension, string executable, string shortName, string displayName)
		{			
			string openCommand = executable + " \"%1\"";
			// ",0" selects the first icon resource in the executable.
			string defaultIcon = Util.ToShortPathName(executable) + ",0";
			
			//-- .txt
			extension = "." + extension.TrimStart(".".ToCharArray());
			shortName = shortName.Replace(" ", "_");
			
			RegistryHelper.ClassesRoot.Write(extension, "", shortName);
			RegistryHelper.ClassesRoot.Write(shortName, "", displayName);
			RegistryHelper.ClassesRoot.Write(shortName + @"\DefaultIcon", "", defaultIcon);
			RegistryHelper.ClassesRoot.Write(shortName + @"\shell\open\command", "", openCommand);

			ShellNotification.NotifyOfChange();

			return true;
		}
		#endregion
	}
}
