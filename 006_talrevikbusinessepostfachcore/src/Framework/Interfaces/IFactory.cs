using System;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.Framework.Interfaces
{
    /// <summary>
    /// A factory reports its implementation name, class type and class IDs. canHandle checks an ID
    /// together with an XML parameter, and createInstance returns an untyped object that the caller
    /// casts.
    /// </summary>
    public interface IFactory
    {
        string Implementation { get; }
        Type ClassType { get; }

        string[] getClassIDs ();
        bool canHandle (string sClassID, CXMLTag xmlParam);

        object createInstance (string sClassID, CXMLTag xmlParam);

    }
}
