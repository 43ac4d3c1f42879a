// Namespaces that SettingIOUtils.cs imports; no type of them is used there.
namespace Selvolio.Common.Settings.DynaMenge { }
namespace Selvolio.Common.Settings.Modifiables { }
