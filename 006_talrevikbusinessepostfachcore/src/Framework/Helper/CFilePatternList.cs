/*
 * Loads wildcard patterns, one per line, from an ISO-8859-1 file; lines are trimmed and
 * lowercased, and empty ones are skipped. findPatternOf lowercases the file-name part of a path
 * and tests it against each pattern with the Visual Basic Like operator in text mode; the first
 * match wins. Without a loaded file the list is null, so every lookup gives null and matchFilename
 * gives false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  // ---------------------------------------------------------------------------------------------------------------
  //
  //  class CFilePatternList
  //
  //  Beschreibung:
  //   Kapselt die Funktionalität für das Verarbeiten der Dateipatterns aus einer
  //   Patterndatei
  //
  // ---------------------------------------------------------------------------------------------------------------
  public class CFilePatternList
  {
    public string ThePatternFile { get { return _sPatternFile;  } }

    public IEnumerable<string> ThePatternList 
    { 
      // AsEnumerable returns its source unchanged, so this is null when no file was loaded.
      get { return _thePatternList.AsEnumerable(); }
    }

    public bool matchFilename(string sFilename)
    {
      return ( !String.IsNullOrEmpty(findPatternOf(sFilename)) );
    }

    public string findPatternOf(string sFilename)
    {
      if (_thePatternList == null) return (null);
      // Example: "C:\in\Brief.PDF" is tested as "brief.pdf" and matches a "*.pdf" line.
      string curFilename = Path.GetFileName(sFilename).ToLower();
      string foundPattern = null;
      foreach (string curPattern in _thePatternList)
      {
        // Like syntax: * any run, ? one character, # one digit, [..] a character list. File order
        // decides which pattern is returned.
        if (Microsoft.VisualBasic.CompilerServices.LikeOperator.LikeString(curFilename, curPattern, Microsoft.VisualBasic.CompareMethod.Text))
        {
          foundPattern = curPattern;
          break;
        }
      }

      return (foundPattern);
    }

    public CFilePatternList(string sPatternFile)
    {
      initList(sPatternFile);
    }

    internal CFilePatternList()
    {
      _thePatternList = null;
    }

    protected void initList(string sPatternFile)
    {
      // A missing file or empty name leaves list and file name as they were.
      if (!String.IsNullOrEmpty(sPatternFile) && File.Exists(sPatternFile))
      {
        System.Text.Encoding theEncoding = System.Text.Encoding.GetEncoding("iso-8859-1");
        string[] arrPattern = File.ReadAllLines(sPatternFile, theEncoding);
        List<string> lLst = new List<string>();
        foreach (var p in arrPattern)
        {
          string s = p.Trim();
          if (!String.IsNullOrEmpty(s))
          {
            lLst.Add(s.ToLower());
          }
        }
        _thePatternList = lLst;
        _sPatternFile = sPatternFile;
      }
    }

    private string _sPatternFile;
    private List<string> _thePatternList;
 
  }


}
