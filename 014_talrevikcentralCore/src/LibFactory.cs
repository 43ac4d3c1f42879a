/*
 * Returns a new Cologne phonetic encoder on each call, exposed only through IPhonetic.
 */
using System;
using talrevik.central.Core.Phonetics;

namespace talrevik.central.Core
{
    public static class LibFactory
    {
        [Obsolete("moved to Selvolio.Central.dll")]
        public static IPhonetic GetDefaultPhonetic()
        {
            return new ColognePhonetic();
        }
    }
}
