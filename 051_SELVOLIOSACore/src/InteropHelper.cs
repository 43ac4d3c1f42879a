using System;
using System.Runtime.InteropServices;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// class contains interop services
    /// </summary>    
    public class InteropHelper
    {
		/// <summary>
		/// Returns the specific interface object.
		/// If the interface does not exists then null is returned.
		/// </summary>
		/// <param name="obj">Object to get the COM interface from</param>
		/// <param name="interfaceGUID">GUID of the required interface</param>
		/// <returns>the interface object or null</returns>
		public static object GetInterfaceObject(object obj, Guid interfaceGUID) 
		{
			// Both pointers, this one and the one from QueryInterface, hold a COM reference. Both
			// are released once the managed wrapper is obtained.
			IntPtr pUnk = Marshal.GetIUnknownForObject(obj);
			IntPtr pInterface = IntPtr.Zero;
			object returnObj = null;

			// Get the interface
			Marshal.QueryInterface(pUnk, ref interfaceGUID, out pInterface);
			// QueryInterface leaves the pointer zero when the interface is unsupported, and null
			// is then returned.
			if (pInterface != IntPtr.Zero) 
			{
				returnObj = Marshal.GetUniqueObjectForIUnknown(pInterface);
				Marshal.Release(pInterface);
			}

			Marshal.Release(pUnk);
			return returnObj;
		}
    }
}
