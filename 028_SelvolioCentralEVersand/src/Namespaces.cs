// Namespaces that the files of this folder name in using directives but that hold no type they use
// (declared here so the directives resolve; none of them declares a type).
namespace SELVOLIO.Central.UI.Dialogs.Services { }
namespace SELVOLIO.Central.UI.Dialogs.ViewModel { }
namespace Selvolio.Central.EVersand.Resources { }
namespace talrevik.stm { }
namespace galvolin.business.textverarbeitung { }
namespace galvolin.stm.eakte { }
