Imports System.ComponentModel.Composition
Imports System.IO
Imports log4net
Imports galvolin.common.ramain

''' <summary>
''' Löscht aus dem Ordner "$RA\zv.ext\adressen\" alle Adressen raus, die falls die Adressdaten über den Import kommen
''' </summary>
<Export(GetType(IAddressRelationsRemover))>
Public Class AddressRelationsFromImportRemover
    Implements IAddressRelationsRemover


    ''' <summary>
    ''' Code page 1252 is used for both reading and writing, so umlauts in the rewritten files
    ''' keep their bytes.
    ''' </summary>
    Private ReadOnly _encoding As Text.Encoding = Text.Encoding.GetEncoding(1252)

    ''' <summary>
    ''' The path is resolved once per instance, when the object is created.
    ''' </summary>
    Private ReadOnly _addressLookupDir As String =
        Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "zv.ext", "adressen")

    Private ReadOnly _logger As ILog = LibFactory.GetLogger()


    Public Function RemoveAddressRelations(param As RemoveAddressRelationsParams) _
        As RemoveAddressRelationsResult Implements IAddressRelationsRemover.RemoveAddressRelations
        _logger.Debug($"Entfernen von Import Adress Relationen nach dem Löschen von {param.AddressInfos.Count} Adressen")

        Dim result As New RemoveAddressRelationsResult With {
                .ChangedDatasetsCount = RemoveAddressesFromLookup(param.AddressInfos)
            }

        Return result
    End Function


    ''' <summary>
    ''' Löscht die Einträge in Lookup-Dateien raus
    ''' </summary>
    ''' <param name="addressInfos">Infos von Adressen (mindestens die AdressNr)</param>
    ''' <returns>Anzahl der Datensätze, die geändert wurden (inkl. Lookup-Dateien) oder NULL, wenn Lookup-Ordner nicht exisitert</returns>
    Private Function RemoveAddressesFromLookup(addressInfos As AddressInfo()) As Integer?
        If Not Directory.Exists(_addressLookupDir) Then
            _logger.Debug("Der Ordner $RA\zv.ext\adressen\ existiert nicht")
            ' Returns Nothing rather than 0, so a missing folder can be told apart from "no
            ' matching lines".
            Return Nothing
        End If

        Dim removedCount As Integer = 0
        Dim parsedNumber As Integer = 0

        'nur Adressen, die über Import kommen
        Dim pureImportAddresses = From x In addressInfos
                                  Where Integer.TryParse(x.AddressNr, parsedNumber)
                                  Select x.AddressNr.PadLeft(6, "0"c)


        ' Every *.nam file is rewritten, even if nothing matched. A failure is logged and the
        ' loop continues with the next file.
        For Each datei As String In Directory.GetFiles(_addressLookupDir, "*.nam")
            Try
                Dim lines As String() = File.ReadAllLines(datei, _encoding)

                ' Counts removed lines across all files, so an address present in two files
                ' counts twice. A line shorter than six characters throws here, before the
                ' write, so that file stays unchanged.
                removedCount += lines.Count(Function(x) pureImportAddresses.Contains(x.Substring(0, 6)))

                File.WriteAllLines(datei, lines.Where(Function(x) Not pureImportAddresses.Contains(x.Substring(0, 6))), _encoding)

            Catch ex As Exception
                _logger.Error($"Fehler beim Verarbeiten der Datei '{datei}'", ex)
            End Try
        Next

        Return removedCount
    End Function

End Class
