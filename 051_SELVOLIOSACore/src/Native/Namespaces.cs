// SELVOLIO.SA.Core.UI imports SELVOLIO.SA.Core.Common and SELVOLIO.SA.Core.Infra (6 files) without
// naming a type of them; C# needs each namespace to hold a type.
namespace SELVOLIO.SA.Core.Common { internal static class NamespaceCommon { } }
namespace SELVOLIO.SA.Core.Infra { internal static class NamespaceInfra { } }
