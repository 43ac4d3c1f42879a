using SELVOLIO.SA.Core;

namespace SELVOLIO.Central
{
    /// <summary>
    /// The string conversions RMConfidentiality calls on its serialized values (SELVOLIO.SA.Core.Util).
    /// </summary>
    internal static class StringExtensions
    {
        public static string ToBase64(this string value)
        {
            return Util.ToBase64(value ?? "");
        }

        public static string FromBase64(this string value)
        {
            return Util.FromBase64(value);
        }

        public static int ToInt(this string value)
        {
            return Util.ToInt(value);
        }
    }
}
