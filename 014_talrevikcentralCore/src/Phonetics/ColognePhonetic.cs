/*
 * Encodes text into a Cologne phonetics key so that similarly pronounced German words give the
 * same digit string. A first pass maps each letter to a code digit. It uses neighbouring letters
 * for C, D, T, P and X and keeps whitespace as a word separator. A second pass collapses repeats
 * and removes zeros. Letters with no rule, such as H, add nothing, and digits and punctuation are
 * dropped.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace talrevik.central.Core.Phonetics
{
  internal class ColognePhonetic : IPhonetic
  {
    public string GetKey(string value)
    {
      if (string.IsNullOrEmpty(value))
      {
        return string.Empty;
      }

      char[] characters = value.ToUpperInvariant().ToCharArray();
      // The key arrays are only iterated and never looked up. The letter groups are disjoint, so
      // their order does not change the result.
      IDictionary<IList<char>, char> map = new Dictionary<IList<char>, char>();
      map.Add(new char[]{'A','E','I','J','O','U','Y','Ä','Ö','Ü'}, '0');
      map.Add(new char[]{'B'}, '1');
      map.Add(new char[]{'F','V','W'}, '3');
      map.Add(new char[]{'G','K','Q'}, '4');
      map.Add(new char[]{'L'}, '5');
      map.Add(new char[]{'M','N'}, '6');
      map.Add(new char[]{'R'}, '7');
      map.Add(new char[]{'S','Z','ß'}, '8');

      // Context sets: preX is for a word-initial C, preZ and nextX for a C inside a word, nextZ
      // for D and T, and preck for X.
      IList<char> preX = new List<char>(new char[]{'A','H','K','L','O','Q','R','U','X'});
      IList<char> preZ = new List<char>(new char[]{'S','Z','ß'});
      IList<char> nextX = new List<char>(new char[]{'A','H','K','O','Q','U','X'});
      IList<char> nextZ = new List<char>(new char[]{'C','S','Z','ß'});
      IList<char> preck = new List<char>(new char[]{'C','K','Q'});

      StringBuilder sb = new StringBuilder();
      for (int i=0; i<characters.Length;  i++)
      {
        char prev = i > 0 ? characters[i - 1] : ' ';
        char c = characters[i];
        char next = i < characters.Length - 1 ? characters[i + 1] : ' ';

        bool prevIsNotChar = i == 0 || !Char.IsLetter(prev);

        // skip non characters
        if (!Char.IsLetter(c))
        {
          if (Char.IsWhiteSpace(c))
          {
            sb.Append(' ');
          }
          continue;
        }

        bool handled = false;
        foreach (KeyValuePair<IList<char>, char> pair in map)
        {
          if (pair.Key.Contains(c))
          {
            sb.Append(pair.Value);
            handled = true;
            break;
          }
        }

        if (handled)
        {
          continue;
        }

        switch (c)
        {
          case 'C':
            // For example, "CARL" starts with C followed by A, giving 4, so the first pass yields
            // 4075 and the final key is 475.
            if (prevIsNotChar)
              sb.Append(preX.Contains(next) ? '4' : '8');
            else if (preZ.Contains(prev))
              sb.Append('8');
            else
              sb.Append(nextX.Contains(next) ? '4' : '8');
            break;
          case 'D':
          case 'T':
            sb.Append(nextZ.Contains(next) ? '8' : '2');
            break;
          case 'P':
            sb.Append(next.Equals('H') ? '3' : '1');
            break;
          // X after C, K or Q gives 8; otherwise it stands for two sounds and gives 48.
          case 'X':
            if (preck.Contains(prev))
              sb.Append('8');
            else
            {
              sb.Append('4');
              sb.Append('8');
            }
            break;
        }
      }

      // Collapses adjacent repeated digits, then drops every 0 except at the start of the key or
      // of a word, e.g. "MÜLLER" 6057 becomes 657 and "NONNE" 60660 becomes 66.
      StringBuilder result = new StringBuilder(sb.Length);
      // Spaces survive as separators, so "ANNA ANNA", encoded 0660 0660, becomes "06 06".
      for (int i = 0; i < sb.Length; i++)
      {
        char c1 = i > 0 ? sb[i - 1] : ' ';
        if (c1 != sb[i])
        {
          if (sb[i] == '0' && c1 == ' ' || sb[i] != '0')
          {
            result.Append(sb[i]);
          }
        }
      }

      return result.ToString();
    }
  }
}
