/*
 * Builds two lookups of user records from the Sachbearbeiter list read at the environment's pool
 * path: one keyed by NormalerSB and one keyed by the user number as text. Both are filled once in
 * the constructor. Records without a NormalerSB are left out of both, and for a duplicate key the
 * first record wins. Lookups return null for unknown keys or when loading failed.
 */
using System;
using System.Collections.Generic;
using galvolin.stm.Sachbearbeiter;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  public class CSBToBenutzerMap
  {
    protected Dictionary<string, CSBBenutzerInfo> _theSBMap;
    protected Dictionary<string, CSBBenutzerInfo> _theBenNrMap;
    protected CDoubleKeyMap<string, string, CSBBenutzerInfo> TheMap
    {
      get
      {
        return null;
      }
    }

    /// <summary>
    /// Looks up by NormalerSB. If init failed before the map was created, ContainsKey throws on
    /// null, the exception is swallowed and null is returned.
    /// </summary>
    public CSBBenutzerInfo getSBBenutzerInfo1(string sbKuerzel)
    {
      CSBBenutzerInfo retVal = default(CSBBenutzerInfo);
      try
      {
        if (_theSBMap.ContainsKey(sbKuerzel))
        {
          retVal = _theSBMap[sbKuerzel];
        }
      }
      catch (Exception)
      {
      }
      return retVal;
    }


    /// <summary>
    /// Same pattern keyed by user number, which must be passed as the decimal text form, for
    /// example "42".
    /// </summary>
    public CSBBenutzerInfo getSBBenutzerInfo2(string sBenutzerNr)
    {
      var retVal = default(CSBBenutzerInfo);
      try
      {
        if (_theBenNrMap.ContainsKey(sBenutzerNr))
        {
          retVal = _theBenNrMap[sBenutzerNr];
        }
      }
      catch (Exception)
      {
      }
      return retVal;
    }


    public CSBToBenutzerMap()
    {
      init();
    }

    /// <summary>
    /// Errors are logged and swallowed, so the object may end up with empty or missing maps.
    /// </summary>
    private void init()
    {
      CEPFFrameWork theFW = CEPFFrameWork.getInstance();
      theFW.funcIn(this);
      try
      {
        _theSBMap = new Dictionary<string, CSBBenutzerInfo>();
        _theBenNrMap = new Dictionary<string, CSBBenutzerInfo>();
        var theSBList = new colSachbearbeiter();
        theSBList.gsPoolPath = theFW.theSelvoLioEnv.RAPoolPath;

        for (int i = 0; i < theSBList.Count; i++)
        {
          var item = theSBList[i];
          var sbInfo = new CSBBenutzerInfo();
          sbInfo.BenutzerNr = item.iBenutzerNr;
          sbInfo.Beschreibung = item.Beschreibung;
          sbInfo.KalenderSB = item.KalenderSachbearbeiter;
          sbInfo.Nachname = item.Name;
          sbInfo.Vorname = item.Vorname;
          sbInfo.NormalerSB = item.AktenSachbearbeiter;
          sbInfo.WiedervorlagenSB = item.WiedervorlagenSachbearbeiter;
          // Only records with a NormalerSB are indexed, in both maps; a user whose NormalerSB is
          // empty cannot be found by number either.
          if(!String.IsNullOrEmpty(sbInfo.NormalerSB))
          {
            // Stored as plain decimal text without padding, so 42 becomes "42", and "042" would
            // not match.
            var benNr = sbInfo.BenutzerNr.ToString();
            if (!_theBenNrMap.ContainsKey(benNr))
            {
              _theBenNrMap.Add(benNr, sbInfo);
            }

            if (!_theSBMap.ContainsKey(sbInfo.NormalerSB))
            {
              _theSBMap.Add(sbInfo.NormalerSB, sbInfo);
            }
          }
        }
        theSBList = null;
      }
      catch (Exception ex)
      {
        theFW.logErr(this, ex);
      }
      theFW.funcOut(this);
    }

    /// <summary>
    /// Plain data holder filled field by field from one list item.
    /// </summary>
    public class CSBBenutzerInfo
    {
      public long BenutzerNr { get; set; }
      public string Vorname { get; set; }
      public string Nachname { get; set; }
      public string Beschreibung { get; set; }
      public string NormalerSB { get; set; }
      public string KalenderSB { get; set; }
      public string WiedervorlagenSB { get; set; }
    }
  }
}
