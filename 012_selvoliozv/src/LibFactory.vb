Option Compare Text

Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Exceptions
Imports selvolio.zv.Foko
Imports selvolio.zv.Foko.IO
Imports selvolio.zv.Foko.IO.File
Imports selvolio.zv.Gebühr
Imports selvolio.zv.Gericht
Imports selvolio.zv.Protokoll
Imports Galvolin.STM.clsAktenroutinen

Imports galvolin.common.ramain
Imports galvolin.common.logging

Imports selvolio.zv.Adressen
Imports Selvolio.ZV.Core.ZvTypes
Imports selvolio.zv.Core.Parameter


''' <summary>
''' Factory für Objekte aus dieser Assembly
''' </summary>
Public Class LibFactory

#Region "Public Members"
    ''' <summary>
    ''' The verbose flag is read on every call, so a change to the parameter only affects loggers
    ''' fetched afterwards.
    ''' </summary>
    Public Shared Function GetLogger() As log4net.ILog
        Dim isVerbose = Core.Parameter.IsSet(ZvParameter.Verbose)
        Return Factory.GetLogger("zv.bu", isVerbose, True)
    End Function

    ''' <summary>
    ''' Gibt den aktuellen Speicherort des Foko zurück
    ''' </summary>
    Public Shared Function GetZvDatenSpeicherort() As ZvDatenSpeicherOrtEnum
        ' Callers substitute this value for Standard. If it returned Standard itself,
        ' GetFokoManagerIO would reach its Case Else.
        Return Utils.GetDefaultSpeicherort()
    End Function

    ''' <summary>
    ''' Stellt alle Funktionen zur Verfügung, zum laden und speichern von Forderungskonten
    ''' </summary>
    ''' <param name="speicherort">Speicherort der Forderungskonten (Datei oder Datenbank)</param>
    Public Shared Function GetFokoManager(Optional speicherort As ZvDatenSpeicherOrtEnum = ZvDatenSpeicherOrtEnum.Standard) As IFokoManager
        ' This call is outside the Try because GetFokoManagerIO already wraps its own failures.
        ' Either way, callers only ever see InitIoManagerException.
        Dim io = GetFokoManagerIO(speicherort)
        Try
            Return New FokoManager(io)
        Catch ex As InitIoManagerException
            Throw
        Catch ex As Exception
            Throw New InitIoManagerException(ex)
        End Try
    End Function

    Friend Shared Function GetFokoManagerIO(speicherort As ZvDatenSpeicherOrtEnum) As IFokoManagerIO
        ' Standard is resolved before the Select, so the Case branches only see concrete
        ' locations.
        If speicherort = ZvDatenSpeicherOrtEnum.Standard Then _
            speicherort = GetZvDatenSpeicherort()
        Try
            Select Case speicherort
                ' ZVT and ZVTneu share one file manager. The enum value is passed on so the
                ' manager and the locator can still tell them apart.
                Case ZvDatenSpeicherOrtEnum.ZVT, ZvDatenSpeicherOrtEnum.ZVTneu
                    Return New Foko.IO.File.FokoManagerFileDI(speicherort, GetRecordConverter(), GetZFileLocator(speicherort))
                Case ZvDatenSpeicherOrtEnum.DB
                    Return New Foko.IO.Db.FokoManagerDb()
                Case Else
                    ' This is thrown inside the Try, so callers receive it wrapped in
                    ' InitIoManagerException.
                    Throw New NotSupportedException("Der Speicherort konnte nicht ermittelt werden.")
            End Select
        Catch ex As InitIoManagerException
            Throw
        Catch ex As Exception
            Throw New InitIoManagerException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Every file manager gets its own converter instance.
    ''' </summary>
    Private Shared Function GetRecordConverter() As IRecordConverter
        Return New RecordConverterLegacy
    End Function

    ''' <summary>
    ''' Stellt alle Funktionen zur Verfügung, um ein Protokoll aller Änderungen an Forderungskontos zu schreiben
    ''' </summary>
    Public Shared Function GetProtokollManager() As IProtokollManager
        Return New ProtokollManager()
    End Function

    ''' <summary>
    ''' Stellt Informationen für eine Aktennummer zur Verfügung
    ''' </summary>
    Public Shared Function GetFokoInfoProvider() As IFokoInfoProvider
        ' This always uses the configured location. For DB or any other value it throws
        ' NotImplementedException, which is not wrapped in InitIoManagerException.
        Dim speicherort As ZvDatenSpeicherOrtEnum = GetZvDatenSpeicherort()
        Select Case speicherort
            Case ZvDatenSpeicherOrtEnum.ZVT, ZvDatenSpeicherOrtEnum.ZVTneu
                Return New FokoInfoProviderFile(speicherort, Nothing)
            Case Else
                Dim msg As String = String.Format("IFokoInfoProvider für Speicherort={0} nicht implementiert.", speicherort)
                Throw New NotImplementedException(msg)
        End Select
    End Function

    ''' <summary>
    ''' Gibt eine Enumeration mit Forderungskonten zurück
    ''' </summary>
    Public Shared Function GetFokoEnumerator() As FokoEnumerator
        ' The overload chain resolves the configured location first, then the runtime pool path.
        Return GetFokoEnumerator(GetZvDatenSpeicherort)
    End Function

    ''' <summary>
    ''' Gibt eine Enumeration mit Forderungskonten zurück
    ''' </summary>
    Public Shared Function GetFokoEnumerator(speicherort As ZvDatenSpeicherOrtEnum) As FokoEnumerator
        ' The pool path is read from the runtime at call time, so the enumerator uses the place
        ' that is active at that moment.
        Return GetFokoEnumerator(speicherort, RARuntime.Instance.RAPlatz.sPoolPath)
    End Function

    ''' <summary>
    ''' Gibt eine Enumeration mit Forderungskonten zurück
    ''' </summary>
    Public Shared Function GetFokoEnumerator(speicherort As ZvDatenSpeicherOrtEnum, poolPath As String) As FokoEnumerator
        ' Unlike GetFokoManagerIO, an unsupported location here throws NotSupportedException
        ' without wrapping.
        If speicherort = ZvDatenSpeicherOrtEnum.Standard Then _
            speicherort = GetZvDatenSpeicherort()
        Select Case speicherort
            Case ZvDatenSpeicherOrtEnum.ZVT, ZvDatenSpeicherOrtEnum.ZVTneu
                ' Only the file enumerator uses poolPath. The DB branch ignores it.
                Return New FokoEnumeratorFile(Nothing, GetZFileLocator(speicherort, poolPath))
            Case ZvDatenSpeicherOrtEnum.DB
                Return New Foko.IO.Db.FokoEnumeratorDb(Nothing)
            Case Else
                Throw New NotSupportedException(String.Format("Speicherort {0} nicht unterstützt.", speicherort))
        End Select
    End Function

    ''' <summary>
    ''' Gibt ein Objekt zur Ermittlung von Lizenzinformationen zurück
    ''' </summary>
    ''' <summary>
    ''' The ZV settings of the current user (Settings.Factory.LibFactory).
    ''' </summary>
    Public Shared Function GetZvSettings() As Settings.ZvSettings
        Return Settings.Factory.LibFactory.GetZvSettings()
    End Function

    Public Shared Function GetLicenceManager() As LicenceManager
        ' This returns the shared instance, so all callers see the same state.
        Return LicenceManager.Instance
    End Function

    ''' <summary>
    ''' Gibt den Zugriff auf Berechnung von Gebühren aus einem Forderungskonto zurück
    ''' </summary>
    Public Shared Function GetGebührenmanager() As Gebührenmanager
        Return New Gebührenmanager
    End Function

    ''' <summary>
    ''' Stellt Funkionen zur Ermittlung der AG, LG, OLG zur Verfügung
    ''' </summary>
    Public Shared Function GetGerichtemanager(mt As MaßnahmeType) As GerichteManager
        ' The manager is bound to the given measure type. A different type needs another instance.
        Return New GerichteManager(mt)
    End Function

    ''' <summary>
    ''' Stellt die bereitstehenden Katalognummern zur Verfügung, wenn eine Aktennummer erstellt wird.
    ''' </summary>
    Public Shared Function GetKatalog() As IDictionary(Of Integer, String)
        ' The parameterless constructor gives the normal catalogue. GetMbKatalog passes True for
        ' the dunning-notice catalogue.
        Return New KatalognummerManager().Katalog
    End Function

    ''' <summary>
    ''' Stellt die bereitstehenden Katalognummern zur Verfügung, wenn eine Mahnbescheidsaktennummer erstellt wird.
    ''' </summary>
    Public Shared Function GetMbKatalog() As IDictionary(Of Integer, String)
        Return New KatalognummerManager(True).Katalog
    End Function

    ''' <summary>
    ''' Gib das Von selvolio.zv aktuell verwendete Konfigurationsobject zurück
    ''' </summary>
    Public Shared Function GetConfiguration() As Configuration
        ' This is a shared instance, so changes are visible to every caller in the library.
        Return Configuration.Instance
    End Function

#End Region

#Region "Friend Members"
    ''' <summary>
    ''' Gibt einen Instanz zum Exportieren der Salden für eine Fokositzung zurück
    ''' </summary>
    Friend Shared Function GetSaldenExporter(speicherort As ZvDatenSpeicherOrtEnum) As ISaldenExport
        ' Standard and unknown values fall to Case Else, which resolves the configured location
        ' and recurses at most once. The recursive call only receives DB, ZVT or ZVTneu, and those
        ' return directly. Example: Standard with DB configured gives SaldenExporterDb.
        Select Case speicherort
            Case ZvDatenSpeicherOrtEnum.DB
                Return New Foko.IO.Db.SaldenExporterDb()
            Case ZvDatenSpeicherOrtEnum.ZVT, ZvDatenSpeicherOrtEnum.ZVTneu
                Return New SaldenExporterFile()

            Case Else
                speicherort = GetZvDatenSpeicherort()
                If New ZvDatenSpeicherOrtEnum() {ZvDatenSpeicherOrtEnum.DB, ZvDatenSpeicherOrtEnum.ZVT, ZvDatenSpeicherOrtEnum.ZVTneu}.Contains(speicherort) Then _
                    Return GetSaldenExporter(speicherort)
        End Select
        ' This is reached only when the configured location is none of the three. Callers must
        ' handle Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Gibt ein IZFileLocator für den aktuell definierten Speicherort zurück.
    ''' </summary>
    Friend Shared Function GetZFileLocator(speicherort As ZvDatenSpeicherOrtEnum) As IZFileLocator
        ' The pool path defaults to the runtime's current place at call time.
        Return GetZFileLocator(speicherort, RARuntime.Instance.RAPlatz.sPoolPath)
    End Function

    ''' <summary>
    ''' Gibt ein IZFileLocator für den aktuell definierten Speicherort zurück.
    ''' </summary>
    Friend Shared Function GetZFileLocator(speicherort As ZvDatenSpeicherOrtEnum, poolPath As String) As IZFileLocator
        ' A new locator is created on every call; nothing is cached.
        Return New ZFileLocator(speicherort, poolPath)
    End Function
#End Region


    Public Shared Function CreateBankverbindungEqualityComparerComparerSimple() As IEqualityComparer(Of Galvolin.STM.clsBankverbindung)
        Return New BankverbindungEqualityComparerSimple()
    End Function
End Class
