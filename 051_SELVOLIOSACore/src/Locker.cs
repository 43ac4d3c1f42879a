using System;
using System.Collections.Generic;
using System.IO;

namespace SELVOLIO.SA.Core
{
	/// <summary>
	/// Contains static members for the machine wide file locking functionality.
	/// </summary>
	public static class Locker
	{
		/// <summary>
		/// Keys are lower-cased paths, so letter case is ignored. Other spellings of the same file,
		/// such as relative and absolute paths, are still different keys.
		/// </summary>
		private static Dictionary<string,Stream> _lockedFiles = null; //Key=File, Value=FileStream
		/// <summary>
		/// Initializes a new instance of the Locker class. (private static)
		/// </summary>
		static Locker()
		{
			_lockedFiles = new Dictionary<string,Stream>();
		}

		/// <summary>
		/// Gets whether a file is locked or not.
		/// </summary>
		/// <param name="file"></param>
		/// <returns></returns>
		public static bool IsLocked(string file)
		{
			bool b = false;
			try
			{
				if (File.Exists(file))
				{
					// A file held through Lock is open with read sharing only, so this write open
					// fails and the file counts as locked. A missing file counts as unlocked. Any
					// other exception, such as denied access, counts as locked.
					using(File.Open(file,FileMode.Open,FileAccess.Write,FileShare.ReadWrite)) 
					{
					}
				}
			}
			catch
			{
				b = true;
			}
			return b;
		}

		/// <summary>
		/// Gets whether the file is locked by this instance.
		/// </summary>
		/// <param name="file"></param>
		/// <returns></returns>
		public static bool IsLockedByThisInstance(string file)
		{
			string p=file.ToLower();
			return _lockedFiles.ContainsKey(p);
		}

		/// <summary>
		/// Creates/locks a file and writes a content.
		/// If the file cannot be created, it is not locked.
		/// </summary>
		/// <param name="file"></param>
		/// <param name="content"></param>
		/// <returns></returns>
		public static bool Lock(string file, string content)
		{
			Stream fileStream = null;
			string p=file.ToLower();			
			try
			{
				// CreateText creates or truncates the file. The stream stays open in the map, and
				// that open handle is the lock.
				StreamWriter sw = File.CreateText(file);
				if (sw != null)
				{
					sw.Write(content);
					sw.Flush();
					fileStream = sw.BaseStream;
				}
			}
			catch
			{
				return false;
			}
			_lockedFiles.Add(p, fileStream);
			return true;
		}

		/// <summary>
		/// Tries to read the content of a locked file.
		/// </summary>
		/// <param name="file"></param>
		/// <returns></returns>
		public static string TryReadLockedFileContent(string file)
		{
			string s="";
			try
			{
				// ReadWrite sharing is needed because the lock holder keeps write access open. Any
				// failure gives "".
				using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				{
					using (StreamReader reader = new StreamReader(fs))
					{
						s=reader.ReadToEnd();
					}
				}
			}
			catch
			{
			}
			return s;
		}

		/// <summary>
		/// Closes the file stream, deletes the file if it was created in this instance.
		/// </summary>
		/// <param name="file">path of the file</param>
		/// <returns>true = success</returns>
		public static bool Unlock(string file)
		{
			string p=file.ToLower();
			//Eintrag suchen
			if (!_lockedFiles.ContainsKey(p)) return false;
			//eine Lock Datei mit diesem Namen wurde in dieser lib erzeugt
			//also auch wieder gelöscht werden
			try
			{
				// The stream is closed before File.Delete because the open handle blocks deletion.
				// The entry is removed before the delete, so a failed delete returns false with
				// the entry gone.
				_lockedFiles[p].Close();
				_lockedFiles[p].Dispose();
				_lockedFiles.Remove(p);
				File.Delete(file);
			}
			catch
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Unlocks a file if it is locked by this instance before.
		/// </summary>
		/// <param name="file"></param>
		/// <returns></returns>
		public static bool UnlockIfIsLockedByThisInstance(string file)
		{
			// A file not locked by this process is left untouched and false is returned.
			return IsLockedByThisInstance(file) ? Unlock(file) : false;
		}
	}
}
