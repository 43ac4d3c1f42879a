Imports System.ServiceModel
Imports talrevik.business.stammdaten

Namespace Service
  ''' <summary>
  ''' Interface mit Methoden der Webakte, die die Peripherie (Datei-System, +SQL+BSM) steuern.
  ''' </summary>
  ''' <remarks></remarks>
  <ServiceContract()>
  Public Interface IWebAkteMethods
    Inherits IServiceContract


    ''' <summary>
    ''' Gibt die Zugangsdaten aller abgelegten AktenPaket array zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <OperationContract()>
    Function GetWebAkteZugangArray() As WebAkteZugang()

    ''' <summary>
    ''' Die Akten-Connection Liste bzw. die einzelnen Listeneinträge sichern
    ''' (flush to disk)
    ''' </summary>
    ''' <remarks></remarks>
    <OperationContract()>
    Sub Save(list As WebAkteZugang())

  End Interface
End Namespace
