using galvolin.common.ramain;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace Selvolio.MasterData.DataProvider.Addresses
{
    /// <summary>
    /// Deletes addresses through a plug-in assembly that is loaded from the .NET program directory
    /// at runtime.
    /// </summary>
    public class TemporaryAddressesDeleter
    {
        private static readonly string assemblyFileName = "Selvolio.Kanzlei.Datenschutz.Loeschung.exe";

        /// <summary>
        /// Setzt die Adressnummern auf Temporär im Masterformat (11 stellig).
        /// </summary>
        /// <param name="addressNrs">Adressnummern, liegen nicht vor 880000000.</param>
        public void Delete(IList<int> addressNrs)
        {
            // The assembly is loaded once per instance; the first Value call can throw if the file
            // is missing.
            Assembly asm = _asm.Value;
            if (asm == null)
                throw new Exception("assembly " + assemblyFileName + " could not be loaded");

            {
                // instantiate the class of the library, to be able to call non-static functions from the dynamic assembly
                string typeName = "Selvolio.Kanzlei.Datenschutz.Loeschung.TemporaryAddressDataDeleterFile";
                Type type = asm.GetType(typeName);
                if (type == null)
                    throw new Exception("type could not be loaded: " + typeName);
                // A new plug-in object is created for each call, and Delete is bound at runtime
                // through the dynamic binder.
                dynamic o = Activator.CreateInstance(type);
                o.Delete(addressNrs);
            }  
        }

        private Lazy<Assembly> _asm = new Lazy<Assembly>(LoadAssembly);

        private static Assembly LoadAssembly()
        {
            return Assembly.LoadFrom(Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, assemblyFileName));
        }
    }
}
