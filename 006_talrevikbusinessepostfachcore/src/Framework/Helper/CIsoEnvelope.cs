/*
 * Reads a profile/section/entry XML file into a name-to-value dictionary, offers typed reads with
 * defaults and string writes on that dictionary, and writes it back as a new XML file. init fills
 * the map once from the first section. getValue and setValue work only on the in-memory map, and
 * nothing reaches disk until saveToFile is called. Errors while reading, parsing and saving are
 * swallowed, so a broken file behaves like an empty one.
 */
#region Using-Direktiven

using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Xml;
#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
    public class CIsoEnvelope : IDisposable
    {
//
//  Constructor.
//
    public      CIsoEnvelope( string sIsoXmlFile )
    {
         init   ( sIsoXmlFile );
    }

    public      CIsoEnvelope()
    {
    }

//
//  Properties.
//
#region Properties

    public      string      TheIsoXmlFile
    {
    get { return _theIsoXmlFile; }
    }

    public      Dictionary< string, string >
                            TheIsoEntryValueMap
    {
    get { return _dicEntryValue; }
    }

#endregion //Properties

//
//  Sonstige Funktionen.
//
#region Funktionen

    // Ermittelt den Value String je Entry.
    //
    public      string getValue( string sEntry, string sDefault = "" )
    {
    string  sVal = sDefault;

        try 
        {
            // A missing entry returns sDefault; an entry that is present with an empty string
            // returns that empty string.
            if (_dicEntryValue.ContainsKey( sEntry ))
            {
                sVal = _dicEntryValue[ sEntry ];
            }
        } // try 
        catch (Exception  /*ex*/) {}

        return sVal;
    }
    // Ermittelt den Value Int je Entry.
    //
    public      int getValue( string sEntry, int defaultVal )
    {
    int     iVal = defaultVal;

        try 
        {
            if (_dicEntryValue.ContainsKey( sEntry ))
            {
                // TryParse overwrites iVal, so an entry that is present but is not an int yields
                // 0, not defaultVal; the Int64, byte and double overloads behave the same way.
                int.TryParse( _dicEntryValue[ sEntry ], out iVal );
            }
        } // try 
        catch (Exception  /*ex*/) {}

        return iVal;
    }
    // Ermittelt den Value Int64 je Entry.
    //
    public      Int64 getValue( string sEntry, Int64 defaultVal )
    {
    Int64     iVal = defaultVal;

        try 
        {
            if (_dicEntryValue.ContainsKey( sEntry ))
            {
                Int64.TryParse( _dicEntryValue[ sEntry ], out iVal );
            }
        } // try 
        catch (Exception  /*ex*/) {}

        return iVal;
    }
    // Ermittelt den Value Byte je Entry.
    //
    public      byte getValue( string sEntry, byte defaultVal )
    {
    byte     bVal = defaultVal;

        try 
        {
            if (_dicEntryValue.ContainsKey( sEntry ))
            {
                // A value outside 0..255, such as 300, fails to parse and so also yields 0.
                byte.TryParse( _dicEntryValue[ sEntry ], out bVal );
            }
        } // try 
        catch (Exception  /*ex*/) {}

        return bVal;
    }
    // Ermittelt den Value Double je Entry.
    //
    public      double getValue( string sEntry, double defaultVal )
    {
    double     dVal = defaultVal;

        try 
        {
            if (_dicEntryValue.ContainsKey( sEntry ))
            {
                // Parsing uses the current culture, so the accepted decimal separator depends on
                // the machine settings.
                double.TryParse   ( 
                    _dicEntryValue[ sEntry ], out dVal );
            }
        } // try 
        catch (Exception  /*ex*/) {}

        return dVal;
    }
    // Ermittelt den Value DateTime je Entry.
    //
    public      DateTime  getValue( string sEntry, DateTime defaultVal )
    {
    DateTime    dateVal = defaultVal;

        try 
        {
            if (_dicEntryValue.ContainsKey( sEntry ))
            {
            string      sDateVal = _dicEntryValue[ sEntry ];

                // The text is lower-cased. If it ends with ')', everything from the last '('
                // onward is cut, which drops a trailing parenthesised part such as a zone name
                // before DateTime.TryParse runs.
                sDateVal = sDateVal.ToLower();

                if (sDateVal.EndsWith(")") && sDateVal.Contains("("))
                {
                    sDateVal = sDateVal.Remove(sDateVal.LastIndexOf("("));
                }

                // Unlike the numeric overloads, a failed parse here restores defaultVal
                // explicitly.
                if (! DateTime.TryParse(sDateVal, out dateVal))
                {
                    dateVal = defaultVal;
                }
            }
        } // try 
        catch (Exception  /*ex*/) {}


        return dateVal;
    }

    // Zuweisung eines Values je Entry.
    //
    public      void setValue( string sEntry, string sValue )
    {
        try 
        {
            // Adds a new entry or overwrites the existing value; the change stays in memory until
            // saveToFile is called.
            if (! _dicEntryValue.ContainsKey( sEntry ))
            {
                    _dicEntryValue.Add  ( sEntry, sValue );
            }
            else
            {
                _dicEntryValue[ sEntry ] = sValue;
            }
        } // try 
        catch (Exception  /*ex*/) {}
    }

    // Umspeichern auf die XML.
    //
    public      void saveToFile( string sXmlFilename = "" )
    {
        try 
        {
            // An empty name writes back to the file that was given to the constructor.
            if (string.IsNullOrEmpty(sXmlFilename))
            {
                sXmlFilename = TheIsoXmlFile.ToString();
            }

            XmlDocument theXmlDoc = new XmlDocument();
            // The skeleton always writes a Header section with a MIME-Version entry first; a map
            // entry with the same name is appended as a second entry and is not merged.
            theXmlDoc.LoadXml(_isoEnvelopeSkeleton);

            XmlNode theXmlSectionNode =
                    theXmlDoc.SelectSingleNode( "profile"   ).SelectSingleNode( "section" );

        
            foreach (KeyValuePair<string,string> anEntry in _dicEntryValue)
            {
                XmlNode theXmlEntrytNode =
                        theXmlDoc.CreateNode( XmlNodeType.Element   , "entry", "" );

                XmlAttribute theAttrib  =
                        theXmlDoc.CreateAttribute("name");
            
                        theAttrib .InnerText    = anEntry.Key;
                        theXmlEntrytNode.Attributes.Append( theAttrib );
                        theXmlEntrytNode.InnerText  = anEntry.Value;
                        theXmlSectionNode.AppendChild( theXmlEntrytNode ); 
            }

            // Save uses the iso-8859-1 encoding declared in the skeleton.
            theXmlDoc.Save  ( sXmlFilename );

        } // try 
        catch (Exception  /*ex*/) {}
    }
#endregion //  Sonstige Funktionen.

#region Privates

    private     void        init                    ( string sIsoXmlFile )
    {
        try 
        {
            _theIsoXmlFile  = sIsoXmlFile;

            // A missing file leaves the map unchanged; only the path is remembered.
            if (! File.Exists(sIsoXmlFile))
            {
                return;
            }

            _dicEntryValue.Clear();

            XmlDocument   theXmlDoc = new XmlDocument();
            
            theXmlDoc.Load  ( sIsoXmlFile );

            // If there is no profile root, the chained call throws and the catch leaves the map
            // empty, because it was already cleared.
            XmlNode       theXmlSectionNode =
                    theXmlDoc.SelectSingleNode( "profile" ).SelectSingleNode( "section" );

            if (theXmlSectionNode == null)
            {
                return;
            }

            foreach (XmlNode  aChild in theXmlSectionNode.ChildNodes)
            {
                // The first attribute of each child is taken as the name, whatever that attribute
                // is called. Children without attributes are skipped, and for duplicate names the
                // first one wins.
                if (aChild.Attributes.Count> 0)
                {
                    if (! _dicEntryValue.ContainsKey(aChild.Attributes[0].Value))
                    {
                        // Values are trimmed of spaces, line breaks, tabs and the bell character.
                        string sVal = aChild.InnerText.Trim( _trimChars );

                        _dicEntryValue.Add  (aChild.Attributes[0].Value, sVal);
                    }
                }
            }
        } // try 
        catch (Exception  /*ex*/) {}
    }

#endregion // Privates

    public      void        Dispose                 ()
    {
          // Dispose only empties the map, so the object can still be filled again with setValue.
          _dicEntryValue.Clear();
    }

//
//  Mitglieder.
//
#region Mitglieder

    protected   string                              _theIsoXmlFile      =   "";
    protected   Dictionary<string, string>          _dicEntryValue      =   new Dictionary<string, string>();

    private     static  char[]  _trimChars = { ' ', '\r', '\n', '\a', '\t' };

    private     static  string  _isoEnvelopeSkeleton =  @"<?xml version=""1.0"" encoding=""iso-8859-1""?><profile>" +
                                                    @"  <section name=""Header"">" +
                                                    @"     <entry name=""MIME-Version"">1.0</entry>" +
                                                    @"  </section>" +
                                                    @"</profile>";

#endregion // Mitglieder
    }
}
