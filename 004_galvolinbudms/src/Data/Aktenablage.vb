' Archives the documents of one Akte into their final form and removes originals once a final
' version exists, depending on the configured save formats. ggfEndfassungenErstellen is the entry
' point. It opens or receives a data source, runs archiviereByDMSMode for letter, text and print
' documents in that order, and then runs deleteOriginalIfNecessary over the whole Akte. The same
' data source is passed through every step, and one tracer per instance records entry, exit and
' errors. Progress events are re-raised with this object as sender. AkteAblegen and
' ReaktiviereAkte do nothing here and are left to subclasses.
Option Strict On
Imports Microsoft.VisualBasic
Imports galvolin.bu.dms.Callback
Imports System.Runtime.InteropServices
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports rm.ComConversion.EAktenIntegration

Namespace Data
Public Class Aktenablage

	Implements IProgress

	' Tracer
	Protected _Tracer As New clsTraceNet("Aktenablage")

    ''' <summary>
    ''' Erzeugung/Starten eines Progress-Ereignisses
    ''' </summary>
    ''' <param name="sender">Auslösendes Objekt</param>
    ''' <param name="e">Übergabeparameter</param>
    ''' <remarks></remarks>
    Public Event Progress(ByVal sender As Object, ByVal e As ProgressEventArgs) Implements IProgress.Progress

    Public Overridable Sub AkteAblegen(aktennummer As Aktennummer)
        'Nothing
    End Sub

    Protected Overridable Function ggfEndfassungenErstellen(aktennummer As Aktennummer) As Boolean
        ' The data source lives only for this call; the Using disposes it once the overload that
        ' takes an explicit source returns.
        Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            Return ggfEndfassungenErstellen(aktennummer, ds)
        End Using
    End Function

    ''' <summary>
    ''' Returns True in every path, because the Boolean from archiviereByDMSMode is not consulted.
    ''' isEndfassungenErstellt keeps the e-mail branch from running deleteOriginalIfNecessary a
    ''' second time. Example: document default PDF/A and e-mail format PDF/A give three archive
    ''' passes and one original check. A document default other than PDF/A with e-mail format PDF/A
    ''' gives only the original check.
    ''' </summary>
    Protected Overridable Function ggfEndfassungenErstellen(aktennummer As Aktennummer, ds As DMSDocumentDataSourceBase) As Boolean

        Dim bResult = True
        Dim isEndfassungenErstellt As Boolean = False
        _Tracer.funcIn("Akte {0}", aktennummer.Akte)
        If DMSDocument.SaveFormatEAkteDefault() = EAkteDocumentType.PDFA Then

            _Tracer.logInfo("Briefdateien aus der Akte {0} werden archiviert...", aktennummer.Akte)
            archiviereByDMSMode(DMSModes.Brief, aktennummer, ds) 'Alle Briefdokumente
            _Tracer.logInfo("Briefdateien aus der Akte {0} wurden archiviert...", aktennummer.Akte)

            _Tracer.logInfo("Textdateien aus der Akte {0} werden archiviert...", aktennummer.Akte)
            archiviereByDMSMode(DMSModes.Text, aktennummer, ds)  'Alle Textdokumente die in dieser Akte liegen, aber in einer anderen Akte bearbeitet wurden
            _Tracer.logInfo("TextDateien aus der Akte {0} wurden archiviert...", aktennummer.Akte)

            _Tracer.logInfo("Druckdateien aus der Akte {0} werden archiviert...", aktennummer.Akte)
            archiviereByDMSMode(DMSModes.Druck, aktennummer, ds) 'Alle Druckdokumente und die Dokumente bei denen die Druckdatei nicht auf PDF basierend zur Verfügung steht.
            _Tracer.logInfo("Druckdateien aus der Akte {0} wurden archiviert...", aktennummer.Akte)

            ' Runs after the three archive passes, so each original is checked only once those
            ' passes have had their chance to produce its final version.
            deleteOriginalIfNecessary(aktennummer, ds)

            isEndfassungenErstellt = True

        Else
            _Tracer.logInfo("Gemäß der Einstellung wurden keine Endfassungen für Akte {0} erstellt. Die Dokumente werden, wie sie sind, ins Archiv aufgenommen.", aktennummer.Akte)

        End If

        If DMSSettings.SaveFormatForEMails = EAkteDocumentType.PDFA Then
            'nur dann checken, wenn vorhin noch nicht geprüft wurde...ersetzt dann nur das Original 
            If Not isEndfassungenErstellt Then deleteOriginalIfNecessary(aktennummer, ds)
        Else
            _Tracer.logInfo("Gemäß der Einstellung wurden EMail-Dokumente, wie sie sind, ins Archiv aufgenommen.", aktennummer.Akte)
        End If

        _Tracer.funcOut("Akte {0}", aktennummer.Akte)

        Return bResult

    End Function

    ''' <summary>
    ''' Original löschen, wenn Endfassung erstellt wurde, oder sie bereit liegt
    ''' </summary>
    ''' <param name="akte"></param>
    ''' <param name="ds"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub deleteOriginalIfNecessary(akte As Aktennummer, ds As DMSDocumentDataSourceBase)

        _Tracer.funcIn(akte.Akte)
        Try
            ' One DMSDocument is reused for every row, and Copy loads each row's fields into it
            ' before the check. An exception on one document is logged and the loop moves on to
            ' the next. A failure in the query or setup is caught by the outer handler and logged,
            ' not rethrown.
            Using _DocList = New DMSDocumentList(ds)
                Using fDoc = New DMSDocument(_DocList.DataSource)
                    If _DocList.QueryDocuments(akte) > 0 Then
                        For Each docFields In _DocList
                            With fDoc
                                Try
                                    .Copy(docFields)
                                    .deleteOriginalIfNecessary(False)
                                Catch ex As Exception
                                    _Tracer.logErr(ex)
                                End Try
                            End With
                        Next
                    End If
                End Using
            End Using
        Catch ex As Exception
            _Tracer.logErr(ex)
        End Try
        _Tracer.funcOut(akte.Akte)
    End Sub

    ''' <summary>
    ''' Archivierung der Daten, welche im angeforderten DMSMode vorhanden sind.
    ''' </summary>
    ''' <param name="mode">An welchem Status muss gearbeitet werden</param>
    ''' <param name="aktennummer"></param>
    ''' <remarks></remarks>
    Protected Overridable Function archiviereByDMSMode(mode As DMSModes, aktennummer As Aktennummer, ds As DMSDocumentDataSourceBase) As Boolean

        ' Archives each document the mode query returns by deleting it in
        ' Archivieren_UndDateiloeschen mode, and counts successes in iQuotaCurrent for the exit
        ' trace. A failing document is logged and shown through Tools.ErrorMessage, and the loop
        ' continues. Only a failure outside the loop makes the result False. Example: 5 documents
        ' found and the third throws, which gives 4 archived and a result of True.
        Dim bResult = True
        Dim iAnzahlDokumente As Long = 0
        Dim iQuotaCurrent As Long = 0

        _Tracer.funcIn("{0}: {1}", aktennummer.Akte, mode.ToString())
        Try
            Using _DocList = New DMSDocumentList(ds)
                iAnzahlDokumente = _DocList.QueryDocuments(mode, aktennummer)
                _Tracer.logInfo("{0}: {1}, AnzahlDokumente: {2}", aktennummer.Akte, mode.ToString(), iAnzahlDokumente)
                If iAnzahlDokumente > 0 Then
                    Using fDoc = New DMSDocument(ds)
                        For Each docFields In _DocList
                            Try
                                fDoc.Copy(docFields)
                                fDoc.Delete(DMSDocument.DeleteMode.Archivieren_UndDateiloeschen, False)
                                iQuotaCurrent += 1
                            Catch ex As Exception
                                _Tracer.logErr(ex)
                                Tools.ErrorMessage(ex)
                            End Try
                        Next
                    End Using
                End If
            End Using
        Catch ex As Exception
            bResult = False
            _Tracer.logErr(ex)
            Tools.ErrorMessage(ex)
        End Try
        _Tracer.funcOut("{0}: {1}, Archivierte Dokumente: {2}", aktennummer.Akte, mode.ToString(), iQuotaCurrent)

        Return bResult
    End Function

    Public Overridable Sub ReaktiviereAkte(aktennummer As Aktennummer)
        'Nothing
    End Sub

    ''' <summary>
    ''' Forwards the event with Me as sender in place of the original sender, so subscribers always
    ''' see this Aktenablage as the source.
    ''' </summary>
    Protected Sub OnProgress(sender As Object, e As ProgressEventArgs)
        RaiseEvent Progress(Me, e)
    End Sub

    ''' <summary>
    ''' Routes a cancel question through the Progress event. A fresh ProgressEventArgs is raised,
    ''' and whatever Cancel a subscriber sets on it is copied back into the caller's
    ''' CancelEventArgs.
    ''' </summary>
    Protected Sub OnShouldCancelOperation(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim _ProgressArgs As New ProgressEventArgs()

        RaiseEvent Progress(Me, _ProgressArgs)

        e.Cancel = _ProgressArgs.Cancel

    End Sub

    ''' <summary>
    ''' Builds the per-Akte lock file path "~aktenzip_" + SortKey + ".lck" under the "sperren"
    ''' folder of the lock path. The folder is created first so callers can create the file
    ''' directly.
    ''' </summary>
    Protected Shared Function _GetLockFile(akte As Aktennummer) As String
        'Ordner Sperren verwenden
        Dim sOrdnerSperren As String = RARuntime.Instance.RAPlatz.LockFilePath.CombinePath("sperren")
        RARuntime.Instance.RACreatePath(sOrdnerSperren)
        Return sOrdnerSperren.CombinePath(String.Format("~aktenzip_{0}.lck", akte.SortKey))
    End Function

End Class
End Namespace
