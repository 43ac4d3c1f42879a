using System;
using System.Text;
using System.Runtime.InteropServices;
using System.IO.MemoryMappedFiles;
using System.IO;
using Newtonsoft.Json;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
	/// <summary>
	/// Contains a set of methods for the Inter Process Communication (IPC).
	/// </summary>
	public class IPC
	{
		/// <summary>
		/// Message identifier, for the Inter Process Communication (IPC), for the Send methode.
		/// </summary>
		public const int WM_COPYDATA = 0x4A;

		/// <summary>
		/// COPYDATASTRUCT structure is used to send data to IPC listeners.
		/// (CopyData structure)
		/// </summary>
		public struct COPYDATASTRUCT
		{
			/// <summary>
			/// data type
			/// </summary>
			public IntPtr dwData;
			
			/// <summary>
			/// length of data
			/// </summary>
			public int    cbData;

			/// <summary>
			/// data
			/// </summary>
			[MarshalAs(UnmanagedType.LPStr)]
			public string lpData;
		}

		/// <summary>
		/// Send a message.
		/// </summary>
		/// <param name="hWnd">handle: HWND_BROADCAST = all topwindows - top-level window, whose existence and window handle the application obtains through FindWindow</param>
		/// <param name="Msg">windows message: the message id, WM_COPYDATA, that can be processed by the recieving application</param>
		/// <param name="wParam">16 bit parameter: for IPC: 100</param>
		/// <param name="lParam">point to strcture: here COPYDATASTRUCT structure</param>
		/// <returns></returns>
		[DllImport("user32", CharSet = System.Runtime.InteropServices.CharSet.None, EntryPoint="SendMessage", ExactSpelling = false, CallingConvention = System.Runtime.InteropServices.CallingConvention.Winapi)]
		public static extern int SendMessage(int hWnd, int Msg, int wParam, ref COPYDATASTRUCT lParam);

		/// <summary>
		/// The PostMessage function places (posts) a message in the message queue associated 
		/// with the thread that created the specified window and then returns 
		/// without waiting for the thread to process the message. 
		/// </summary>
		/// <param name="hWnd">Handle: the window whose window procedure is to receive the message</param>
		/// <param name="Msg">windows message: the message id: The message that is to be posted.</param>
		/// <param name="wParam">16 bit parameter: for IPC: 100</param>
		/// <param name="lParam">point to strcture: here COPYDATASTRUCT structure</param>
		/// <returns></returns>
		[DllImport("user32", EntryPoint="PostMessage")]
		public static extern int PostMessage(int hWnd,int Msg,int wParam,ref COPYDATASTRUCT lParam);

		/// <summary>
		/// Finds a toplevel window with the specified title.
		/// </summary>
		/// <param name="topLevelWindowTitle"></param>
		/// <returns></returns>
		public static IntPtr FindTopLevelWindow(string topLevelWindowTitle)
		{
			return NativeMethods.FindTopLevelWindow(topLevelWindowTitle);
		}

		/// <summary>
		/// Sends a string message to the specified window.
		/// </summary>
		/// <param name="hWnd">Handle</param>
		/// <param name="wParam">16 bit parameter: for IPC: 100</param>
		/// <param name="msg">data</param>
		/// <returns></returns>
		public static bool SendWindowsStringMessage(int hWnd,int wParam, string msg)
		{
			bool b=false;
			// A handle of zero or less counts as no window: nothing is sent and false is returned.
			if (hWnd > 0)
			{
				// Encoding.Default is the ANSI code page, the same one used to marshal lpData as
				// LPStr, so len is the byte count the receiver gets.
				byte[] sarr = System.Text.Encoding.Default.GetBytes(msg);
				int len = sarr.Length;
				COPYDATASTRUCT cds;
				cds = new COPYDATASTRUCT();
				// dwData is always 100; ReceiveWindowsStringMessage doesn't look at it.
				cds.dwData = (IntPtr) 100;
				cds.lpData = msg;
				// The extra byte is for the terminating zero the LPStr marshaller appends. For
				// example, "abc" is 3 bytes, so cbData is 4.
				cds.cbData = len+1;
				// SendMessage blocks until the target window has handled the message. Only a
				// non-zero result counts as success.
				b=0!=SendMessage(hWnd,WM_COPYDATA,wParam,ref cds);
			}
			return b;
		}

		/// <summary>
		/// Receives a windows message that contains the data. (IPC)
		/// </summary>
		/// <param name="m"></param>
		/// <returns>the string or empty, if the message is not a Windows message.</returns>
		public static string ReceiveWindowsStringMessage(Message m)
		{
			// Both another message id and null data give "", so an empty message can't be told
			// apart from none.
			if (m.Msg==WM_COPYDATA)
			{
				COPYDATASTRUCT cd;
				cd = new COPYDATASTRUCT();
				// The data is valid only while the message is being handled, so it is copied into
				// a managed string here.
				cd = (COPYDATASTRUCT) m.GetLParam(typeof( COPYDATASTRUCT));
				return cd.lpData != null? cd.lpData : "";
			}
			return "";
		}

        /// <summary>
        /// Sends data to a named MemoryMappedFile.
        /// </summary>
        /// <typeparam name="T">type of the data to send</typeparam>
        /// <param name="dataName">name of the memory mappered file</param>
        /// <param name="data">data</param>
        /// <param name="extraTypes">types of the properties</param>
        /// <returns></returns>
        public static bool Send<T>(string dataName, T data, Type[] extraTypes) where T : class, new()
        {
            bool b = false;
            // The mapping is always 10,485,760 bytes (10 × 1024 × 1024). A larger payload makes
            // the write throw.
            long size = 10485760;//10MB
            BinaryWriter binWriter;
            string s = SerializerHelper.SerializeToString<T>(data, "", extraTypes);
            byte[] byts = Encoding.UTF8.GetBytes(s);

            // CreateNew throws if a mapping with this name already exists. A mapping without a
            // backing file exists only while a handle is open. Once this block ends, the receiver
            // can open it only if it already holds a handle.
            using (MemoryMappedFile mmf = MemoryMappedFile.CreateNew(dataName, size))
            {
                using (MemoryMappedViewStream mmfvs = mmf.CreateViewStream())
                {
                    binWriter = new BinaryWriter(mmfvs);
                    // Raw bytes are written with no length prefix, so the reader can't tell where
                    // the data ends.
                    binWriter.Write(byts);
                }
            }
            return b;
        }

        /// <summary>
        /// Receives a string message from a named MemoryMappedFile. (IPC)
        /// </summary>
        /// <typeparam name="T">type of the data object</typeparam>
        /// <param name="dataName">name of the memory mappered file</param>        
        /// <returns>data</returns>
        public static T Receive<T>(string dataName) where T : class, new()
        {
            T dataObject = default(T);
            BinaryReader binReader = null;
            string s = "";
            byte[] byts = null;

            // Any failure, including a name that doesn't exist, yields default(T), which is null
            // for the class constraint.
            try
            {
                using (MemoryMappedFile mmf = MemoryMappedFile.OpenExisting(dataName))
                {
                    using (MemoryMappedViewStream mmfvs = mmf.CreateViewStream())
                    {
                        binReader = new BinaryReader(mmfvs);
                        // This reads the whole view, which is at least as large as the sender's
                        // mapping, not just the bytes written.
                        byts = binReader.ReadBytes((int)mmfvs.Length);
                        s = Encoding.UTF8.GetString(byts);
                        dataObject = SerializerHelper.DeserializeFromString<T>(s, "", false);
                    }
                }
            }
            catch(Exception) 
            { 
            }

            return dataObject;
        }

		/// <summary>
		/// Sends a string to a named MemoryMappedFile.
		/// </summary>
		/// <param name="dataName">name of the memory mappered file</param>
		/// <param name="data">data</param>
		/// <returns></returns>
		public static bool Send(string dataName, string data)
		{
			bool b = false;
			long size = 10485760;//10MB
            BinaryWriter binWriter;
			byte[] byts = Encoding.UTF8.GetBytes(data);

			using (MemoryMappedFile mmf = MemoryMappedFile.CreateNew(dataName, size))
			{
				using (MemoryMappedViewStream mmfvs = mmf.CreateViewStream())
				{
                    binWriter = new BinaryWriter(mmfvs);
					binWriter.Write(byts);
				}
			}
			return b;
		}

		/// <summary>
		/// Receives a string message from a named MemoryMappedFile. (IPC)
		/// </summary>
		/// <param name="dataName">name of the memory mappered file</param>        
		/// <returns>data</returns>
		public static string Receive(string dataName)
		{
			string s = "";
			BinaryReader binReader = null;
			byte[] byts = null;

            // Any failure, including a name that doesn't exist, yields "".
            try
            {
                using (MemoryMappedFile mmf = MemoryMappedFile.OpenExisting(dataName))
                {
                    using (MemoryMappedViewStream mmfvs = mmf.CreateViewStream())
                    {
                        binReader = new BinaryReader(mmfvs);
                        byts = binReader.ReadBytes((int)mmfvs.Length);
                        s = Encoding.UTF8.GetString(byts);
                    }
                }
            }
            catch(Exception) 
            { 
            }

			return s;
		}
	}

	/// <summary>
	/// inter process communication
	/// </summary>
	public class IPCMessageListener : System.Windows.Forms.NativeWindow, IDisposable
	{
		/// <summary>
		/// Initializes a new instance of the class using the specified key
		/// </summary>
		/// <param name="key"></param>
		public IPCMessageListener(string key) 
		{
			// No parent is set, so this creates a hidden top-level window that FindMessageListener
			// locates by its caption.
			CreateParams p = new CreateParams();
			p.Caption = CreateCaption(key);
			CreateHandle(p);
		}

		/// <summary>
		/// Raised if a core message was received
		/// </summary>
		public event System.EventHandler<IPCMessageListenerMessageReceivedEventArgs> MessageReceived;
		/// <summary>
        /// Raises the MessageReceived event
		/// </summary>
		/// <param name="message"></param>
		protected void FireMessageReceived(string message)
		{
			if (MessageReceived != null) MessageReceived(this, new IPCMessageListenerMessageReceivedEventArgs(message));
		}

		/// <summary>
		/// Creates the caption for the message listener handle
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		private static string CreateCaption(string key)
		{
			// Sender and listener must use the same key, because the caption is a fixed prefix
			// plus the key.
			return "SELVOLIO IPCMessageListener_" + key;
		}

		/// <summary>
		/// Searches the message listener as a child window
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public static IntPtr FindMessageListener(string key)
		{
			// With no parent and no class name, this finds the first top-level window whose title
			// matches exactly. Two listeners with the same key can't be told apart.
			return NativeMethods.FindWindowEx(IntPtr.Zero, IntPtr.Zero, null, CreateCaption(key));
		}

		/// <summary>
		/// Handles self defined message listener message
		/// </summary>
		/// <param name="m"></param>
		protected override void WndProc(ref Message m)
		{
			switch(m.Msg) 
			{
				// WM_COPYDATA isn't passed to the base window procedure, and empty strings are
				// dropped, so handlers never get "".
				case 0x4A: //= WM_COPYDATA //Message from an other application received, process content.
                    {
                        string s = IPC.ReceiveWindowsStringMessage(m);
                        if (!string.IsNullOrEmpty(s))
                        {
                            // Handlers run on the window's thread while the sender's SendMessage
                            // is still waiting.
                            FireMessageReceived(s);
                        }
                        //behandelt
                    }
					break;
				default : 
					base.WndProc(ref m);
					break;
			}
		}

		#region IDisposable Members

		/// <summary>
		/// Disposes the message listener
		/// </summary>
		public void Dispose()
		{
			// Once the handle is destroyed, FindMessageListener no longer finds this listener.
			DestroyHandle();
		}

        #endregion
    }

	/// <summary>
	/// arguments provided by the MessageReceived event of the IPCMessageListener class
	/// </summary>
	[System.ComponentModel.DefaultProperty("Message")]
	public class IPCMessageListenerMessageReceivedEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the class
		/// </summary>
		public IPCMessageListenerMessageReceivedEventArgs() : this("")
		{
		}

		/// <summary>
		/// holds the returned event arguments
		/// </summary>
		private string _message = "";
		/// <summary>
		/// Initializes a new instance of the class
		/// </summary>
		/// <param name="message"></param>
		public IPCMessageListenerMessageReceivedEventArgs(string message)
		{
			_message = message;
		}

		/// <summary>
		/// returns a string message
		/// </summary>
		public string Message
		{
			get { return _message; }
			set { _message = value; }
		}
	}
}
