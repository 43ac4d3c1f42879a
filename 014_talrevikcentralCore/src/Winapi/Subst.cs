namespace  talrevik.central.Core.Winapi
{
  using System;
  using System.Collections.Generic;
  using System.ComponentModel;
  using System.Runtime.InteropServices;
  using System.Text;
  using System.IO;

  /// <summary>
  /// Administration of substitue drives (correspond to the SUBST command in MS-DOS)
  /// </summary>
  [Obsolete("moved to Selvolio.Central.dll")]
  public static class Subst
  {

    #region WinAPI

    /// <summary>API call to map or unmap a local device name to a device.</summary>
    /// <param name="flags">controlled mapping è</param>
    /// <param name="devname">specifies a MS-DOS device name string that the API will define,
    /// redefine, or delete</param>
    /// <param name="path">If the DDD_RAW_TARGET_PATH flag is not specified, this parameter
    /// specifies a path string that will be used to create the MS-DOS device. This string must
    /// be a path to an existing directory. Obviously null is permited to the call to 
    /// DefineDosDevice().API determines whether the string is an NT-style path or a non-NT-style
    /// path by looking for a prepended \??\ or \\?\.</param>
    [DllImport("kernel32", CharSet = CharSet.Auto, SetLastError = true)]
    private static extern bool DefineDosDevice(int flags, string devname, string path);

    /// <summary>Retrieve the current mapping for a particular MS-DOS device name. The function can
    /// also obtain a list of all existing MS-DOS device names.</summary>
    [DllImport("kernel32", CharSet = CharSet.Auto, SetLastError = true)]
    private static extern int QueryDosDevice(string devname, StringBuilder buffer, int bufSize);

    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern int QueryDosDevice(string lpDeviceName, IntPtr lpTargetPath, int ucchMax);

    /// <summary>
    /// Win32 ERROR_INSUFFICIENT_BUFFER.
    /// </summary>
    private static int ERROR_INSUFFICIENT_BUFFER = 122;

    #endregion

    /// <summary>Map a drive letter to a local path</summary>
    public static void MapDrive(char letter, string path)
    {
      if (!DefineDosDevice(0, devName(letter), path))
        throw new Win32Exception();
    }

    /// <summary>Unmap a drive letter</summary>
    public static void UnmapDrive(char letter)
    {
      if (!DefineDosDevice(2 /*DDD_REMOVE_DEFINITION*/, devName(letter), null))
        throw new Win32Exception();
    }

    /// <summary>Query the mapped path of a drive, returns "" when not mapped</summary>
    /// <exception cref="PlatformNotSupportedException">Raised when current OS is Win 95 or Win 98</exception>
    public static string GetDriveMapping(char letter)
    {
      // Valid drive letter?
      if (letter == ' ')
        return "";

      StringBuilder sb = new StringBuilder(521);
      if (QueryDosDevice(devName(letter), sb, sb.Capacity) == 0)
      {
        // Return empty string if drive is not mapped
        if (Marshal.GetLastWin32Error() == 2 /*ERROR_FILE_NOT_FOUND*/)
          return "";
        // Unknown error
        else
          throw new Win32Exception();
      }

      // Answer the substitution path (trim the \??\ prefix, if any)
      string mapping = sb.ToString();
      return mapping.StartsWith(@"\??\") ? mapping.Substring(4) : mapping;
    }

    /// <summary>Queries all defined drive substitutions</summary>
    /// <exception cref="PlatformNotSupportedException">Raised when current OS is Win 95 or Win 98</exception>
    public static string[] QueryDosDevice()
    {
      int returnLength = 0;
      // Initial buffer size = 100 chars
      int bufferSize = 100;
      IntPtr memory;
      string[] resultArray = null;
      // Grows the buffer tenfold, 100, 1000, 10000 bytes, until the query fits; the buffer is
      // freed after each try.
      while (returnLength == 0)
      {
        memory = Marshal.AllocHGlobal(bufferSize);
        if (memory != IntPtr.Zero)
        {
          try
          {
            // Try query for substitions
            returnLength = QueryDosDevice(null, memory, bufferSize);
            // Retrieve strings from query
            if (returnLength != 0)
            {
              // The list is NUL-separated and ends in two NULs, so the array ends with empty
              // entries.
              resultArray = Marshal.PtrToStringAnsi(memory, returnLength).Split('\0');
              break;
            }
            else if (Marshal.GetLastWin32Error() == ERROR_INSUFFICIENT_BUFFER)
            {
              // Buffer too small - enlarge by factor 10 and try again
              bufferSize *= 10;
            }
            else
            {
              // Unknown error
              Marshal.ThrowExceptionForHR(Marshal.GetHRForLastWin32Error());
            }
          }
          finally
          {
            Marshal.FreeHGlobal(memory);
          }
        }
        else
        {
          throw new OutOfMemoryException();
        }
      }

      return resultArray;
    }

   /// <exception cref="PlatformNotSupportedException">Raised when current OS is Win 95 or Win 98</exception>
    public static string GetRealPath(string path)
    {
      string realpath;
      var sbDevPath = new StringBuilder(250);
      // The root without backslash, e.g. "S:", is queried; only targets containing "\??\" count as
      // substitutions.
      QueryDosDevice(Path.GetPathRoot(path).Replace(@"\", ""), sbDevPath, 250);
      if (sbDevPath.ToString().Contains(@"\??\"))
        realpath = System.IO.Path.Combine(sbDevPath.ToString().Remove(0, 4),
                                      path.Replace(Path.GetPathRoot(path), ""));
      else
        realpath = path;

      return realpath;
    }

    private static string devName(char letter)
    {
      return new string(char.ToUpper(letter), 1) + ":";
    }

  }
}
