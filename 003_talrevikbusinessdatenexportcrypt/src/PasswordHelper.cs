/*
 * Turns a password of at least six characters into a 32-character key string. Its first eight
 * characters alternate with those of its reverse, and after each of those 16 a character computed
 * with its right-hand neighbour is inserted.
 */
using System;

namespace talrevik.business.datenexport.crypt
{
    public class PasswordHelper
    {
        public static string GetNewKey(string password)
        {
            if (string.IsNullOrEmpty(password) || password.Length < 6)
                throw new ArgumentException("password must be at least 6 characters long", "password");

            // Six or seven characters are doubled to 12 or 14, so the loop below has eight to
            // take.
            if (password.Length < 8)
                password += password;

            char[] chars = password.ToCharArray();
            Array.Reverse(chars);
            string revPassword = new string(chars);

            string pw8 = "";
            // For "abcdef", doubled to "abcdefabcdef", pw8 becomes "faebdccdbeaffaeb".
            for (int i = 0; i < 8; i++)
                pw8 = pw8 + revPassword.Substring(i, 1) + password.Substring(i, 1);

            string nPass1 = "";
            char[] pw16 = pw8.ToCharArray();

            int iX = 0;
            foreach (char cur in pw16)
            {
                nPass1 += cur.ToString();
                string cur2 = "";

                int iAsc = (int)cur;
                int iAscN = 0;
                if (iX == 15)
                    iAscN = pw16[0];
                else
                    iAscN = pw16[iX + 1];

                // At even positions, 'f' (102) next to 'a' (97) gives |5| * 5 = 25. Odd positions
                // add the two codes, and both results are kept within 0 to 255.
                if (iX % 2 == 0)
                {
                    iAsc = (Math.Abs(iAsc - iAscN) * 5) & 0xff;                    
                    cur2 = ((char)iAsc).ToString();
                }
                else
                {
                    iAsc = (iAsc + iAscN) & 0xff;
                    cur2 = ((char)iAsc).ToString();
                }
                nPass1 += cur2;
                iX++;
            }

            return nPass1;
        }
    }
}
