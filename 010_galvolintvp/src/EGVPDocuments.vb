' Collects the documents of one case file (Akte) for EGVP sending. Fill or GetEAkteDocuments
' queries the DMS by the file number given as first argument. Each stores the document type, the
' result list, the optional document number and the parsed file number in fields, and Show reads
' only those fields. For the two E-Akte types, Show opens a selection dialog over the stored list
' and adds each chosen document to this BindingList. For any other type it joins the items already
' in the list into the shared CommandString and opens frmDocuments, so a query must run before
' Show for E-Akte dialogs to list documents.
Imports galvolin.bu.dms

Public Class EGVPDocuments
    Inherits System.ComponentModel.BindingList(Of clsEGVPDocument)

    Private mDocumentType As DocumentType
    ''' <summary>
    ''' Starts as an empty list, so a Show call before any query fills the grid with no rows instead
    ''' of passing Nothing.
    ''' </summary>
    Dim mDocuments As galvolin.bu.dms.Data.DMSDocumentList = New galvolin.bu.dms.Data.DMSDocumentList
    ''' <summary>
    ''' Document number from the optional second argument, handed to the dialog as DocumentNr; it is
    ''' 0 when no second argument was given.
    ''' </summary>
    Dim mDocumentNr As Integer
    ''' <summary>
    ''' Initialised so Show can read .Akte before any query has run.
    ''' </summary>
    Dim mAktennummer As New galvolin.bu.dms.Data.Aktennummer("")

    ''' <summary>
    ''' Returns the number of documents found. It returns 1 when Val of the first argument is 0
    ''' (e.g. "0" or "abc"; Val("12a") gives 12). It returns 0 when no argument was given or when an
    ''' exception was caught before a count was assigned. Errors and empty results are reported in
    ''' message boxes and not thrown.
    ''' </summary>
    Public Function Fill(docType As DocumentType, ByVal ParamArray args As Object()) As Integer
        If ((args IsNot Nothing) AndAlso (args.Count > 0)) Then
            Try
                Me.mDocumentType = docType
                ' mDocumentType is already set at this point, so an invalid number still changes
                ' the type Show will use while the previous documents stay stored; Finally still
                ' resets the cursor.
                If Val(args(0)) = 0 Then Return 1

                Cursor.Current = Cursors.WaitCursor

                ' Neue Version für neue E-Akte_V3
                Dim DMSAktenNummer As New galvolin.bu.dms.Data.Aktennummer(New galvolin.bu.dms.Data.Aktennummer((args(0)).ToString))

                Using documents = New galvolin.bu.dms.Data.DMSDocumentList

                    Fill = documents.QueryDocuments(DMSAktenNummer)
                    ' Val returns a Double that is narrowed to Integer here; with args ("12345",
                    ' "7") DocumentNr becomes 7.
                    mDocumentNr = If(args.Count > 1, Val(args(1)), 0)
                    ' The fields are assigned only after QueryDocuments returns, so an exception
                    ' there leaves the list, document number and file number from the previous
                    ' call.
                    mDocuments = documents
                    mAktennummer = DMSAktenNummer

                End Using

                ' Only a zero count produces this notice; a positive count is returned silently.
                If Fill = 0 Then
                    MsgBox("Keine Dokumente zur Akte " & CStr(args(0)) & " gefunden.", MsgBoxStyle.Information, "Dokumente aus E-Akte")
                End If
            Catch ex As Exception
                MsgBox("Fehler:" & ex.Message, MsgBoxStyle.OkOnly, "Fehler")
            Finally
                Cursor.Current = Cursors.Default
            End Try
        Else
            MsgBox("Es wurde keine Aktennummer übergeben.", MsgBoxStyle.Information, "Dokumente aus E-Akte")
        End If
    End Function
    ''' <summary>
    ''' Same contract and return values as Fill, but it queries in DMSModes.Akte mode with no user.
    ''' On an empty result it replaces the stored list with a new empty one, so Show cannot display
    ''' documents from an earlier query.
    ''' </summary>
    Public Function GetEAkteDocuments(docType As DocumentType, ByVal ParamArray args As Object()) As Integer
        If ((args IsNot Nothing) AndAlso (args.Count > 0)) Then
            Try
                Me.mDocumentType = docType
                ' Neue Version für neue E-Akte_V3
                Dim DMSAktenNummer As New galvolin.bu.dms.Data.Aktennummer(New galvolin.bu.dms.Data.Aktennummer((args(0)).ToString))

                If Val(args(0)) = 0 Then
                    GetEAkteDocuments = 1
                Else
                    Cursor.Current = Cursors.WaitCursor
                    Dim DMSDocuments As galvolin.bu.dms.Data.DMSDocumentList = New galvolin.bu.dms.Data.DMSDocumentList
                    Dim user As String = Nothing
                    GetEAkteDocuments = DMSDocuments.QueryDocuments(galvolin.bu.dms.DMSModes.Akte, New galvolin.bu.dms.Data.Aktennummer((args(0)).ToString), user)

                    If GetEAkteDocuments > 0 Then

                        mDocuments = DMSDocuments

                    Else
                        mDocuments = New galvolin.bu.dms.Data.DMSDocumentList
                        MsgBox("Keine Dokumente zur Akte " & CStr(args(0)) & " gefunden.", MsgBoxStyle.Information, "Dokumente aus E-Akte")
                    End If

                    ' Reset to 0 when no second argument is given, so a number from an earlier
                    ' call does not carry over.
                    mDocumentNr = If(args.Count > 1, Val(args(1)), 0)
                End If
                ' Assigned even when Val of the number was 0, unlike in Fill, so Show then
                ' displays this file number together with the previously stored documents.
                mAktennummer = DMSAktenNummer
            Catch ex As Exception
                MsgBox("Fehler:" & ex.Message, MsgBoxStyle.OkOnly, "Fehler")
            Finally
                Cursor.Current = Cursors.Default
            End Try
        Else
            MsgBox("Es wurde keine Aktennummer übergeben.", MsgBoxStyle.Information, "Dokumente aus E-Akte")
        End If
    End Function
    ''' <summary>
    ''' bShowCheckboxPDF is passed only to the two E-Akte dialogs; the final branch ignores it.
    ''' </summary>
    Public Sub Show(Optional bShowCheckboxPDF As Boolean = False)
        If mDocumentType = DocumentType.EAkte Then
            Using fEAkte = New frmEAkte

                fEAkte.ShowCheckboxPDF = bShowCheckboxPDF
                fEAkte.Aktennummer = mAktennummer.Akte
                fEAkte.Text = "Auswahl E-Akte"

                With fEAkte
                    .DocumentNr = mDocumentNr
                    .FillGridWithDocuments(mDocuments)

                    If (.ShowDialog() = DialogResult.OK) Then
                        ' Each selected document is appended with Add, so bound controls receive
                        ' one ListChanged per item. Items from earlier Show calls remain, and a
                        ' document selected again is added again.
                        fEAkte.SelectedDocuments.ForEach(Sub(doc) Me.Add(doc))
                    Else
                        ' Cancelling clears the shared FileEGVP but leaves this list unchanged.
                        FileEGVP = String.Empty
                    End If

                    fEAkte.SelectedDocuments.Clear()
                End With
            End Using
        ElseIf mDocumentType = DocumentType.EAkte3 Then
            ' Same flow as the EAkte branch, using the frmEAkte3 form.
            Using fEAkte = New frmEAkte3
                fEAkte.ShowCheckboxPDF = bShowCheckboxPDF

                fEAkte.Aktennummer = mAktennummer.Akte
                fEAkte.Text = "Auswahl E-Akte"

                With fEAkte
                    .DocumentNr = mDocumentNr
                    .FillGridWithDocuments(mDocuments)

                    If (.ShowDialog() = DialogResult.OK) Then
                        fEAkte.SelectedDocuments.ForEach(Sub(doc) Me.Add(doc))
                    Else
                        FileEGVP = String.Empty
                    End If

                    fEAkte.SelectedDocuments.Clear()
                End With
            End Using
        Else
            Dim strAkte As String = String.Empty
            Dim lngAdNr As Integer
            Dim strFullName As String = String.Empty
            Dim strBezeichnung As String = String.Empty
            ' File number and address come from the last item only, while names and descriptions
            ' are joined with "|" in list order. An empty list yields an empty Akte, Datei and
            ' Bezeichnung with Adresse=0.
            For Each doc In Me
                strAkte = doc.AktenNr
                lngAdNr = doc.AdressNr
                strFullName = strFullName & IIf(Len(strFullName) > 0, "|", "") & doc.FullName
                ' Pipes are removed from each description so the "|" separator splits it back
                ' correctly; FullName is joined unchanged.
                strBezeichnung = strBezeichnung & IIf(Len(strBezeichnung) > 0, "|", "") & Replace(doc.Bezeichnung, "|", "")
            Next
            Using fEGVP As New frmDocuments
                ' With two items of file "123", address 5, names a.pdf and b.pdf and descriptions
                ' X and Y, this yields "Akte=123;Adresse=5;Datei=a.pdf|b.pdf;Bezeichnung=X|Y". It
                ' is set before the dialog is shown.
                CommandString = "Akte=" & strAkte & ";" & "Adresse=" & lngAdNr & ";" & "Datei=" & strFullName & ";" & "Bezeichnung=" & strBezeichnung
                With fEGVP.EGVP1
                    .ShowAkte = False
                    ' The five GridColumnType values are combined with Or into one value and
                    ' passed to the control as an Integer.
                    .GridColumns = CInt(GridColumnType.Datei Or GridColumnType.Bemerkung Or GridColumnType.Druck Or GridColumnType.Kopien Or GridColumnType.Datum)
                End With
                fEGVP.ShowDialog()
            End Using
        End If

    End Sub
End Class


''' <summary>
''' Serializable data record for one file to send. The parameterless constructor allows creating an
''' empty item and setting its properties afterwards.
''' </summary>
<Serializable()> _
Public Class EGVPDocumentsItem
    Public Sub New()
    End Sub
    ''' <summary>
    ''' PDFpur and PDFwStamp are set to Nothing explicitly; AnzahlSeiten stays 0 and Dateiname stays
    ''' empty until they are assigned.
    ''' </summary>
    Public Sub New(ByVal filePath As String, ByVal bemerkung As String, ByVal druckZiel As DruckZiel, ByVal kopien As String, ByVal signieren As Boolean)
        Me.FilePath = filePath
        Me.Bemerkung = bemerkung
        Me.Druckziel = druckZiel
        Me.Kopien = kopien
        Me.Signieren = signieren
        Me.PDFpur = Nothing
        Me.PDFwStamp = Nothing
    End Sub

    Private mFilePath As String = String.Empty
    Private mBemerkung As String = String.Empty
    Private mDruckZiel As DruckZiel
    ''' <summary>
    ''' The copy count is held as text and stored without parsing or range checks.
    ''' </summary>
    Private mKopien As String = String.Empty
    Private mSignierung As Boolean = False
    ''' <summary>
    ''' Unlike the other strings, these two start as Nothing, so readers must allow for Nothing when
    ''' they were never set.
    ''' </summary>
    Private mPDFpur As String
    Private mPDFwStamp As String
    Private mAnzahlSeiten As Integer
    Private mDateiname As String = String.Empty

    Public Property FilePath() As String
        Get
            Return mFilePath
        End Get
        Set(ByVal value As String)
            mFilePath = value
        End Set
    End Property
    Public Property Bemerkung() As String
        Get
            Return mBemerkung
        End Get
        Set(ByVal value As String)
            mBemerkung = value
        End Set
    End Property
    Public Property Druckziel() As DruckZiel
        Get
            Return mDruckZiel
        End Get
        Set(ByVal value As DruckZiel)
            mDruckZiel = value
        End Set
    End Property
    Public Property Kopien() As String
        Get
            Return mKopien
        End Get
        Set(ByVal value As String)
            mKopien = value
        End Set
    End Property
    Public Property Signieren() As Boolean
        Get
            Return mSignierung
        End Get
        Set(ByVal value As Boolean)
            mSignierung = value
        End Set
    End Property
    Public Property PDFpur() As String
        Get
            Return mPDFpur
        End Get
        Set(ByVal value As String)
            mPDFpur = value
        End Set
    End Property

    Public Property PDFwStamp() As String
        Get
            Return mPDFwStamp
        End Get
        Set(ByVal value As String)
            mPDFwStamp = value
        End Set
    End Property
    Public Property AnzahlSeiten() As Integer
        Get
            Return mAnzahlSeiten
        End Get
        Set(ByVal value As Integer)
            mAnzahlSeiten = value
        End Set
    End Property

    Public Property Dateiname() As String
        Get
            Return mDateiname
        End Get
        Set(ByVal value As String)
            mDateiname = value
        End Set
    End Property
