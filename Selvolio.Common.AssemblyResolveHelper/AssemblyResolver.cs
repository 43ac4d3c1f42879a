using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Selvolio.Common.AssemblyResolveHelper
{
	/// <summary>
	/// Hooks AppDomain.AssemblyResolve once per process, so that an assembly the runtime does not
	/// find by itself (another version, or a host that loads the suite from elsewhere) is taken
	/// from those already loaded or from the program's folder.
	/// </summary>
	public static class AssemblyResolver
	{
		private static readonly object _lock = new object ();
		private static bool _initialized;

		/// <summary>
		/// Can be called any number of times (every caller's static constructor does); the hook is
		/// added only once.
		/// </summary>
		public static void Init ()
		{
			lock ( _lock ) {
				if ( _initialized )
					return;
				_initialized = true;
			}
			AppDomain.CurrentDomain.AssemblyResolve += OnAssemblyResolve;
		}

		private static Assembly OnAssemblyResolve ( object sender, ResolveEventArgs args )
		{
			string name = new AssemblyName ( args.Name ).Name;
			// Satellite and serializer assemblies are optional: the runtime goes on without them.
			if ( name.EndsWith ( ".resources" ) || name.EndsWith ( ".XmlSerializers" ) )
				return null;

			Assembly loaded = AppDomain.CurrentDomain.GetAssemblies ().FirstOrDefault ( a => string.Equals ( a.GetName ().Name, name, StringComparison.OrdinalIgnoreCase ) );
			if ( loaded != null )
				return loaded;

			string [] folders = { AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName ( typeof ( AssemblyResolver ).Assembly.Location ) };
			foreach ( string folder in folders ) {
				foreach ( string ext in new [] { ".dll", ".exe" } ) {
					string file = Path.Combine ( folder, name + ext );
					if ( File.Exists ( file ) )
						return Assembly.LoadFrom ( file );
				}
			}
			return null;
		}
	}
}
