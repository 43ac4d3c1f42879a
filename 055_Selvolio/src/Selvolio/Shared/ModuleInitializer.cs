/*
 * Exposes one entry point that sets up assembly resolution through AssemblyResolver.Init.
 */
using Selvolio.Common.AssemblyResolveHelper;

namespace Selvolio.Shared
{
    public static class ModuleInitializer
    {
        public static void Initialize()
        {
            AssemblyResolver.Init();
        }
    }
}
