Imports galvolin.stm
Imports galvolin.common.ramain
Imports Selvolio.Rmo.OnlineMandantenportal.Client
Imports Selvolio.Rmo.OnlineMandantenportal.Interface.Data
Imports System.Collections.Generic

''' <summary>
''' Sends documents of one case through the online client portal to the case participants whose
''' delivery type is electronic. Recipients are fixed when the instance is built.
''' </summary>
Public Class clsEMandantenAkteInterf
    'REGION Static Variables
    Private Shared _tracer As New clsTraceNet("clsEMandantenAkteInterf")
    'REGION Instance Variables
    Private _dicExtendedParam As New Dictionary(Of String, String)
    Private _aktenNr As dms.Data.Aktennummer = Nothing
    Private _adrRecipients As List(Of Adresse) = Nothing

#Region "Initialization"
    ''' <summary>
    ''' A non-empty sPoolpath selects the pool-qualified Aktennummer constructor.
    ''' </summary>
    Public Sub New(ByVal sAkte As String, Optional ByVal sPoolpath As String = Nothing)
        Dim aktenNr As dms.Data.Aktennummer
        If Not String.IsNullOrEmpty(sPoolpath) Then
            aktenNr = New dms.Data.Aktennummer(sPoolpath, sAkte)
        Else
            aktenNr = New dms.Data.Aktennummer(sAkte)
        End If
        init(aktenNr)
    End Sub

    Public Sub New(ByVal aktenNr As dms.Data.Aktennummer)
        init(aktenNr)
    End Sub
    ''' <summary>
    ''' Errors are logged, not thrown. The instance then keeps whatever recipients were found before
    ''' the failure, possibly none.
    ''' </summary>
    Private Sub init(ByVal aktenNr As dms.Data.Aktennummer)
        Try
            _tracer.funcIn("Akte: {0}", aktenNr.Akte)

            _aktenNr = aktenNr

            'Alle Empfänger mit Zustellart elektronisch ermitteln
            _adrRecipients = New List(Of Adresse)
            Dim Akte As Data.Aktennummer = _aktenNr
            Dim adrClass As New AdressenClass
            For Each beteiligter As clsAktenbeteiligter In Akte.Beteiligte
                Dim adr As New Adresse
                ' Loads each participant's address by its number; only addresses with electronic
                ' delivery become recipients.
                adrClass.GetAdresse(beteiligter.lAdressnummer.ToString, adr, "", "", True, True)
                If adr.Zustellung = [Enum].enZustellungsart.elektronisch Then
                    _adrRecipients.Add(adr)
                    _tracer.logInfo("Empf: {0}, Name: {1}", adr.Nr, adr.Nach_Vorname)
                End If
            Next
            Akte = Nothing

        Catch ex As Exception
            _tracer.logErr("Akte: {0}, Empfängeranzahl: {1}", aktenNr.Akte, _adrRecipients.Count)
            _tracer.logErr(ex)
        Finally
            _tracer.funcOut("Akte: {0}, Empfängeranzahl: {1}", aktenNr.Akte, _adrRecipients.Count)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Liefert True fall das Mandantenportal aktiv ist.
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property isEMandantenAkteActive As Boolean
        Get
            ' Cached for the whole process: 0 means unread, 1 inactive, 2 active. Later changes to
            ' the setting are not seen until restart.
            Static eMandanteAkteIsActive As Short = 0

            If eMandanteAkteIsActive = 0 Then
                If galvolin.common.ramain.RARuntime.Instance.RADat(695).Contains("D") Then
                    eMandanteAkteIsActive = 2
                Else
                    eMandanteAkteIsActive = 1
                End If
            End If
            Return eMandanteAkteIsActive = 2
        End Get
    End Property

    Public ReadOnly Property TheAkte As dms.Data.Aktennummer
        Get
            Return _aktenNr
        End Get
    End Property

    ''' <summary>
    ''' Besagt, ob mindestens ein elektronischer Empfänger vorhanden ist
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HasAnyReciepient As Boolean
        Get
            ' Also False when init failed before the list was created.
            Return _adrRecipients IsNot Nothing AndAlso _adrRecipients.Count > 0
        End Get
    End Property
    ''' <summary>
    ''' May be Nothing when init failed before the list was created.
    ''' </summary>
    Public ReadOnly Property TheMandantRecepientList As IEnumerable(Of Adresse)
        Get
            Return _adrRecipients
        End Get
    End Property

    ''' <summary>
    ''' Setzt alle optionalen Parameter wieder auf Null zurück
    ''' </summary>
    Public Sub resetAllExtendedSendParam()
        _dicExtendedParam.Clear()
    End Sub

    ''' <summary>
    ''' Setzt, resettet oder ändert einen benannten, optionalen Parameter, welcher zur Vervollständigung 
    ''' des zu sendenden Objektes dienen kann:
    ''' ParentDocumentName = DocName des Parent-ClientDocuments
    ''' ParentId = DocID des Parent-ClientDocuments 
    ''' </summary>
    ''' <param name="sParamName"></param>
    ''' <param name="paramValue">Null = Reset des Parameter</param>
    ''' <returns>Der vorherige Parameterwert</returns>
    Public Function setExtendedSendParam(ByVal sParamName As String, ByVal paramValue As String) As String
        Dim paramVal As String = Nothing
        If _dicExtendedParam.ContainsKey(sParamName) Then
            paramVal = _dicExtendedParam(sParamName)
            _dicExtendedParam.Remove(sParamName)
        End If
        If paramValue IsNot Nothing Then
            _dicExtendedParam.Add(sParamName, paramValue)
        End If
        Return paramVal
    End Function

    ''' <summary>
    ''' Liefert, wenn vorhanden, den aktuellen Wert des übergebenen Parameternames
    ''' </summary>
    ''' <param name="sParamName">Parametername: z.B. ParentId oder ParentDocumentName</param>
    ''' <returns></returns>
    Public Function getExtendedSendParam(ByVal sParamName As String) As String
        Dim paramVal As String = Nothing
        If _dicExtendedParam.ContainsKey(sParamName) Then
            paramVal = _dicExtendedParam(sParamName)
        End If
        Return paramVal
    End Function

    ''' <summary>
    ''' The values stay in effect for every later send until reset or changed. Both fields are
    ''' overwritten on each send.
    ''' </summary>
    Private Sub fillExtendedParam(ByVal omkDoc As Selvolio.Rmo.OnlineMandantenportal.Interface.Data.Document)
        omkDoc.ParentDocumentName = getExtendedSendParam("ParentDocumentName").RANoNothing
        omkDoc.ParentId = getExtendedSendParam("ParentId").RANoNothing
    End Sub


    ''' <summary>
    ''' Sendet die Akte mit dem Datei und mit dem übergebenen DocID. Die Empfänger werden
    ''' aus den Aktendaten eruiert. Damit kann nur an alle Empfänger der Akte gesendet werden.
    ''' einzelnen gesendet werden. 
    ''' </summary>
    ''' <param name="sFile">Die Datei, die gesendet werden soll</param>
    ''' <param name="sID">Die Dokumenten-ID. Laut Spec nur an einzelne Empfänger verwendbar. Beim
    ''' Senden eines Dokumentes an alle Mandanten der Akte keine Relevanz.</param>
    ''' <param name="sBemerkung">Der Titel des Dokuments. Wird leider zur Uebertragung benötigt. Zeigt aber
    ''' im Mandantenportal keine Wirkung. Hier wird als Default der Filename verwendet.</param>
    ''' <returns>True, wenn die Daten uebertragen wurden. (noch nicht angekommen!!)</returns>
    Public Function sendFile(ByVal sFile As String, ByVal sID As String, ByVal sBemerkung As String) As Boolean
        Dim bOK As Boolean = False
        Try
            _tracer.funcIn("File: {0}, DocID: {1}, DocName: {2}", sFile, sID, sBemerkung)
            If Not HasAnyReciepient Then
                Return False
            End If
            ' A given title gets the file's extension appended, so "Brief" with "a.pdf" becomes
            ' "Brief.pdf".
            If String.IsNullOrEmpty(sBemerkung) Then
                sBemerkung = IO.Path.GetFileName(sFile)
            Else
                sBemerkung = String.Concat(sBemerkung.RANoNothing(), IO.Path.GetExtension(sFile))
            End If
            ' The whole file is held in memory and Base64 grows it by a third: a 3 MB file becomes
            ' about 4 MB of text.
            Dim sDocContent As String = Convert.ToBase64String(IO.File.ReadAllBytes(sFile))
            Dim sDocID As String = sID

            ' The same Document instance is sent to all recipients.
            Dim omkDoc = New Selvolio.Rmo.OnlineMandantenportal.Interface.Data.Document(sDocID, _aktenNr.Akte, sBemerkung, sDocContent)
            fillExtendedParam(omkDoc)
            _tracer.logInfo("ParentDocID: {0}, ParentDocName: {1}", omkDoc.ParentId, omkDoc.ParentDocumentName)
            ' Starts True so a single refusal in the loop turns the result False.
            bOK = True

            Dim MandantDispatcher As New RmoOnlineMandantenportalClient()
            For Each adr As Adresse In _adrRecipients
                Dim bResult As Boolean = MandantDispatcher.AddCustomerClientDocument(adr.Nr, omkDoc) IsNot Nothing
                _tracer.logInfo("DocID: {0}, ParentDocID: {1}, Gesendet an: {2}, Result: {3}", omkDoc.Id, omkDoc.ParentId, adr.Nr, bResult)
                bOK = bOK And bResult
            Next
        Catch ex As Exception
            _tracer.logErr("File: {0}, ID: {1}, DocName: {2}, Result: {3}", sFile, sID, sBemerkung, bOK)
            _tracer.logErr(ex)
            ' Logged and rethrown. Recipients reached before the failure keep the document.
            Throw
        Finally
            _tracer.funcOut("File: {0}, ID: {1}, DocName: {2}, Result: {3}", sFile, sID, sBemerkung, bOK)
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' Sendet die angegebene Datei/File mit der übergebenen DocID 
    ''' an den übergebenen Empfänger.
    ''' </summary>
    ''' <param name="sRAMAdrNr">Die RAMAdressenummer des Adressaten</param>
    ''' <param name="sFile">Der Dateiname</param>
    ''' <param name="sID">Die DokID, unter der das Dokument empfangen werden soll</param>
    ''' <param name="sBemerkung">Die Bemerkung zum Dokument</param>
    ''' <returns></returns>
    Public Function sendFileTo(ByVal sRAMAdrNr As String, ByVal sFile As String, ByVal sID As String, ByVal sBemerkung As String) As Boolean
        Dim bOK As Boolean = False
        Try
            _tracer.funcIn("File: {0}, DocID: {1}, DocName: {2}", sFile, sID, sBemerkung)
            If String.IsNullOrEmpty(sBemerkung) Then
                sBemerkung = IO.Path.GetFileName(sFile)
            Else
                sBemerkung = sBemerkung.RANoNothing() + IO.Path.GetExtension(sFile)
            End If
            Dim sDocContent As String = Convert.ToBase64String(IO.File.ReadAllBytes(sFile))
            bOK = sendBase64FileContentTo(sRAMAdrNr, sDocContent, sID, sBemerkung)
        Catch ex As Exception
            ' Rethrown without logging here, and funcOut is skipped when an exception leaves this
            ' method.
            Throw
        End Try
        _tracer.funcOut("File: {0}, ID: {1}, DocName: {2}, Result: {3}", sFile, sID, sBemerkung, bOK)
        Return bOK
    End Function

    ''' <summary>
    ''' Sendet den übergebenen base64File-INHALT mit der übergebenen DocID 
    ''' an den übergebenen Empfänger.
    ''' </summary>
    ''' <param name="sRAMAdrNr">Die Adressennummer des Adressaten</param>
    ''' <param name="sBase64FileContent">Der base64-String des Dateiinhaltes in DocContent</param>
    ''' <param name="sID">Die DocID, unter der das Dokument empfangen werden soll.</param>
    ''' <param name="sBemerkung">Die mitzugebene Bemerkung zum Dokument</param>
    ''' <returns></returns>
    Public Function sendBase64FileContentTo(ByVal sRAMAdrNr As String, ByRef sBase64FileContent As String, ByVal sID As String, ByVal sBemerkung As String) As Boolean
        Dim bOK As Boolean = False
        Try
            _tracer.funcIn("Empf: {0}, DocID: {1}, DocName: {2}", sRAMAdrNr, sID, sBemerkung)
            ' A new portal client is created for each call.
            Dim MandantDispatcher As New RmoOnlineMandantenportalClient()

            Dim sDocID As String = sID

            Dim omkDoc = New Selvolio.Rmo.OnlineMandantenportal.Interface.Data.Document(sDocID, _aktenNr.Akte, sBemerkung, sBase64FileContent)
            fillExtendedParam(omkDoc)
            _tracer.logInfo("ParentDocID: {0}, ParentDocName: {1}", omkDoc.ParentId, omkDoc.ParentDocumentName)

            bOK = MandantDispatcher.AddCustomerClientDocument(sRAMAdrNr, omkDoc) IsNot Nothing
        Catch ex As Exception
            _tracer.logErr("Empf: {0}, ID: {1}, DocName: {2}, Result: {3}", sRAMAdrNr, sID, sBemerkung, bOK)
            _tracer.logErr(ex)
            Throw
        Finally
            _tracer.funcOut("Empf: {0}, ID: {1}, DocName: {2}, Result: {3}", sRAMAdrNr, sID, sBemerkung, bOK)
        End Try

        Return bOK
    End Function
End Class
