using Microsoft.Win32;

namespace SELVOLIO.SA.Core.Win32
{
    /// <summary>
    /// Schreibt Werte unter einen Registry-Stamm (RegistryHelper.ClassesRoot.Write(key, name, value)).
    /// </summary>
    public class RegistryHelper
    {
        private readonly RegistryKey _root;

        public static readonly RegistryHelper ClassesRoot = new RegistryHelper(Registry.ClassesRoot);

        public RegistryHelper(RegistryKey root)
        {
            _root = root;
        }

        /// <summary>
        /// Legt den Schlüssel an (falls nötig) und schreibt den Wert; name "" ist der Standardwert.
        /// </summary>
        public void Write(string key, string name, object value)
        {
            using (RegistryKey k = _root.CreateSubKey(key))
            {
                k.SetValue(name, value);
            }
        }
    }
}

namespace SELVOLIO.SA.Core.Interface
{
    // Named by WindowsSystemHelper's usings; this library declares no type in it.
}
