/*
 * Holds the E-Fach IDs one program user may access. The IDs come from one comma-separated profile
 * entry in RECHTE.INI in the pool path, read through RARuntime. A first entry of "alle" (any case)
 * grants every right. TheCurrentUser lazily builds one shared instance for the user logged in at
 * first access. Instance state is guarded by _objectLock. If loading throws, the user gets full
 * rights.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using galvolin.common;
using galvolin.common.ramain;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  // Zweck: 
  // 1.) den aktuellen Nachrichtenbesitzer/Postkorbbesitzer ermitteln und dann das/die zugehörigen E-Fächer ermitteln bzw. ggf. auch nicht zulässige
  // Zugriffe auf E-Fächer abfangen.
  // 2.) Abfragen, ob der aktuelle Nachrichtenbesitzer zum Zugriff auf vorhandene E-Fächer berechtigt ist.
  public class CEPFUserAccessRights
  {
    public CEPFUserAccessRights(long lRAUserNr)
    {
      // The dictionary must exist before loadRightsFor, because reset and the load loop both use
      // it.
      _dicAccessRights = new Dictionary<string, string>();
      loadRightsFor(lRAUserNr);
    }
    //
    // static part
    //
    public static CEPFUserAccessRights TheCurrentUser
    {
      get
      {
        lock (_currentUserLock)
        {
          // Built once, on first access. Nothing shown resets _currentUser, so a later change of
          // RABenutzer is not picked up.
          if (_currentUser == null)
          {
            _currentUser = new CEPFUserAccessRights(RARuntime.Instance.RABenutzer.lNummer);    // load the current user's rights

          }
          return (_currentUser);
        }
      }
    }
    //
    // instance part
    //

    //
    // public methods and properties
    //
    public long TheRAUserNr
    {
      // Read without the lock.
      get { return _lBenNr; }
    }

    public bool HasAllRights
    {
      get
      {
        lock (_objectLock)
        {
          return (_bHasAllRights);
        }
      }
    }

    public bool HasAnyRight
    {
      get
      {
        lock (_objectLock)
        {
          return (_bHasAnyRight);
        }
      }
    }

    public String TheFirstAccessibleEFach
    {
      get
      {
        lock (_objectLock)
        {
          if (_dicAccessRights.Count > 0)
          {
            // Returns whatever key the dictionary enumerates first; with an empty list both First
            // and Last properties return string.Empty.
            return (_dicAccessRights.Keys.First());
          }
        }
        return (string.Empty);
      }
    }

    public String TheLastAccessibleEFach
    {
      get
      {
        lock (_objectLock)
        {
          if (_dicAccessRights.Count > 0)
          {
            return (_dicAccessRights.Keys.Last());
          }
        }
        return (string.Empty);
      }
    }

    //
    // protected methods and properties
    //
    protected void loadRightsFor(long lRAUserNr)
    {
      lock (_objectLock)
      {
        try
        {
          reset();
          _lBenNr = lRAUserNr;
          // Section is the user number and key is RAEAEFAEAR; the default "XXX" marks a missing
          // entry so it can be told apart from a real list.
          string sRights = RARuntime.Instance.RAGetProfile(_lBenNr.ToString(), "RAEAEFAEAR", "XXX", RARuntime.Instance.RAPlatz.sPoolPath.CombinePath("RECHTE.INI"));
          sRights = sRights.Trim();
          if ((sRights.Length > 0) && (sRights != "XXX"))
          {
            string[] arrRights = sRights.Split(',');
            // Example: "alle,12" sets HasAllRights, and "alle" itself is also stored as an ID.
            // "12,15,12" stores 12 and 15 with HasAnyRight true. Entries are not trimmed, so "12,
            // 15" stores " 15".
            _bHasAllRights = (arrRights[0].ToLower() == "alle");   // old style
            _bHasAnyRight = _bHasAllRights;
            foreach (string sEFachID in arrRights)
            {
              if (!_dicAccessRights.ContainsKey(sEFachID))
              {
                _dicAccessRights.Add(sEFachID, sEFachID);
                _bHasAnyRight = true;
              }
            }
          }
        }
        catch (Exception)
        {
          // Any failure grants full rights; IDs added before the failure stay in the dictionary.
          _lBenNr = lRAUserNr;
          _bHasAllRights = true;  // give full rights in exception case
          _bHasAnyRight = true;
        }
      }
    }

    public bool hasRightTo(string sEFachID)
    {
      lock (_objectLock)
      {
        // HasAllRights takes _objectLock again; Monitor locks are reentrant, so this nesting does
        // not block.
        if (HasAllRights) return (true);
        return (_dicAccessRights.ContainsKey(sEFachID));
      }
    }

    public void addRightTo(string sEFachID)
    {
      lock (_objectLock)
      {
        if (!_dicAccessRights.ContainsKey(sEFachID))
        {
          _dicAccessRights.Add(sEFachID, sEFachID);
        }
        // HasAnyRight follows only the list size, not HasAllRights.
        _bHasAnyRight = (_dicAccessRights.Count > 0);
      }
    }

    public void removeRightFrom(string sEFachID)
    {
      lock (_objectLock)
      {
        if (_dicAccessRights.ContainsKey(sEFachID))
        {
          _dicAccessRights.Remove(sEFachID);
        }
        // Example: after loading "alle", removing "alle" empties the list, so HasAnyRight turns
        // false while HasAllRights stays true.
        _bHasAnyRight = (_dicAccessRights.Count > 0);
      }
    }

    //
    // private methods and properties
    //
    protected void reset()
    {
      lock (_objectLock)
      {
        // The null check keeps reset usable before the constructor has created the dictionary.
        if (_dicAccessRights != null)
        {
          _dicAccessRights.Clear();
        }

        // -1 marks "no user"; loadRightsFor sets the real number right after.
        _lBenNr = -1;
        _bHasAllRights = false;
        _bHasAnyRight = false;
      }
    }

    private static object _currentUserLock = new object();
    private static CEPFUserAccessRights _currentUser = null;

    private long _lBenNr;
    private bool _bHasAllRights;
    private bool _bHasAnyRight;

    private Dictionary<string, string> _dicAccessRights;
    private object _objectLock = new object(); // private lock object
  }
}