End Class
''' <summary>
''' Holds one attachment's grid display name, full path and message date as plain read/write
''' properties.
''' </summary>
Friend Class EGVPFileInfo
    ''' <summary>
    ''' Dateiname der wie auf dem Grid angezeigt wird
    ''' </summary>
    ''' <remarks></remarks>
    Private mFileNameOnGridColumn As String = String.Empty

    ''' <summary>
    ''' Der komplette Pfad zur Datei
    ''' </summary>
    ''' <remarks></remarks>
    Private mFilePath As String = String.Empty

    ''' <summary>
    ''' Das Datum der Messagedatei zu diesem Attachment
    ''' </summary>
    ''' <remarks></remarks>
    Private mDatum As DateTime = DateTime.MinValue
    Public Property FileNameOnGridColumn() As String
        Get
            Return mFileNameOnGridColumn
        End Get
        Set(ByVal value As String)
            mFileNameOnGridColumn = value
        End Set
    End Property
    Public Property FilePath() As String
        Get
            Return mFilePath
        End Get
        Set(ByVal value As String)
            mFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Reads DateTime.MinValue until a date is assigned, so a date that was never set can be
    ''' detected by comparing with MinValue.
    ''' </summary>
    Public Property Datum() As DateTime
        Get
            Return mDatum
        End Get
        Set(ByVal value As DateTime)
            mDatum = value
        End Set
    End Property

End Class
