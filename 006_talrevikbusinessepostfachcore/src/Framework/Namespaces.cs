// Namespaces that the files of this assembly name in using directives but that hold no type they use
// (declared here so the directives resolve; none of them declares a type).
namespace talrevik.business.epostfach.core.ApplicationLayer.Interfaces { }
namespace talrevik.business.epostfach.core.DataLayer.Implementations { }
namespace talrevik.business.epostfach.core.DataLayer.Definitions { }
namespace talrevik.business.epostfach.core.DataLayer.PDF { }
namespace talrevik.business.epostfach.core.Framework.Exceptions { }
namespace talrevik.business.epostfach.core.Common { }
namespace talrevik.business.epostfach.core.Common.Data { }
namespace talrevik.business.epostfach.core.ServiceProvider.DataService.MultiThreading { }
namespace talrevik.business.epostfach.core.UILayer { }
namespace talrevik.central.trace.utility { }
namespace talrevik.central.routines.CPFileDirSystemHelper { }
namespace talrevik.central.global.definitions.Findings { }
namespace talrevik.central.global.definitions.RomaDB { }
namespace talrevik.central.global.definitions.configuration { }
namespace talrevik.central.global.definitions.constants { }
namespace talrevik.central.generic.output.Interfaces { }
namespace talrevik.business.documentmanager.Interfaces { }
namespace talrevik.business.documentmanager.interfaces.DocumentDetails { }
namespace talrevik.business.stammdaten.bearbeiter { }
namespace Selvolio.EAkte.Library.WF.Data { }
namespace galvolin.central.framework { }
namespace galvolin.central.routines { }
