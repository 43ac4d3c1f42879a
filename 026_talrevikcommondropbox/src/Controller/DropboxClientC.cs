/*
 * Asks a running Dropbox client for the sync status of a path over a named pipe tied to the
 * caller's terminal-services session. GetStatus packs a fixed-layout request, a header plus a
 * 524-character path, into bytes through RawSerialize and sends it with CallNamedPipe. It then
 * reads one status byte from the reply and maps it onto TDropboxStatus. The session id from
 * GetTSSessionId picks the pipe name, and a session of 0 returns PipeError without touching the
 * pipe. Callers reach the single instance through Instance, and StatusToString turns a status into
 * display text.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

namespace talrevik.common.dropbox.Controller
{
  public delegate bool TProcessIdToSessionId(uint dwProcessIdUInt32, uint pSessionId);

  class DropboxClientC
  {
    // This struct must be bitwise compatible with DropboxPipeRpc.h
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    private struct TDropboxPipeRequestStruct
    {
      public uint RequestInfo;
      public uint ProcessId;
      public uint ThreadId;
      public uint RequestType;
    }

    // This struct must be bitwise compatible with DropboxPipeRpc.h

    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    private struct TDropboxPipeRequestMessage
    {
      public TDropboxPipeRequestStruct RequestStruct;
      [MarshalAs(UnmanagedType.ByValArray, SizeConst = 524)]
      public char[] Path;
    }

    public enum TDropboxStatus
    {
      PipeError,
      NotRunning,
      NotInDropbox,
      UpToDate,
      SyncInProgress,
      SyncProblem
    };

    /// <summary>
    /// Indexes the array by the enum's numeric value, so the strings must stay in the same order as
    /// the TDropboxStatus members; a new member needs a new string at the matching position.
    /// </summary>
    public string StatusToString(TDropboxStatus dropboxStatus)
    {
      string[] str =
      {
        "Pipe Error", "Dropbox not running", "Not in Dropbox",
        "Up to Date", "Sync in Progress", "Sync Problem"
      };

      return str[(int)dropboxStatus];
    }



    [DllImport("kernel32.dll")]
    public static extern bool CallNamedPipe(
      string lpNamedPipeName, // pipe name
      byte[] lpInBuffer, // write buffer
      uint nInBufferSize, // size of write buffer
      [Out] byte[] lpOutBuffer, // read buffer
      uint nOutBufferSize, // size of read buffer
      out uint lpBytesRead, // number of bytes read
      uint nTimeOut); // wait time, in milliseconds

    private static DropboxClientC _dropboxClientC;

    /// <summary>
    /// Creates the single instance lazily on first access; the private constructor leaves this as
    /// the only way to obtain one.
    /// </summary>
    public static DropboxClientC Instance
    {
      get
      {
        if (_dropboxClientC == null)
        {
          _dropboxClientC = new DropboxClientC();
        }

        return _dropboxClientC;
      }
    }

    [DllImport("kernel32.dll")]
    private static extern uint GetCurrentProcessId();

    [DllImport("Kernel32.dll", EntryPoint = "RtlZeroMemory", SetLastError = false)]
    public static extern void ZeroMemory(IntPtr dest,
      int size);

    [DllImport("kernel32.dll", ExactSpelling = true, CharSet = CharSet.Unicode, SetLastError = true)]
    public static extern bool ProcessIdToSessionId(
      [In] int pid, out int tSSession);


    [DllImport("kernel32.dll")]
    static extern bool ProcessIdToSessionId(uint dwProcessId, out uint pSessionId);

    private DropboxClientC()
    {
    }

    /// <summary>
    /// Copies a marshalable struct into a temporary unmanaged block, then into a managed array of
    /// exactly Marshal.SizeOf bytes, freeing the block before returning; the result is the byte
    /// image sent over the pipe.
    /// </summary>
    private byte[] RawSerialize(object anything)
    {
      var rawsize = Marshal.SizeOf(anything);
      var buffer = Marshal.AllocHGlobal(rawsize);
      Marshal.StructureToPtr(anything, buffer, false);
      var rawdatas = new byte[rawsize];
      Marshal.Copy(buffer, rawdatas, 0, rawsize);
      Marshal.FreeHGlobal(buffer);
      return rawdatas;
    }

    /// <summary>
    /// Reverses RawSerialize, returning null rather than reading past the array when it holds fewer
    /// bytes than the target type's marshaled size.
    /// </summary>
    private object RawDeserialize(byte[] rawdatas, Type anytype)
    {
      var rawsize = Marshal.SizeOf(anytype);
      if (rawsize > rawdatas.Length)
        return null;
      var buffer = Marshal.AllocHGlobal(rawsize);
      Marshal.Copy(rawdatas, 0, buffer, rawsize);
      var retobj = Marshal.PtrToStructure(buffer, anytype);
      Marshal.FreeHGlobal(buffer);
      return retobj;
    }

    private uint GetProcessId()
    {
      return GetCurrentProcessId();
    }

    /// <summary>
    /// The Win32 call's result is not checked, so a failed lookup leaves the session at 0, which
    /// GetStatus reports as PipeError.
    /// </summary>
    private uint GetTSSessionId()
    {
      uint sessionId = 0;
      ProcessIdToSessionId(GetProcessId(), out sessionId);
      return sessionId;
    }

    public TDropboxStatus GetStatus(string fileName)
    {
      TDropboxPipeRequestMessage request;
      string pipeName;
      byte[] pipeReply;
      string sstatus = String.Empty;
      uint actualBytesRead;
      var value = TDropboxStatus.PipeError;

      var sessionId = (int)GetTSSessionId();
      if (sessionId != 0)
      {

        // The session id is appended in decimal, so session 2 gives the pipe
        // \\.\pipe\DropboxPipe_2.
        pipeName = "\\\\.\\pipe\\DropboxPipe_" + sessionId.ToString();
        request.RequestStruct.RequestInfo = 0x03048302;
        request.RequestStruct.ProcessId = GetProcessId();
        request.RequestStruct.ThreadId = (uint)Thread.CurrentThread.ManagedThreadId;
        request.RequestStruct.RequestType = 1;

        // The path buffer is zero-filled first so unused slots hold '\0', then at most 524
        // characters of fileName are copied in; a longer name is cut at 524.
        request.Path = new char[524];
        for (int index = 0; index < request.Path.Length; index++)
        {
          request.Path[index] = '\0';
        }

        int len;
        len = fileName.Length;

        if (len > 524) len = 524;

        for (int i = 0; i < len; i++)
        {
          request.Path[i] = fileName[i];
        }

        pipeReply = new byte[16382];

        bool success = CallNamedPipe(
          pipeName,
          RawSerialize(request),
          (uint)Marshal.SizeOf(request),
          pipeReply,
          (uint)16382,
          out actualBytesRead,
          (uint)0);



        if (success)
        {
          // Only the bytes actually read are considered; an empty reply counts as PipeError.
          var pipeReply1 = pipeReply.Take((int)actualBytesRead).ToArray();
          if (pipeReply1.Length == 0)
          {
            return TDropboxStatus.PipeError;
          }

          // Byte 3 of the reply carries the status: a byte of 3 becomes the string "3", then the
          // number 3, then UpToDate.
          sstatus += pipeReply1[3].ToString();

          var status = 0;
          try
          {
            status = Convert.ToInt32(sstatus);
          }
          catch
          {
            return TDropboxStatus.PipeError;
          }
          value = (TDropboxStatus)status;

          return value;
        }
        else
        {
          // A failed pipe call surfaces as an exception wrapping the last Win32 error instead of
          // being returned as PipeError.
          Exception inner = new Win32Exception(Marshal.GetLastWin32Error());
          throw new Exception("Description", inner);
        }
      }
      else
      {
        return TDropboxStatus.PipeError;
      }
    }
  }
}
