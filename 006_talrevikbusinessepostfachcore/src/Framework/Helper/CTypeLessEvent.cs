/*
 * Carries loosely typed event data: a name, related and destination objects, a text, an XML tag
 * and a free parameter. CTypeLessEventContextObject raises its OnEvent delegate either through a
 * background post or through a foreground send. Both raising methods swallow every exception, so
 * the caller never sees a failing dispatch.
 */
#region Using-Direktiven

using System;
using System.Windows.Forms;
#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
///////////////////////////////////////////////////////////////////////
//
//  Unkritische Events, die im Prinzip asynchron dispensiert
//  werden können.
//
//  Welch Cowboy kommt auf die Idee Event-Gruppen typenlos zu be-
//  schreiben?!. ;-)
//
    public class TTypeLessEventArgs : EventArgs
    {
        private     CXMLTag         _xmlParam;

    public  TTypeLessEventArgs()
    {
        TheEventName            = string.Empty;
        TheRelatedObject        = null;    
        TheDestinationObject    = null;
        TheSimpleEventText      = string.Empty;
        // The XML tag is created once here and the property only exposes it, so callers fill it in
        // place.
        _xmlParam               = new CXMLTag      ();
        TheParamObject          = null;
    }

    public      string      TheEventName
    {
        get;
        set;
    }

    public      object      TheDestinationObject
    {
        get;
        set ;
    }

    public      object      TheRelatedObject
    {
        get;
        set;
    }

    public      string      TheSimpleEventText
    {
        get;
        set;
    }

    public      CXMLTag      TheXmlEventValue
    {
    get     { return _xmlParam; }
    }

   public       object      TheParamObject
    {
        get;
        set;
    }

    }

///////////////////////////////////////////////////////////////////////
//
//
//
    public class CTypeLessEventContextObject
    {
    //
    //  Events.
    //
    public                  event               TTypeLessEvent  OnEvent;


//
//  Constructor.
//
    public      CTypeLessEventContextObject()
    {
    }

//
//  Methoden.
//
#region Methoden

    public      void        postEvent               ( object sender, TTypeLessEventArgs args)
    { 
        try 
        {
        // The current OnEvent delegate is captured together with sender and args, so handlers
        // added later are not part of this dispatch.
        CPostEvent    thePostEvent = 
                            new CPostEvent   ( this.OnEvent, new object[] { sender, args } );

            thePostEvent.startBackground();
        }
        catch (Exception)
        {
        }
    }

    public      void        sendEvent               ( object sender, TTypeLessEventArgs args ) 
    {
        try 
        {
        // Same packing as postEvent, but the dispatch is started in the foreground through
        // CSendEvent.
        CSendEvent    outgoingSendEvent = new CSendEvent    ( this.OnEvent, new object[] { sender, args } );

            outgoingSendEvent.startForeground();

        }
        catch (Exception)
        {
        }
    }
#endregion //  Methoden.
    }
}
