using System;
using System.Collections.Generic;

namespace talrevik.business.epostfach.core.Framework.Helper
{
    /// <summary>
    /// sscanf for one line: %d reads an integer, %s text up to the next literal of the format (or
    /// the end). Each value read is appended to Results; parsing stops at the first mismatch.
    /// </summary>
    public class CSScanF
    {
        public List<object> Results { get; } = new List<object>();

        public void Parse(string sInput, string sFormat)
        {
            int iIn = 0, iFmt = 0;
            while (iFmt < sFormat.Length && iIn <= sInput.Length)
            {
                char c = sFormat[iFmt];
                if (c == '%' && iFmt + 1 < sFormat.Length)
                {
                    char t = sFormat[iFmt + 1];
                    iFmt += 2;
                    if (t == 'd')
                    {
                        int iStart = iIn;
                        if (iIn < sInput.Length && (sInput[iIn] == '-' || sInput[iIn] == '+')) ++iIn;
                        while (iIn < sInput.Length && char.IsDigit(sInput[iIn])) ++iIn;
                        int iVal;
                        if (!int.TryParse(sInput.Substring(iStart, iIn - iStart), out iVal)) return;
                        Results.Add(iVal);
                    }
                    else if (t == 's')
                    {
                        int iEnd = sInput.Length;
                        if (iFmt < sFormat.Length)
                        {
                            int iLit = sInput.IndexOf(sFormat[iFmt], iIn);
                            if (iLit >= 0) iEnd = iLit;
                        }
                        Results.Add(sInput.Substring(iIn, iEnd - iIn));
                        iIn = iEnd;
                    }
                    else return;
                }
                else
                {
                    // A literal must match; a line end in the format also matches the end of the line.
                    if (iIn < sInput.Length && sInput[iIn] == c) ++iIn;
                    else if (!(iIn == sInput.Length && (c == '\n' || c == '\r'))) return;
                    ++iFmt;
                }
            }
        }
    }
}
