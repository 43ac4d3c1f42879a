using System;
using System.ComponentModel;

namespace SELVOLIO.Central.EWF.Protocol
{

  /// <summary>
  /// Protokolleintrag
  /// </summary>
  public class EWFProtocolEntry
  {
    /// <summary>
    /// Trennzeichen im Protokolleintrag-String
    /// </summary>
    public const string SEPARATOR = "ɕ";

    #region Properties

    /// <summary>
    /// Anwendungsdatum des Protokolleintrages
    /// </summary>
    [DisplayName("Datum/Zeit")]
    public DateTime Date { get; set; }

    /// <summary>
    /// RM-Benutzernummer
    /// </summary>
    [DisplayName("Benutzernummer")]
    public int RMUserNumber { get; set; }

    /// <summary>
    /// RM-Benutzername
    /// </summary>
    [DisplayName("Benutzername")]
    public string RMUserName { get; set; }

    /// <summary>
    /// Aktion (z.B. Passwortwechsel)
    /// </summary>
    [DisplayName("Aktion")]
    public string Action { get; set; }

    /// <summary>
    /// GroupID
    /// </summary>
    [DisplayName("GroupID")]
    public string GroupID { get; set; }

    /// <summary>
    /// Programm
    /// </summary>
    [DisplayName("Programm")]
    public string Application { get; set; }

    /// <summary>
    /// Quelle, d.h. Ursprung der Aktion (z.B. Von welchem Client aus)
    /// </summary>
    [DisplayName("Quelle")]
    public string Source { get; set; }

    /// <summary>
    /// Weg nach Ziel, ggfls ohne ursprüngliche Quelle
    /// </summary>
    [DisplayName("Weg")]
    public string Way { get; set; }

    /// <summary>
    /// Ziel, d.h. Ziel der Aktion (z.B. welcher User)
    /// </summary>
    [DisplayName("Ziel")]
    public string Destination { get; set; }

    /// <summary>
    /// Zusatzinformationen zur Aktion
    /// </summary>
    [DisplayName("Zusatzinfo")]
    public string InfoText { get; set; }

    /// <summary>
    /// Abschließender Status der Aktion
    /// </summary>
    [DisplayName("Status")]
    public string State { get; set; }

    #endregion Properties
    #region Konstruktoren

    public EWFProtocolEntry(
      DateTime date, int rmUserNumber, string rmUserName,
      string action, string application, string source,
      string destination, string infoText, string state
      ) : this(date, rmUserNumber, rmUserName, action, application, "", source, "", destination, infoText, state)
    {  }

    public EWFProtocolEntry(
      DateTime date, int rmUserNumber, string rmUserName,
      string action, string application, string source,
      string way, string destination, string infoText, string state
      ) : this(date, rmUserNumber, rmUserName, action, application, "", source, way, destination, infoText, state)
    { }

    public EWFProtocolEntry(
      DateTime date, int rmUserNumber, string rmUserName,
      string action, string application, string groupID, string source, 
      string way, string destination, string infoText, string state
      )
    {
      this.Date = date;
      this.RMUserNumber = rmUserNumber;
      this.RMUserName = rmUserName;
      this.Action = action;
      this.Application = application;
      this.GroupID = groupID;
      this.Source = source;
      this.Way = way;
      this.Destination = destination;
      this.InfoText = infoText;
      this.State = state;
    }

    /// <summary>
    /// Konstruktor aus einem String, getrennt durch SEPARATOR
    /// </summary>
    /// <param name="value"></param>
    public EWFProtocolEntry(string value)
    {
      ParseInto(value, this);
    }

    #endregion Konstruktoren
    #region Methoden

    private void ParseInto(string value, EWFProtocolEntry entry)
    {
      if (entry == null) throw new ArgumentNullException("EWFProtocolEntry");

      EWFProtocolEntry newEntry = Parse(value);
      entry.Date = newEntry.Date;
      entry.RMUserNumber = newEntry.RMUserNumber;
      entry.RMUserName = newEntry.RMUserName;
      entry.Action = newEntry.Action;
      entry.GroupID = newEntry.GroupID;
      entry.Application = newEntry.Application;
      entry.Source = newEntry.Source;
      entry.Way = newEntry.Way;
      entry.Destination = newEntry.Destination;
      entry.InfoText = newEntry.InfoText;
      entry.State = newEntry.State;
    }

    private EWFProtocolEntry Parse(string value)
    {
      // Every field is split on SEPARATOR, so a field value containing that character shifts all
      // later fields and the line falls into another case below.
      string[] args = value.Split(SEPARATOR.ToCharArray());
      DateTime date = DateTime.MinValue;
      int rmUserNumber = 0;
      // A count of 11 or more skips the pipe fallback; only counts 9, 10 and exactly 11 are
      // mapped, so 12 or more ends as an invalid entry.
      if (args.Length != 9 && args.Length != 10 && args.Length < 11) // 9/10/11 Element bei CSV-Split
      {
        args = value.Split('|');
        if (args.Length == 9) // 9 Element bei ...|...|...
        {
          date = MiniUtil.ToDateTime(args[0]);
          rmUserNumber = MiniUtil.ToInt(args[1]);
          // The pipe format has a different field order: index 3 is the destination and index 7
          // the action.
          return new EWFProtocolEntry(date, rmUserNumber, args[2], args[7], args[4], args[5], args[3], args[6], args[8]);
        }
      }
      // SEPARATOR (älter)
      switch (args.Length)
      {
        case 9: // Alt
          return new EWFProtocolEntry(MiniUtil.ToDateTime(args[0]), MiniUtil.ToInt(args[1]), args[2], args[3], args[4], args[5], args[6], args[7], args[8]);

        case 10: // Alt
          // Ten fields are read as having a Way but no group ID.
          return new EWFProtocolEntry(MiniUtil.ToDateTime(args[0]), MiniUtil.ToInt(args[1]), args[2], args[3], args[4], args[5], args[6], args[7], args[8], args[9]);

        case 11: // Neu
          return new EWFProtocolEntry(MiniUtil.ToDateTime(args[0]), MiniUtil.ToInt(args[1]), args[2], args[3], args[4], args[5], args[6], args[7], args[8], args[9], args[10]);

        default:
          // Unparseable lines are kept as a marker entry with the raw line in the info text and
          // the current time as date, so reading never fails on a bad line.
          return new EWFProtocolEntry(DateTime.Now, 0, "", "", "", "", "", "", "", "Zeile: " + value, "<UNGÜLTIGER EINTRAG>");
      }
    }

    /// <summary>
    /// String-Repräsentation, Trennzeichen ist SEPARATOR
    /// </summary>
    /// <returns></returns>
    public override string ToString()
    {
      // The format has five fraction digits and is read back by DateTime.TryParse under the
      // German culture, so a change to either side can make dates read back as MinValue.
      string isoDate = this.Date.ToString("dd.MM.yyyy HH:mm:ss.fffff");
      string template = "{0}\0{1}\0{2}\0{3}\0{4}\0{5}\0{6}\0{7}\0{8}\0{9}\0{10}".Replace("\0", SEPARATOR);
      string text = string.Format(template, isoDate, this.RMUserNumber, this.RMUserName, this.Action, this.Application, this.GroupID, this.Source, this.Way, this.Destination, this.InfoText, this.State);

      // Zeilenumbrüche können auch beim Einlesen aus der Datei keine sein, ansonsten Probleme beim Auslesen und Laden.
      // Darum hier Austausch gegen Leerzeichen
      return text.Replace("\r\n", " ").Replace("\r", " ").Replace("\n", " "); 
    }


    #endregion Methoden

  }
}
