// Stand-in for the client of the online mandate web application (a vendor server that cannot be had here).
// GetOmkRun hands out no client: no web application is set up, so the callers skip the client clean-up.
namespace Selvolio.Web.Application.Rmo.Omk
{
    public interface IRunOmk
    {
        bool ExistsClient(int addressNumber);
        void RemoveClient(int addressNumber);
        void UpdateClient(int addressNumber);
    }
}

namespace Selvolio.Web.Application.Rmo
{
    public static class LibFactory
    {
        public static Omk.IRunOmk GetOmkRun() { return null; }
    }
}
