Option Strict On
Option Explicit On
Option Compare Binary

Namespace Data
  ''' <summary>
  ''' Interface für DatenPool
  ''' Die Klasse wird als Odata-Entity / Object benötigt
  ''' Daher werden alle Eigenschaften definiert
  ''' </summary>
  Public Interface IDatenPoolInfo

    ''' <summary>
    ''' Every member is read/write because, per the summary, this type also serves as an OData
    ''' entity.
    ''' </summary>
    Property sPath As String

    Property sDatenPoolName As String

    ' Objekt für Webakte-Zugangsdaten
    Property WebAkteZugang As galvolin.bu.dms.Data.IWebAkteZugang

  End Interface
End Namespace
