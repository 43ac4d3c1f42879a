/*
 * Defines the kinds of view control the preview supports, the event arguments used to ask for a
 * document password, and an internal record of what is currently shown. RequestPasswordEventArgs
 * carries the file, a password and a Handled flag that handlers can change. ViewInfo groups the
 * view kind, its control, the loaded document object, the preview file path and a margin value.
 * Its shorter constructors fill in an empty path and a zero margin.
 */
using System;
using System.Windows.Forms;

namespace SELVOLIO.SA.Controls
{
   /// <summary>
   /// enumeration of view control types PreviewControl supports currently.
   /// </summary>
   public enum ViewControlType
   {
      Unknown = 0,
      PDF = 1,
      RTF = 2,
      Image = 3,
      HTML = 4,
      /// <summary>
      /// MAX is one more than the last real kind (HTML = 4), so the real kinds run from 1 to 4,
      /// with Unknown as 0.
      /// </summary>
      MAX = 5
   }

   /// <summary>
   /// Custom Event Argument for PreviewControl RequestPassword Event
   /// </summary>
   public class RequestPasswordEventArgs : EventArgs
   {
      private string _file = "";
      private bool _handled = false;
      private string _password = "";

      /// <summary>
      /// Chains to the full constructor with an empty password and Handled set to false.
      /// </summary>
      public RequestPasswordEventArgs(string file) : this(file, "", false)
      {
      }

      public RequestPasswordEventArgs(string file, string password) : this(file, password, false)
      {
      }

      public RequestPasswordEventArgs(string file, string password, bool handled) : base()
      {
         _file = file;
         _handled = handled;
         _password = password;
      }

      public string File
      {
         get { return _file; }
         set { _file = value; }
      }

      public bool Handled
      {
         get { return _handled; }
         set { _handled = value; }
      }

      public string Password
      {
         get { return _password; }
         set { _password = value; }
      }
   }
   /// <summary>
   /// ViewInfo is used to save the current viewing status of PreviewControl,
   /// </summary>
   internal class ViewInfo
   {
      public ViewInfo(ViewControlType viewType, Control viewControl, object viewDocument)
         : this(viewType, viewControl, viewDocument, "", 0)
      {
      }

      public ViewInfo(ViewControlType viewType, Control viewControl, object viewDocument, string previewFile)
         : this(viewType, viewControl, viewDocument, previewFile, 0)
      {
      }

      public ViewControlType ViewType = ViewControlType.Unknown;
      public Control ViewControl = null;
      public object ViewDocument = null;
      public string PreviewFile = "";
      public int SimulateMargin = 0;
      /// <summary>
      /// Assigns every argument as given, without null checks; the field initializers above run
      /// first and are then overwritten.
      /// </summary>
      public ViewInfo(ViewControlType viewType, Control viewControl, object viewDocument, string previewFile, int simulateMargin) : base()
      {
         ViewType = viewType;
         ViewControl = viewControl;
         ViewDocument = viewDocument;
         PreviewFile = previewFile;
         SimulateMargin = simulateMargin;
      }
   }
}
