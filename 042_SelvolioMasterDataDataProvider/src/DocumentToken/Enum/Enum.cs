/*
 * Enumerations describing a document's direction and the route by which it is transmitted.
 */
using System;

namespace Selvolio.MasterData.DataProvider.DocumentToken.Enum
{
    public enum DocumentDirection
    {
        Internal,
        From,
        To
    }

    public enum DocumentRoute
    {
        None,
        Fax,
        Mail,
        EMail,
        Direct,
        BeA,
        Webakte
    };
}
