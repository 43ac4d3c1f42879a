/*
 * The public way to copy every side of source onto target through Set.
 */
namespace Selvolio.Common.Document.Core
{
    public static class MarginsExtensions
    {
        public static void SetFrom(this Margins target, Margins source)
        {
            target.Set(source.Left, source.Top, source.Right, source.Bottom);
        }
    }
}
