/*
 * Computes the standard bit-at-a-time CRC-32 without a lookup table; Calculate_AsHexString encodes
 * the text as UTF-8 and returns eight upper-case hex digits, e.g. "00000000" for null or "" and
 * "CBF43926" for "123456789".
 */
namespace SELVOLIO.SA.Core
{
    /// <summary>CRC-32 (IEEE 802.3, as zip) of a text's UTF-8 bytes.</summary>
    public static class CRC32
    {
        public static uint Calculate(byte[] data)
        {
            uint crc = 0xFFFFFFFF;
            foreach (byte b in data)
            {
                crc ^= b;
                for (int i = 0; i < 8; i++)
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
            }
            return ~crc;
        }

        public static string Calculate_AsHexString(string value)
        {
            return Calculate(System.Text.Encoding.UTF8.GetBytes(value ?? "")).ToString("X8");
        }
    }
}
