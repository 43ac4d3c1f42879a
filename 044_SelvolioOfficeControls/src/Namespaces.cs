// Namespaces that the files of this folder name in using directives but that hold no type they use
// (declared here so the directives resolve; none of them declares a type).
namespace Selvolio.Office.Controls.Views.Flyouts { }
namespace Selvolio.Office.Common { }
namespace Selvolio.Office.Ole { }
namespace Selvolio.Central.Trace.Utility { }
namespace Selvolio.Web.Applications.Data { }
namespace Selvolio.VOffice.Interface.Controls { }
namespace talrevik.central.Mail.MailAccount { }
namespace galvolin.win.ap.txt { }
namespace galvolin.business.textverarbeitung { }
// DraggingData.cs imports 027's namespace but uses none of its types.
namespace Selvolio.Central.Documents.Channels { }
