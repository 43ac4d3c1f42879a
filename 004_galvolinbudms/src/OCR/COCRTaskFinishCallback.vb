' Starts background OCR runs for DMS documents and applies their results when they finish. The
' createOCRTask overloads only wrap or load a DMSDocument and return what
' DoOCRPDFCreationBkGrnd(True) reports. runOCRTaskFor builds an OCRTask whose callback points back
' at OCRTaskFinish in this class by assembly path, type name and method name. The file number,
' record ID and main-file flag travel through the task as an XML string in IN_UserStringTag. On a
' successful run, OCRTaskFinish decodes those values, reloads the document and saves the OCR
' output. On failure it writes an EWF protocol entry instead.
Imports System.IO
Imports galvolin.common.[out]

Namespace OCR
Public Class COCRTaskFinishCallback

    ''' <summary>
    ''' Passed to the task as the callback procedure name, so it has to match the OCRTaskFinish
    ''' method below.
    ''' </summary>
    Private Const C_OCRTaskFinish_HANDLER As String = "OCRTaskFinish"
    Private Shared _tracer As clsTraceNet = New clsTraceNet("COCRTaskFinishCB")

        ''' <summary>
        ''' These tag names are used both for writing the task tag and for reading it back; changing
        ''' one side alone breaks that round trip.
        ''' </summary>
        Private Const C_TAG_AKTE As String = "Akte"
        Private Const C_TAG_RECID As String = "DMSRecordID"
        Private Const C_TAG_ISMAINFILE As String = "bMainFile"

        ''' <summary>
        ''' On the first call the static value goes from 0 to 2, so the property returns True on
        ''' every call.
        ''' </summary>
        Public Shared ReadOnly Property UseNewRoutine() As Boolean
            Get
                Static cachedValue As Short = 0

                If cachedValue = 0 Then cachedValue = 2
                Return (cachedValue = 2)
            End Get
        End Property

        ''' <summary>
        ''' Loads the record into a document on the default data source and starts background OCR
        ''' for it; the wrapper is disposed once the call returns.
        ''' </summary>
        Public Shared Function createOCRTask(iRecId As Integer) As Boolean
            Dim bRC As Boolean = False

            Using doc As New DMSDocument
                doc.Load(iRecId)
                bRC = doc.DoOCRPDFCreationBkGrnd(True)
            End Using

            Return bRC
        End Function

        ''' <summary>
        ''' Same as the overload above, but loads the record from the given data source.
        ''' </summary>
        Public Shared Function createOCRTask(ds As DataSources.DMSDocumentDataSourceBase,
                                         iRecId As Integer) As Boolean
        Dim bRC As Boolean = False

            Using doc As New DMSDocument(ds)
                doc.Load(iRecId)
                bRC = doc.DoOCRPDFCreationBkGrnd(True)
            End Using

            Return bRC
        End Function

        ''' <summary>
        ''' Builds the document from fields that are already loaded, so no Load call is made.
        ''' </summary>
        Public Shared Function createOCRTask(doc As DMSDocumentFields) As Boolean
        Dim bRC As Boolean = False

            Using doc2 As New DMSDocument(doc)
                bRC = doc2.DoOCRPDFCreationBkGrnd(True)
            End Using

            Return bRC
        End Function

        Public Shared Function createOCRTask(ds As DataSources.DMSDocumentDataSourceBase,
                                         doc As DMSDocumentFields) As Boolean
        Dim bRC As Boolean = False

            Using doc2 As New DMSDocument(ds, doc)
                bRC = doc2.DoOCRPDFCreationBkGrnd(True)
            End Using

            Return bRC
        End Function

        ''' <summary>
        ''' The caller keeps ownership of dmsdoc; it is neither loaded nor disposed here.
        ''' </summary>
        Public Shared Function createOCRTask(dmsdoc As DMSDocument) As Boolean
            Return dmsdoc.DoOCRPDFCreationBkGrnd(True)
        End Function

        ''' <summary>
        ''' Sends a single source file to OCR asynchronously, with enough identity in the task for
        ''' the completion handler to find the document again.
        ''' </summary>
        Friend Shared Function runOCRTaskFor(sAkte As String,
                                         iRecID As Integer, sSrcFile As String,
                                         bMainFile As Boolean,
                                         Optional bKeepFile As Boolean = True) As Boolean
        Dim bRC As Boolean = False
        Dim o As OCRTask = New OCRTask
            _tracer.funcIn("{0}, RecID: {1}, MainFile: {2}, File: {3}", sAkte, iRecID, bMainFile, sSrcFile)

            ' The assembly location and the full type name let the OCR side load this class in
            ' order to invoke the callback.
            Dim ty As Type = GetType(COCRTaskFinishCallback)
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(ty)

            'Callback-Verwaltung
        o.IN_CallbackDLLPath = assembly.Location
        o.IN_CallbackClassName = ty.FullName
        o.IN_CallbackProcName = C_OCRTaskFinish_HANDLER
        ' The callback receives the whole OCRTask object, which matches the signature of
        ' OCRTaskFinish.
        o.IN_CallbackParamAsObject = True
        ' Encodes file number, record ID and main-file flag, which getValueFromXML decodes again
        ' when the task finishes.
        o.IN_UserStringTag = createXMLTagString(sAkte, iRecID, bMainFile)

            'Es soll geprüft werden
        o.IN_CheckBEAConformance = True

            'Rückgabe
        o.IN_RunCallbackOnRequesterMachine = False

            'Quell-Datei
        o.addInputFile(sSrcFile)

        'Es wird ein asynchroner Aufruf verwendet
        bRC = o.runAsync

            ' The returned value is the result of runAsync; the OCR outcome only arrives later
            ' through OCRTaskFinish.
            _tracer.funcOut("{0}, RecID: {1}, MainFile: {2}, File: {3}, Result: {4}", sAkte, iRecID, bMainFile, sSrcFile, bRC)

            Return bRC
        End Function

        ''' <summary>
        ''' Completion handler: on net success the first output file is saved into the document;
        ''' otherwise the error is logged and a protocol entry is attempted. Any exception is logged
        ''' with the task details and then rethrown.
        ''' </summary>
        Public Sub OCRTaskFinish(ocrtaskObj As OCRTask)
        With ocrtaskObj
            Try
                ' Der Trace
                _tracer.funcIn("OCRTask: {0}, AppStringTag: {1}, Result: {2}",
                               .OUT_TaskID, .IN_UserStringTag, .OUT_Result.ToString)

                ' Identifizierung ab Netto-Success
                If .isNettoResultSucces Then

                    ' These defaults remain if the tag lacks a value, and a record ID of 0 sends
                    ' the handler to the error branch below.
                    Dim sAkte As String = String.Empty
                    Dim iDocRecId As Integer = 0
                    Dim bMainFile As Boolean = False

                    ' Der Dateiname mit komprimiertem OCR-Stream
                    Dim sOCRFilename As String = .OUT_OutputFiles(0)

                    ' Identifizierung
                    getValueFromXML(.IN_UserStringTag, sAkte, iDocRecId, bMainFile)

                    _tracer.logInfo("Akte: {0}, Dok.: {1}, Src war MainFile: {2}  wird aktualisiert... Datei: {3}",
                                        sAkte, iDocRecId, bMainFile, .OUT_OutputFiles(0))

                    If iDocRecId > 0 Then
                        ' Objekt laden 
                        Using doc As New DMSDocument
                            ' Load returns the requested ID when the record exists, and any other
                            ' value is treated as a missing document.
                            Dim iRC = doc.Load(iDocRecId)

                            ' Exists?
                            If (iRC = iDocRecId) Then
                                ' Gelöscht?
                                If doc.Deleted Then
                                    _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", iDocRecId)
                                Else
                                    ' Deleted documents are skipped, so OCR output is stored only
                                    ' on live records.
                                    doc.SaveOCRResult(sOCRFilename, bMainFile)
                                End If
                            Else
                                _tracer.logErr("Problem: Das Dokument {0} existiert nicht mehr!!!", iDocRecId)
                            End If
                        End Using
                    Else
                        _tracer.logErr("Problem: RecordID is ungütig (=0)!!!")
                    End If

                Else
                    ' Only failed runs reach the protocol call, so the entry built there always
                    ' carries the state "Fehler".
                    _tracer.logErr("Fehler: {0}", .OUT_ErrorInfoText)
                    'create EWF protokoll entry:
                    createEWFProtocol(ocrtaskObj)
                End If

                ' Trace hinterher
                _tracer.funcOut("OCRTask: {0}, RecID: {1}, Result: {2}",
                                .OUT_TaskID, .IN_UserStringTag, .OUT_Result.ToString)

            Catch ex As Exception
                _tracer.logErr("Feler bei OCRTask: {0}, AppStringTag: {1}, Result: {2}",
                               ocrtaskObj.OUT_TaskID, ocrtaskObj.IN_UserStringTag, ocrtaskObj.OUT_Result.ToString)
                _tracer.logErr(ex)
                ' A bare Throw keeps the original stack trace for the caller of the callback.
                Throw
            End Try
        End With
    End Sub

        ''' <summary>
        ''' Example: file "X", record 42, main file True gives the tags Akte = escaped "X",
        ''' DMSRecordID = "42" and bMainFile = "True". Boolean.ToString writes "True", which
        ''' Boolean.TryParse reads back.
        ''' </summary>
        Private Shared Function createXMLTagString(sAkte As String,
                                         iRecID As Integer, bMainFile As Boolean) As String
            Dim doc As Xml.XmlDocument = GetXmlDocumentForExtraInfo(String.Empty)
            SetExtraInfo(doc, C_TAG_AKTE, sAkte.ToXML, False)
            SetExtraInfo(doc, C_TAG_RECID, iRecID.ToString, False)
            SetExtraInfo(doc, C_TAG_ISMAINFILE, bMainFile.ToString, False)
            Return GetXMLStringFromXmlDocument(doc)
        End Function

        Private Shared Sub getValueFromXML(sXML As String,
                                      ByRef sAkte As String,
                                      ByRef iRecID As Integer, ByRef bMainFile As Boolean)
            Dim doc As Xml.XmlDocument = GetXmlDocumentForExtraInfo(sXML)
            sAkte = GetExtraInfoString(doc, C_TAG_AKTE, "").XMLtoString
            Dim sRecId As String = GetExtraInfoString(doc, C_TAG_RECID, "")
            Dim sbMainFile As String = GetExtraInfoString(doc, C_TAG_ISMAINFILE, "")

            ' A failed parse sets the ByRef argument to 0, or to False for the flag, overwriting
            ' whatever the caller passed in.
            Integer.TryParse(sRecId, iRecID)
            Boolean.TryParse(sbMainFile, bMainFile)
        End Sub

    ''' <summary>
    ''' Builds one EWF protocol entry for an OCR task. The entry is written only when the record ID
    ''' resolves to an existing, undeleted document; for an ID of 0, a missing record or a deleted
    ''' one, only the trace receives a message.
    ''' </summary>
    Private Sub createEWFProtocol(ocrtaskObj As OCRTask)
        With ocrtaskObj
            Try
                ' Der Trace
                _tracer.funcIn("OCRTask: {0}, AppStringTag: {1}, Result: {2}",
                               .OUT_TaskID, .IN_UserStringTag, .OUT_Result.ToString)

                Dim sAkte As String = String.Empty
                Dim iDocRecId As Integer = 0
                Dim bMainFile As Boolean = False

                ' Identifizierung
                getValueFromXML(.IN_UserStringTag, sAkte, iDocRecId, bMainFile)

                _tracer.logInfo("Akte: {0}, Dok.: {1}, Src war MainFile: {2}",
                                    sAkte, iDocRecId, bMainFile)

                ' IIf returns Object, hence the ToString; the outcome is "OK" for net success and
                ' "Fehler" otherwise.
                Dim sResult As String = IIf(.isNettoResultSucces,
                                            "OK", "Fehler").ToString
                Dim Protocol As New SELVOLIO.Central.EWF.Protocol.EWFProtocol(0, "", "OCR")
                ' InfoText starts as a placeholder and is replaced below once the document has
                ' been loaded.
                Dim entry As New SELVOLIO.Central.EWF.Protocol.EWFProtocolEntry(String.Empty) With {
                    .Application = "OCR",
                    .RMUserNumber = 0,
                    .Action = "OCR Auftrag",
                    .Source = String.Empty,
                    .Way = ocrtaskObj.OUT_DispatcherMachine,
                    .Destination = "E-Akte",
                    .InfoText = "<DocInfo> + <ErrorText>",
                    .State = sResult,
                    .Date = ocrtaskObj.OUT_ComplitionDate
                    }

                'If the document is loaded we get a better text and get more information
                If iDocRecId > 0 Then

                    ' Objekt laden 
                    Using doc As New DMSDocument
                        Dim iRC = doc.Load(iDocRecId)

                        ' Exists?
                        If (iRC = iDocRecId) Then
                            ' Gelöscht?
                            If doc.Deleted Then
                                _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", iDocRecId)
                            Else
                                ' The text names the record ID, the document's remark and the file
                                ' number, for example "OCR Auftrag für Dokument 42, <remark> aus
                                ' Akte X".
                                entry.InfoText = String.Format("OCR Auftrag für Dokument {0}, {1} aus Akte {2}", iDocRecId, doc.Bemerkung, sAkte)
                                ' For a failed run the OCR error text is appended after " -> ".
                                If Not .isNettoResultSucces Then entry.InfoText &= " -> " & .OUT_ErrorInfoText
                                Protocol.Write(entry)
                            End If
                        Else
                            _tracer.logErr("Problem: Das Dokument {0} existiert nicht mehr!!!", iDocRecId)
                        End If
                    End Using

                Else
                    _tracer.logErr("Problem: RecordID is ungütig (=0)!!!")
                End If

                ' Trace hinterher
                _tracer.funcOut("OCRTask: {0}, RecID: {1}, Result: {2}",
                                .OUT_TaskID, .IN_UserStringTag, .OUT_Result.ToString)

            Catch ex As Exception
                _tracer.logErr("Feler bei OCRTask: {0}, AppStringTag: {1}, Result: {2}",
                               ocrtaskObj.OUT_TaskID, ocrtaskObj.IN_UserStringTag, ocrtaskObj.OUT_Result.ToString)
                _tracer.logErr(ex)
                Throw
            End Try
        End With
    End Sub
End Class
End Namespace
