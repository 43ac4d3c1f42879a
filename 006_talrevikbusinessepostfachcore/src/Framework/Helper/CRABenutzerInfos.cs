/*
 * Provides lookups of users by number, by identifier and by short code, plus a packed
 * number-and-name string of the active users. All data lives in static fields that every instance
 * shares. GetUserNrNameString loads the user list once and fills the string and the active list,
 * and createMaps builds three dictionaries from the full list on the first lookup. The properties
 * call GetUserNrNameString only to fill those fields and discard its return value.
 */
#region Using-Direktiven

using System;
using System.Collections.Generic;
using System.Threading;

using galvolin.common.ramain;

#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
///////////////////////////////////////////////////////////////////////
//
//
//
    public class CRABenutzerInfos
    {

public      RAclsBenutzer       TheActiveBenutzer
{
get {
    // The current user is read on first access and then kept for the whole process.
    return _theActiveBenutzer == null ? _theActiveBenutzer = RARuntime.Instance.RABenutzer : _theActiveBenutzer;
    }
}

public      RABenutzerListe       TheBenutzerListe
{
get {
        if (_theBenutzerListe == null)
        {
        string  s = GetUserNrNameString();
        }

        return _theBenutzerListe;
    }
}

public      IList<IRABenutzer>       TheActiveBenutzerList
{
get {
        if (_theActiveBenutzerListe == null)
        {
        string  s = GetUserNrNameString();
        }

    return _theActiveBenutzerListe;
    }
}

#region Benutzerinfos

    public     string   TheUserNrString
    {
    get {
            if (string.IsNullOrEmpty(_theUserNrNameString))
            {
                string  s = GetUserNrNameString();
            }
                    
        return _theUserNrNameString;
        }
    }
#endregion // Benutzerinfos
#region Suche Helfer
    
    public      IRABenutzer       getBenutzerInfo( int iBenutzerNr )
    {
    IRABenutzer     theRetVal   = null;

        if (_dicBenNrMap == null)
        {
             createMaps();
        }


        // Returns null for an unknown number; the map holds the first user listed for each number.
        if (_dicBenNrMap.ContainsKey( iBenutzerNr ))
        {
            theRetVal = _dicBenNrMap[iBenutzerNr];
        }

        return theRetVal;
    }


/// <returns>nothing gefunden = null, 1..n gefunden = erste Info</returns>
public      IRABenutzer       getBenInfoByRMONr( string sRMONr )
{
IRABenutzer     theRetVal   = null;

        if (_dicRMONrMap == null)
        {
                createMaps();
        }

        // Keys are stored upper-case, so the lookup ignores case; a null argument throws at
        // ToUpper.
        string    sLookUpStr = sRMONr.ToUpper();

        if (_dicRMONrMap.ContainsKey( sLookUpStr ))
        {
            // When several users share an identifier, the first one in list order is returned.
            theRetVal = _dicRMONrMap[sLookUpStr][0];
        }

    return theRetVal;
}

public      List<IRABenutzer>       listOfBenInfoByRMONr( string sRMONr )
{
List<IRABenutzer>    theRetVal = null;

        if (_dicRMONrMap == null)
        {
                createMaps();
        }

        string    sLookUpStr = sRMONr.ToUpper();

        if (_dicRMONrMap.ContainsKey( sLookUpStr ))
        {
            // Returns the cached list itself, or null when nothing matches; changes a caller makes
            // to that list show up in later lookups.
            theRetVal = _dicRMONrMap[sLookUpStr];
        }

    return theRetVal;
}




/// <returns>nothing gefunden = null, 1..n gefunden = erste Info</returns>
public      IRABenutzer       getBenInfoByKuerzel( string sBenutzerKuerzel )
{
IRABenutzer     theRetVal   = null;

        if (_dicKuerzelMap == null)
        {
            createMaps();
        }

        string    sLookUpStr = sBenutzerKuerzel.ToUpper();

        if (_dicKuerzelMap.ContainsKey( sLookUpStr ))
        {
            theRetVal = _dicKuerzelMap[sLookUpStr][0];
        }

    return theRetVal;
}

public      IRABenutzer       listOfBenInfoByKuerzel( string sBenutzerKuerzel )
{
IRABenutzer    theRetVal = null;

        if (_dicKuerzelMap == null)
        {
            createMaps();
        }

        string    sLookUpStr = sBenutzerKuerzel.ToUpper();

        if (_dicKuerzelMap.ContainsKey( sLookUpStr ))
        {
            // Like getBenInfoByKuerzel, this returns only the first matching user.
            theRetVal = _dicKuerzelMap[sLookUpStr][0];
        }

    return theRetVal;
}
#endregion // Suche Helfer

#region Privats

 /// <summary>
 /// Callers wait in 100 ms steps while another call is loading. Once the lock is taken, the cached
 /// string is returned if both the string and the list are already set.
 /// </summary>
 static private  string    GetUserNrNameString()
    {
        while (_bBeingCalled)  Thread.Sleep(100);
        {

                _bBeingCalled = true;

                string  theRetVal = string.Empty;


                lock (_theLockObj)
                {
                    if (!string.IsNullOrEmpty(_theUserNrNameString) && 
                                                _theBenutzerListe != null)
                    {
                        return _theUserNrNameString;
                    }

                    RABenutzerListe     theBenutzerListe = null;
                    IList<IRABenutzer>  theActiveBenutzerListe = null;

                    try
                    {
                        // The full list is loaded here, and only users with a non-empty
                        // BenutzerPfad go into the active list.
                        theBenutzerListe = new RABenutzerListe(true);

                        theActiveBenutzerListe = theBenutzerListe.Filter(
                                                        BenutzerAktiv);
                           
                        foreach (IRABenutzer  anUserInfo in theActiveBenutzerListe)
                        {
                             // Each entry is the number with at least three digits, then character
                             // 1, then SName, then a tab. Users 7 and 12 with SName A and B give
                             // 007, char 1, A, tab, 012, char 1, B once the trailing tab is cut.
                             theRetVal += string.Format("{0:000}{1}{2}{3}", 
                                        // 0
                                        anUserInfo.Benutzernummer, 
                                        // 1
                                        '\x1', 
                                        // 2
                                        anUserInfo.SName,
                                        // 3
                                        '\t');
                        }

                        if (theRetVal.EndsWith("\t"))
                            theRetVal = theRetVal.Substring(0, theRetVal.Length - 1);

                        // The cache fields are set only after the whole string has been built; on
                        // an exception nothing is cached and an empty string is returned.
                        _theUserNrNameString = theRetVal.ToString();
                        _theBenutzerListe    = theBenutzerListe;
                        _theActiveBenutzerListe = theActiveBenutzerListe;
                    }
                    catch (Exception  /*anyException*/)
                    {
                        theRetVal   = string.Empty;
                    }

                    _bBeingCalled = false;
                }

                return theRetVal;
            }

}

    //
    private static void    createMaps()
    {
        lock (_theLockObj)
        {
            // The maps are built from the full list, not the active one, so inactive users are
            // found by lookups too.
            if (_theBenutzerListe == null)
            {
                string  s = GetUserNrNameString();
            }

            // Once built, the maps are never rebuilt.
            if (_dicBenNrMap != null)
            {
                return;
            }

            _dicBenNrMap =  new Dictionary<int, IRABenutzer>();
            _dicRMONrMap =  new Dictionary<string, List<IRABenutzer>>();
            _dicKuerzelMap = new Dictionary<string, List<IRABenutzer>>();

            foreach (IRABenutzer  aUserInfo in _theBenutzerListe)
            {
                // For a repeated number the first user is kept, while the identifier and short
                // code maps keep every user in a list.
                if (! _dicBenNrMap.ContainsKey( aUserInfo.Benutzernummer ))
                {
                     _dicBenNrMap.Add   ( aUserInfo.Benutzernummer, aUserInfo );
                }

            string  sLookUpStr = aUserInfo.OKennung.ToUpper();

                if (_dicRMONrMap.ContainsKey( sLookUpStr ))
                {
                     _dicRMONrMap[sLookUpStr].Add( aUserInfo );
                }
                else
                {
                    List<IRABenutzer>    theInfoList = new List<IRABenutzer>();

                    theInfoList.Add( aUserInfo );

                    _dicRMONrMap.Add( sLookUpStr, theInfoList );
                }



                sLookUpStr = aUserInfo.BenutzerKuerzel.ToUpper();

                if (_dicKuerzelMap.ContainsKey( sLookUpStr ))
                {
                     _dicKuerzelMap[sLookUpStr].Add     ( aUserInfo );
                }
                else
                {
                    List<IRABenutzer>    theInfoList = new List<IRABenutzer>();

                    theInfoList.Add( aUserInfo );

                    _dicKuerzelMap.Add( sLookUpStr, theInfoList );
                }
            }
        }
    }
#endregion // Privats

//
//  Mitglieder
//
#region Mitglieder

    private     static  object          _theLockObj     = new object();
    private     static  bool            _bBeingCalled   = false;

    /// <summary>
    /// A user counts as active when BenutzerPfad is not empty.
    /// </summary>
    private     static  Func<IRABenutzer, bool>  BenutzerAktiv = 
                (IRABenutzer oBenutzer) => oBenutzer.BenutzerPfad.Length != 0;



   private  static  RAclsBenutzer   _theActiveBenutzer  =  null;

   private  static  string                      _theUserNrNameString = "";
   private  static  RABenutzerListe             _theBenutzerListe = null;
   private  static  IList<IRABenutzer>          _theActiveBenutzerListe = null;
   private  static  Dictionary<int, IRABenutzer> _dicBenNrMap = null;
   private  static  Dictionary<string, List<IRABenutzer>> _dicRMONrMap = null;
   private  static  Dictionary<string, List<IRABenutzer>> _dicKuerzelMap = null;





#endregion // Mitglieder
    }
}
