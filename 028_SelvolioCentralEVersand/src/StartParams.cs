/*
 * Carries start settings as plain settable properties: identifiers, attachment documents, a list
 * of integer contact numbers, message subject and body, and flags.
 */
using System;
using System.Collections.Generic;

namespace Selvolio.Central.EVersand
{
    public class StartParams
    {
        public string AktenNr { get; set; }
        public int AdressNr { get; set; }
        public string Gerichtskennzeichen { get; set; }
        /// <summary>
        /// Both lists start empty rather than null, so callers can add items without creating the
        /// list first.
        /// </summary>
        public List<Anlage> DocumentList { get; set; } = new List<Anlage>();
        public bool DeleteFiles { get; set; } = true;
        public List<Int32> AnspList { get; set; } = new List<Int32>();
        public string Subject { get; set; }
        public string BodyText { get; set; }
        public string BodyFile { get; set; }
        public string Title { get; set; }
        public bool LockRecipient { get; set; }

        public string Priority { get; set; }
    }
}
