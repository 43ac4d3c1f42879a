' Deletes DMS documents in one of several modes. The base deleter works inside one transaction on
' the document's data source: it removes the linked Verfügungen and Notizen, marks the document
' deleted and runs the final delete, then commits or rolls back. A shared map from DeleteMode to
' deleter type lets the factory members build a fresh deleter for each request.
' DeleterCollectionDeleter chains several deleters and hands its AskBefore and OnDeleteMoveToTrash
' settings down to each one. The subclasses change behaviour by overriding Delete or the Archive
' hook of DDDeleter.
Imports galvolin.bu.dms.Data.Searcher
Imports galvolin.bu.dms.Interfaces.Search
Imports galvolin.bu.dms.Data.Comparer
Imports galvolin.bu.dms.Interfaces.Comparer

Namespace Data.Deleter

    ''' <summary>
    ''' Composite deleter that runs every added deleter on the same document, in the order they were
    ''' added. The settings are copied into each member at Delete time, so any flags set on a member
    ''' before Add are overwritten.
    ''' </summary>
    Friend Class DeleterCollectionDeleter
        Inherits DMSDocumentDeleter

        Shared _Tracer As New clsTraceNet("DelCollDel")
        ''' <summary>
        ''' The order of Add calls is the order of execution. This class's Delete opens no
        ''' transaction of its own, so each member's own Delete decides that.
        ''' </summary>
        Private _deleter As New LinkedList(Of DMSDocumentDeleter)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property Tracer As clsTraceNet
            Get
                Return _Tracer
            End Get
        End Property

        Public Overrides Sub Delete(doc As DMSDocument)
            Tracer.funcIn()
            ' Nothing here catches exceptions. A throwing member stops the loop, so the later
            ' members are not run and funcOut is not reached.
            For Each deleter As DMSDocumentDeleter In _deleter
                deleter.AskBefore = AskBefore
                deleter.OnDeleteMoveToTrash = OnDeleteMoveToTrash
                deleter.Delete(doc)
            Next
            Tracer.funcOut()
        End Sub

        Public Sub Add(deleter As DMSDocumentDeleter)
            _deleter.AddLast(deleter)
        End Sub
    End Class

    ''' <summary>
    ''' Klasse zum Löschen von DMSDocuments optional mit allen Abhängigkeiten
    ''' </summary>
    Friend Class DMSDocumentDeleter
        Public Property AskBefore As Boolean
        Public Property OnDeleteMoveToTrash As Boolean

        Public Event DMSDocumentAdded As EventHandler(Of DMSDocumentEventArgs)
        Public Event DMSDocumentDeleted As EventHandler(Of DMSDocumentEventArgs)

        Protected Overridable Sub OnDocumentAdded(sender As Object, e As DMSDocumentEventArgs)
            RaiseEvent DMSDocumentAdded(sender, e)
        End Sub

        Protected Overridable Sub OnDocumentDeleted(sender As Object, e As DMSDocumentEventArgs)
            RaiseEvent DMSDocumentDeleted(sender, e)
        End Sub

        Private Shared _Tracer As New clsTraceNet("DMSDocumentDeleter")

        Public Overridable ReadOnly Property Tracer As clsTraceNet
            Get
                Return _Tracer
            End Get
        End Property

        ''' <summary>
        ''' Maps each DeleteMode to the concrete deleter type. A mode that is not registered makes
        ''' Item throw KeyNotFoundException in GetDruckDateiDeleter and Deleter.
        ''' </summary>
        Private Shared _factory As Dictionary(Of DMSDocument.DeleteMode, Type) =
                                          New Dictionary(Of DMSDocument.DeleteMode, Type)
        ''' <summary>
        ''' Instance always returns this one shared base deleter, so AskBefore and
        ''' OnDeleteMoveToTrash set through it stay in effect for every later caller.
        ''' </summary>
        Private Shared _instance As DMSDocumentDeleter = New DMSDocumentDeleter

        Shared Sub New()
            _factory.Add(DMSDocument.DeleteMode.Archivieren, GetType(DDArchiveAndDeleteDSAndKeepFileOriginalDeleter))
            _factory.Add(DMSDocument.DeleteMode.Archivieren_UndBeibehalten, GetType(DDArchiveAndKeepOriginalDeleter))
            _factory.Add(DMSDocument.DeleteMode.Archivieren_UndDateiloeschen,
                         GetType(DDArchiveAndDeleteOriginalDeleter))
            _factory.Add(DMSDocument.DeleteMode.DBEintragloeschen, GetType(DDRecordRemoveDeleter))
            _factory.Add(DMSDocument.DeleteMode.DBEintragUndDateiloeschen, GetType(DDFileAndRecordDeleter))
            _factory.Add(DMSDocument.DeleteMode.DDNurInDDV, GetType(DDOnlyInDDVDeleter))
            _factory.Add(DMSDocument.DeleteMode.ForOutsourceOnly, GetType(DMSFileOutsourceOnlyDeleter))
        End Sub

        ''' <summary>
        ''' Protected, so callers get deleters only through subclasses, Instance or the factory
        ''' members. Moving to trash is the default for every deleter.
        ''' </summary>
        Protected Sub New()
            OnDeleteMoveToTrash = True
        End Sub

        ''' <summary>
        ''' Child records are removed before the document itself, and all steps share one
        ''' transaction on doc.DataSource. On failure the error is reported, a rollback is tried and
        ''' the original exception is rethrown. If the rollback also fails, the rollback exception
        ''' propagates instead. Deleted is not reset in the catch, so the in-memory flag stays True
        ''' after a rollback.
        ''' </summary>
        Public Overridable Sub Delete(doc As DMSDocument)
            doc.DataSource.BeginTransaction()
            Try
                DeleteVerfügungen(doc)
                DeleteNotizen(doc)
                doc.Deleted = True
                doc.FinalDeleteEx(OnDeleteMoveToTrash)
                doc.DataSource.Commit()
            Catch ex As Exception
                ErrorMessage(ex)
                Try
                    doc.DataSource.Rollback()
                Catch ex2 As Exception
                    ErrorMessage(ex2)
                    Throw
                End Try
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Löscht alle mit dem derzeitigen Dokument direkt verknüpften Verfügungen
        ''' </summary>
        Public Sub DeleteVerfügungen(doc As DMSDocument)
            ' Each queried record is wrapped in a DMSDocumentVerfuegung that is disposed right
            ' after its own Delete. The record is built on the same data source, so it runs within
            ' the caller's transaction when called from Delete.
            Dim verfuegungen As ICollection(Of DMSDocumentVefuegungFields) = doc.QueryVerfuegungen
            If verfuegungen.IsNullOrEmpty = False Then
                For Each fields In verfuegungen
                    Using verf As New DMSDocumentVerfuegung(doc.DataSource, fields)
                        verf.Delete(doc)
                    End Using
                Next
            End If
        End Sub

        ''' <summary>
        ''' Löscht alle mit dem derzeitigen Dokument direkt verknüpften Notizen
        ''' </summary>
        Public Sub DeleteNotizen(doc As DMSDocument)
            ' Works the same way as DeleteVerfügungen, for the document's Notizen.
            Dim notizen As ICollection(Of DMSDocumentNotizFields) = doc.QueryNotizen
            If notizen.IsNullOrEmpty = False Then
                For Each fields In notizen
                    Using verf As New DMSDocumentNotiz(doc.DataSource, fields)
                        verf.Delete(doc)
                    End Using
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds a new deleter of the mapped type on every call through Activator, so the type
        ''' needs a public parameterless constructor. Flags on the result start at their constructor
        ''' defaults.
        ''' </summary>
        Public Shared Function GetDruckDateiDeleter(mode As DMSDocument.DeleteMode) As DMSDocumentDeleter
            Return Activator.CreateInstance(_factory.Item(mode))
        End Function

        Public Shared ReadOnly Property Instance As DMSDocumentDeleter
            Get
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' Same lookup and per-call construction as GetDruckDateiDeleter. It returns a new object
        ''' each time the property is read, never a cached one.
        ''' </summary>
        Friend Shared ReadOnly Property Deleter(mode As DMSDocument.DeleteMode) As DMSDocumentDeleter
            Get
                Return Activator.CreateInstance(_factory.Item(mode))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Removes the document from the WebAkte. It acts only when the data source supports WebAkte,
    ''' the document is already marked Deleted and its WebAkte status is not Keine. It therefore has
    ''' an effect only when run after a deleter that sets Deleted, for example later in a
    ''' DeleterCollectionDeleter.
    ''' </summary>
    Friend Class DMSDocumentWebAkteDeleter
        Inherits DMSDocumentDeleter

        Shared _Tracer As New clsTraceNet("WebAkteDel")

        Public Overrides ReadOnly Property Tracer As clsTraceNet
            Get
                Return _Tracer
            End Get
        End Property

        Friend Sub New()
            MyBase.New()
        End Sub

        Public Overrides Sub Delete(doc As DMSDocument)
            If doc.DataSource.SupportsWebAkte Then
                If doc.Deleted AndAlso doc.WebAkte <> DMSDocumentFields.StatusWebAkte.Keine Then
                    Using wa As New WebAkte(doc.DataSource)
                        wa.DeleteDocument(doc.RecordID, True)
                    End Using
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Archiviert das DMSDocument und löscht die ursprüngliche Datei inkl. ihrer Versionen bei nicht aktiviertem echtem Archiv.
    ''' </summary>
    Friend Class DDArchiveAndDeleteOriginalDeleter
        Inherits DDDeleter

        Shared _Tracer As New clsTraceNet("DDArc&DelOrg")
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property Tracer As clsTraceNet
            Get
                Return _Tracer
            End Get
        End Property

        ''' <summary>
        ''' Registers the files with AddUnwantedFiles before the base archive step runs. The main
        ''' file gets True only when it is not already in the archive, while the print file always
        ''' gets True. An empty name for either file skips that file.
        ''' </summary>
        Protected Overrides Sub Archive(doc As DMSDocument)
            If Not String.IsNullOrEmpty(doc.Dateiname) Then
                AddUnwantedFiles(doc.DataSource, doc.Dateiname, Not doc.IstImArchiv(doc.Dateiname))
            End If

            If Not String.IsNullOrEmpty(doc.DateinameDruck) Then
                AddUnwantedFiles(doc.DataSource, doc.DateinameDruck, True)
            End If
            MyBase.Archive(doc)
        End Sub

    End Class

    Friend Class DDArchiveAndKeepOriginalDeleter
        Inherits DDDeleter

        Shared _Tracer As New clsTraceNet("DDArc&KeepOrg")
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property Tracer As clsTraceNet
            Get
                Return _Tracer
            End Get
        End Property

        ''' <summary>
        ''' Before archiving, a copy of the document is saved with RecordID reset to 0, no
        ''' Verfügungen or Notizen, BenPostfach -1 and the current runtime user as Benutzer. The
        ''' copy is disposed, and then the base archive step runs on the original document.
        ''' </summary>
        Protected Overrides Sub Archive(doc As DMSDocument)
            Using cd As New DMSDocument(doc)
                cd.RecordID = 0
                cd.VerfuegungCollection = Nothing
                cd.NotizenCollection = Nothing
                cd.BenPostfach = -1
                cd.Benutzer = CShort(galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer)
                cd.Save()
            End Using
            MyBase.Archive(doc)
        End Sub
    End Class

    Friend Class DMSFileOutsourceOnlyDeleter
        Inherits DDDeleter

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Replaces the whole delete with file cleanup only: no transaction, no record removal and
        ''' no Deleted flag. It checks the main file and the print file one after the other.
        ''' </summary>
        Public Overrides Sub Delete(doc As DMSDocument)
            Dim nuked_attributes As Boolean = False
            For Each sOrg In {doc.Dateiname, doc.DateinameDruck}
                ' The same log message covers both an empty name and a file the data source cannot
                ' find.
                If String.IsNullOrEmpty(sOrg) OrElse
                   Not doc.DataSource.FileExists(sOrg) Then
                    DMSDocumentFields._theTrace.logInfo("Datei {0} ist nicht im Archiv oder existiert nicht!", sOrg)
                    Continue For
                End If
                If doc.IstImArchiv(sOrg) Then
                    If Not AnyOtherDMSDocumentSharesFile(doc, sOrg) Then
                        ' nuked_attributes makes sure the attribute files are deleted only once,
                        ' even when both the main file and the print file qualify.
                        If Not nuked_attributes Then
                            doc.deleteAllAttributeFiles()
                            nuked_attributes = True
                        End If
                        ' Deletes every version gathered for the archive path of the file,
                        ' together with its faulted copies. This happens only when no other DMS
                        ' document still references the file.
                        doc.DataSource.DeleteAllVersionsAndFaultedCopies(
                            doc.DataSource.GetDescOrderedFileVersionsFromAR(doc.GetFilePath(sOrg, True)))
                    Else
                        DMSDocumentFields._theTrace.logInfo(
                            "Datei {0} wird nicht gelöscht, da diese von anderen Datensätzen noch geteilt wird",
                            sOrg)
                    End If
                Else
                    DMSDocumentFields._theTrace.logInfo("Keine AR-Datei {0} wird nicht gelöscht.", sOrg)
                End If
            Next
        End Sub
    End Class

End Namespace
