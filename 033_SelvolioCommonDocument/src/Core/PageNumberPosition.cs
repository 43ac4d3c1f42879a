/*
 * Where a page number goes: nowhere, or in the header or footer at one of five horizontal
 * placements.
 */
namespace Selvolio.Common.Document.Core
{
    public enum PageNumberPosition
    {
        None = 0,

        FooterNear,

        FooterCenter,

        FooterFar,

        FooterInner,

        FooterOuter,

        HeaderNear,

        HeaderCenter,

        HeaderFar,

        HeaderInner,

        HeaderOuter,
    }
}
