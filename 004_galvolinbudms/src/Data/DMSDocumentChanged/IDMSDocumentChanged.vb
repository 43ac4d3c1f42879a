' Defines the XML request files that ask for an Akte to be filed or reactivated, plus handlers
' that react to document changes. AktenAblageCallbackBase builds a file name from the Akte and its
' short data pool and places it in the archive's requests folder. actualize, Serialize and
' clearRequests create, replace or delete these files by searching that folder for the name.
' AktenReaktivierungCallbackBase reuses this machinery with its own prefix and extension. Each
' IDMSDocumentChanged class handles one kind of change: removing notes or Verfügungen of deleted
' documents, TextView logging, passing the trust setting to attachments, instant messages, and
' notifying the Akte of deletions.
Imports System.IO
Imports System.Xml.Serialization
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain
Imports rm.Textview.Data

Namespace Data.DMSDocumentChanged
''' <summary>
''' Anforderung zur Reaktivierung einer Akte.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
<XmlRoot("AktenReaktivierungCallback")> _
Public Class AktenReaktivierungCallbackBase
	Inherits AktenAblageCallbackBase

	''' <summary>
	''' Prefix and extension that set reactivation requests apart from filing requests; both kinds
	''' land in the same requests folder, since GetDefaultFilename is inherited.
	''' </summary>
	Private Shared _TheFilePrefix As String = "Aktenreaktivierung"
	Private Shared _TheExtension As String = ".aktenreaktivierung"

	Sub New()
		FileExtension = TheExtension
	End Sub

	Sub New(aktenNr As Aktennummer)
		' Replaces the Akte the base constructor prepared, so the pool set there from sPoolPath is
		' dropped and names use aktenNr's own Datenpool.
		_Akte = aktenNr
		FileExtension = TheExtension
	End Sub

	Public Shared ReadOnly Property TheFilePrefix As String
		Get
			Return _TheFilePrefix
		End Get
	End Property

	Public Shared ReadOnly Property TheExtension As String
		Get
			Return _TheExtension
		End Get
	End Property

	Public Overrides ReadOnly Property TheFilenameOnly As String

        Get
            Dim filenameFormat As String
            ' Example: pool "P1", Nummer 42 and UnterAkte 1 give
            ' "Aktenreaktivierung.P1.<Jahrgang4>.000042.001". With an empty pool the pool segment
            ' is left out.
            If Len(ShortDatenpool) > 0 Then
                filenameFormat = TheFilePrefix + ".{3}.{0}.{1}.{2}"
            Else
                filenameFormat = TheFilePrefix + ".{0}.{1}.{2}"
            End If
            Return String.Format(filenameFormat, _Akte.Jahrgang4, _Akte.Nummer.ToString("000000"), _Akte.UnterAkte.ToString("000"), ShortDatenpool)
        End Get

	End Property

End Class

''' <summary>
''' Anforderung zur Ablage einer Akte.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
<XmlRoot("AktenAblageCallback")> _
Public Class AktenAblageCallbackBase
	Implements ICallback

	''' <summary>
	''' Backing Akte for every derived name. ShortDatenpool and Aktennummer read and write through
	''' it, and those are the members XML deserialization fills, since TheAkte is ignored.
	''' </summary>
	Protected _Akte As Aktennummer = New Aktennummer

	Property ShortDatenpool As String
		Get
			' Strips separator characters, so a pool stored as "\" reads back as empty where the
			' separator is a backslash, and the name then has no pool segment.
			Return _Akte.Datenpool.Replace(IO.Path.DirectorySeparatorChar, String.Empty)
		End Get
		Set(ByVal value As String)
			' Empty input is stored as "\", which the getter turns back into an empty string where
			' the separator is a backslash.
			If String.IsNullOrEmpty(value) Then
				value = "\"
			End If
			_Akte.Datenpool = value
		End Set
	End Property

	Property Aktennummer As String
		Get
			Return _Akte.Akte
		End Get
		Set(ByVal value As String)
			_Akte.Akte = value
		End Set
	End Property

	Property CallBackCreator() As CallBackCreator = New CallBackCreator() Implements ICallback.CallBackCreator

	Public Sub CleanUp() Implements ICallback.CleanUp
	End Sub

	Property FileExtension() As String Implements ICallback.FileExtension

	Private Shared _sExclusiveSubDirName As String = "aktualisierung"

	''' <summary>
	''' Recomputed from the default data source on every read, which opens and disposes a data
	''' source each time. Assigned values are discarded.
	''' </summary>
	Property FileName() As String Implements ICallback.FileName
		Get
			Return GetDefaultFilename()
		End Get
		Set(value As String)
			'gibts nicht
		End Set
	End Property

	ReadOnly Property ID() As String Implements ICallback.ID
		Get
			Return TheFilenameOnly
		End Get
	End Property

	''' <summary>
	''' Example: pool "P1", Nummer 42 and UnterAkte 1 give
	''' "Aktenablage.P1.&lt;Jahrgang4&gt;.000042.001"; {3} comes first, so the pool leads. This
	''' string is also the ID, so it decides which files the request searches match.
	''' </summary>
	Overridable ReadOnly Property TheFilenameOnly As String

        Get
            Dim filenameFormat As String
            If Len(ShortDatenpool) > 0 Then
                filenameFormat = "Aktenablage.{3}.{0}.{1}.{2}"
            Else
                filenameFormat = "Aktenablage.{0}.{1}.{2}"
            End If
            Return String.Format(filenameFormat, _Akte.Jahrgang4, _Akte.Nummer.ToString("000000"), _Akte.UnterAkte.ToString("000"), ShortDatenpool)
        End Get

	End Property

	Overridable Function Invoke() As Boolean Implements ICallback.Invoke
		Return False
	End Function

	Sub Serialize(ByVal file As String) Implements ICallback.Serialize
		XMLFileSerialization.SerializeType(Of AktenAblageCallbackBase)(Me, file)
	End Sub

	Shared Function ExistsAnyRequest(Aktennummer As Aktennummer) As Boolean
		Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
			Return ExistsAnyRequest(ds, Aktennummer)
		End Using
	End Function


	''' <summary>
	''' The shared helpers wrap the given Akte in a temporary filing request, so names always use
	''' ".aktenablage" and the passed Akte's Datenpool.
	''' </summary>
	Shared Function ExistsAnyRequest(ByVal ds As DMSDocumentDataSourceBase, Aktennummer As Aktennummer) As Boolean
		Dim acbb As AktenAblageCallbackBase = New AktenAblageCallbackBase
		acbb._Akte = Aktennummer
		Return acbb.ExistsAnyRequest(ds)
	End Function

	Shared Sub actualizeAktenAblage(ByVal ds As DMSDocumentDataSourceBase, Aktennummer As Aktennummer, bRecreateIfNecessary As Boolean)
		Dim acbb As AktenAblageCallbackBase = New AktenAblageCallbackBase
		acbb._Akte = Aktennummer
		acbb.actualize(ds, bRecreateIfNecessary)
	End Sub

	Shared Sub Serialize(Aktennummer As Aktennummer)
		Dim acbb As AktenAblageCallbackBase = New AktenAblageCallbackBase
		acbb._Akte = Aktennummer
		acbb.Serialize()
	End Sub
	''' <summary>
	''' Only writes a request when none exists. Unlike the overload that takes a data source, it
	''' never replaces one.
	''' </summary>
	Shared Sub actualizeAktenAblage(Aktennummer As Aktennummer)
		Serialize(Aktennummer)
	End Sub

	Function GetDefaultFilename() As String
		Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
			Return GetDefaultFilename(ds)
		End Using
	End Function

	Sub New()

		FileExtension = ".aktenablage"

		ShortDatenpool = Main.GetShortPool(RARuntime.Instance.RAPlatz.sPoolPath).Replace(IO.Path.DirectorySeparatorChar, String.Empty)

	End Sub


	<XmlIgnore()> Overridable Property TheAkte As Aktennummer
		Get
			Return _Akte
		End Get
		Set(value As Aktennummer)
			_Akte = value
		End Set
	End Property

	Overridable Function GetDefaultFilename(ByVal ds As DMSDocumentDataSourceBase) As String
		' Example:
		' <DMSArchivPath>\<DataArchivRelativeSubDir>\requests\Aktenablage.P1.<Jahrgang4>.000042.001.aktenablage.
		Dim Ret As String = _
			ds.DMSArchivPath.CombinePath(ds.DataArchivRelativeSubDir).CombinePath("requests").CombinePath((ID & FileExtension))
		Return Ret
	End Function

	Overridable Function ExistsAnyRequest() As Boolean
		Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
			Return Me.ExistsAnyRequest(ds)
		End Using
	End Function

	Overridable Function ExistsAnyRequest(ByVal ds As DMSDocumentDataSourceBase) As Boolean
		' Creates the requests folder if it is missing, so GetFiles works on a fresh archive. The
		' trailing ".*" in the pattern catches suffixed variants such as the ".flg" marker that
		' actualize looks for.
		Dim sDir As String = Path.GetDirectoryName(GetDefaultFilename(ds))
		If Not Directory.Exists(sDir) Then
			Directory.CreateDirectory(sDir)
		End If

		Dim sSearch As String = _
			"*" & ID & FileExtension & ".*"

		Return _
			Not Directory.GetFiles(sDir, sSearch).IsNullOrEmpty()
	End Function

	Overridable Sub actualize()
		Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
			actualize(ds, True)
		End Using
	End Sub

	Overridable Sub actualize(ByVal ds As DMSDocumentDataSourceBase, bRecreateIfNecessary As Boolean)
		Dim sFilename As String = _
			GetDefaultFilename(ds)
		Dim sDir As String = Path.GetDirectoryName(sFilename)
		If Not Directory.Exists(sDir) Then
			Directory.CreateDirectory(sDir)
		End If

		' Check for existing requests       
		Dim sSearch As String = _
		   "*" & ID & FileExtension & ".*"

		' No match writes a new request. Matches, with bRecreateIfNecessary set and a ".flg" file
		' present, delete every match and write a fresh request. Matches without the flag, or with
		' bRecreateIfNecessary False, leave the folder unchanged.
		Dim aFiles() As String = Directory.GetFiles(sDir, sSearch)

		If bRecreateIfNecessary AndAlso Not aFiles.IsNullOrEmpty Then
			'Check for Flag
			sSearch = _
			   "*" & ID & FileExtension & ".flg"
			If Not Directory.GetFiles(sDir, sSearch).IsNullOrEmpty Then
				'Kill it, if erworfen
				For Each sKillMe As String In aFiles
					' Every matched file is removed, the flag included, so the fresh request
					' starts without one.
					galvolin.common.[out].General.FileSystem.KillFile(sKillMe, False)
				Next
				'und jetzt neu Serialisieren
				Serialize(sFilename)

			End If

		ElseIf aFiles.IsNullOrEmpty Then
			Serialize(sFilename)
		End If

	End Sub
	Overridable Sub Serialize()
		Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
			Dim sFilename As String = GetDefaultFilename(ds)
			Dim sDir As String = Path.GetDirectoryName(sFilename)
			If Not Directory.Exists(sDir) Then
				Directory.CreateDirectory(sDir)
			End If

			' Check for existing requests       
			Dim sSearch As String = _
			   "*" & ID & FileExtension

			' This pattern has no trailing ".*", unlike the other searches, so it looks only for
			' names ending in the request name itself.
			Dim aFiles() As String = Directory.GetFiles(sDir, sSearch)

			If aFiles.IsNullOrEmpty() Then
				'Neu serialisieren
				Serialize(sFilename)
			End If
		End Using
	End Sub

	Overridable Sub clearRequests()
		' Deletes every file matching the request pattern, flag included. All exceptions are
		' swallowed, so a failed cleanup leaves files behind without notice.
		Try
			Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
				Dim sFilename As String = GetDefaultFilename(ds)
				Dim sDir As String = Path.GetDirectoryName(sFilename)
				If Not Directory.Exists(sDir) Then
					Directory.CreateDirectory(sDir)
				End If

				' Check for existing requests       
				Dim sSearch As String = _
				   "*" & ID & FileExtension & ".*"

				Dim filenames As String() = Directory.GetFiles(sDir, sSearch)
				For Each sName As String In filenames
					Tools.KillFileSilentlyEvenOnProcessEnd(sName)
				Next

			End Using
		Catch ex As Exception
			'Nix
		End Try
	End Sub

End Class

Friend Class DeleteAllNotizen
	Implements IDMSDocumentChanged

#Region "Konstruktor"
	''' <summary>
	''' Default-Konstrukor
	''' </summary>
	Public Sub New()
	End Sub

#End Region

	''' <summary>
	''' Löscht die Notizen eines gelöschten Dokuments
	''' </summary>
	Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
		' Runs only for a deletion: either the change sets Deleted on a document that was not
		' deleted, or there is no after-state and the before-state is already marked deleted.
		' Edits, restores and new records do nothing. The DMSDocument is built from the
		' before-state because the after-state may be Nothing.
		Dim bCanRun As Boolean = False

		If docBeforeChange IsNot Nothing AndAlso docAfterChange IsNot Nothing Then
			' Bei bestehendem Dokument prüfen, ob es gelöscht werden soll
			If docAfterChange.Deleted AndAlso Not docBeforeChange.Deleted Then
				bCanRun = True
			End If
		ElseIf docAfterChange Is Nothing AndAlso docBeforeChange IsNot Nothing AndAlso docBeforeChange.Deleted Then
			'Dokument ohne neuen Stand, das bereits als gelöscht markiert ist
			bCanRun = True
		End If

		If bCanRun Then
			Using _Doc As DMSDocument = New DMSDocument(ds, docBeforeChange)
				' Löschen!
				DeleteNotizen(_Doc)
			End Using
		End If
	End Sub

	Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
		'Nix
	End Sub

	Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
		'Nix
	End Sub

	''' <summary>
	''' Löschen der bestehenden Notizen
	''' </summary>
	''' <param name="doc"></param>
	Private Sub DeleteNotizen(ByVal doc As DMSDocument)

		' Each note is opened on the document's data source and deleted one by one; an empty or
		' null result deletes nothing.
		Dim notizen = doc.QueryNotizen()

		If Not notizen.IsNullOrEmpty() Then
			For Each notiz In notizen
				Using _NotizDoc As New DMSDocumentNotiz(doc.DataSource, notiz)
					_NotizDoc.Delete()
				End Using
			Next
		End If

	End Sub

End Class


Friend Class DeleteAllVerfügungen
	Implements IDMSDocumentChanged

#Region "Konstruktor"
	''' <summary>
	''' Default-Konstrukor
	''' </summary>
	Public Sub New()
	End Sub

#End Region

	''' <summary>
	''' Löscht die Verfügungen eines gelöschten Dokuments
	''' </summary>
	Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
		' Same deletion test as DeleteAllNotizen, but here the Verfügungen of the before-state are
		' removed.
		Dim bCanRun As Boolean = False


		If docBeforeChange IsNot Nothing AndAlso docAfterChange IsNot Nothing Then
			' Bei bestehendem Dokument prüfen, ob es gelöscht werden soll
			If docAfterChange.Deleted AndAlso Not docBeforeChange.Deleted Then
				bCanRun = True
			End If
		ElseIf docAfterChange Is Nothing AndAlso docBeforeChange IsNot Nothing AndAlso docBeforeChange.Deleted Then
            'Dokument ohne neuen Stand, das bereits als gelöscht markiert ist

            bCanRun = True

		End If

		If bCanRun Then
			Using _Doc As DMSDocument = New DMSDocument(ds, docBeforeChange)
				' Löschen!
				DeleteVerfügungen(_Doc)
			End Using
		End If
	End Sub

	Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
		'Nix
	End Sub

	Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
		'Nix
	End Sub

	''' <summary>
	''' Löschen der bestehenden Verfügungen, wenn ein Bestand der alten Verfügungen besteht
	''' </summary>
	''' <param name="doc"></param>
	Private Sub DeleteVerfügungen(ByVal doc As DMSDocument)

		Dim verfügungen = doc.QueryVerfuegungen()

		If Not verfügungen.IsNullOrEmpty() Then
			For Each verfügung In verfügungen
				Using _Verfügung As New DMSDocumentVerfuegung(doc.DataSource, verfügung)
                    ' The owning document is passed to Delete, unlike note deletion, which takes
                    ' no argument.
                    _Verfügung.Delete(doc)
				End Using
			Next
		End If

	End Sub

End Class

''' <summary>
''' Verbucht Dokumenten-Manipulationen für zuständigkeitsbezogene WebAkte
''' </summary>
''' <remarks></remarks>
Friend Class LogForTextView
    Implements IDMSDocumentChanged

#Region "Konstruktor"
    ''' <summary>
    ''' Default-Konstrukor
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

    Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged

        ' The ElseIf order decides the logged status, and only the first match is logged. Example:
        ' a new record that is also flagged archived logs PutDMSDocument, not ArchiveDocument. A
        ' deletion is logged as a deletion even when other flags are set.
        If docBeforeChange IsNot Nothing AndAlso docAfterChange IsNot Nothing AndAlso docAfterChange.Deleted AndAlso Not docBeforeChange.Deleted Then
            ' Bestehendes Dokument wird gelöscht
            TextViewLogger.Log(ds, docAfterChange, TextViewFileStatus.DeleteDMSDocument)
        ElseIf docAfterChange Is Nothing AndAlso docBeforeChange IsNot Nothing AndAlso docBeforeChange.Deleted Then
            'Dokument ohne neuen Stand, das bereits als gelöscht markiert ist
            TextViewLogger.Log(ds, docBeforeChange, TextViewFileStatus.DeleteDMSDocument)
        ElseIf attributes.NewRecord Then
            ' Bei neu erstelltem Dokument
            TextViewLogger.Log(ds, docAfterChange, TextViewFileStatus.PutDMSDocument)
        ElseIf attributes.DD_Archived Then
            TextViewLogger.Log(ds, docAfterChange, TextViewFileStatus.ArchiveDocument)
        ElseIf docBeforeChange._objDateiname.DataChanged AndAlso Not attributes.ChangedDueToCreatePreview AndAlso Tools.IstInEntwicklung("MK625") Then
            TextViewLogger.Log(ds, docAfterChange, TextViewFileStatus.ModifyDMSDocument)

        End If
    End Sub

    Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
        'Nix
    End Sub

    Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
        'Nix
    End Sub
End Class


Friend Class SaveVSForSubDocuments
	Implements IDMSDocumentChanged
#Region "Konstruktor"
	''' <summary>
	''' Default-Konstrukor
	''' </summary>
	Public Sub New()
	End Sub

#End Region

	' Vertrauensstellung an die angehängten Dokumente vererben
	Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
		' Reads docBeforeChange.Deleted directly, so this handler needs a before-state. Nothing
		' runs unless the attributes ask for inheritance and an after-state exists.
		If Not docBeforeChange.Deleted Then

			If attributes.InheritVSToChildren AndAlso (docAfterChange IsNot Nothing) Then
				'Alle Child-docs besorgen
				Using _DocList As New DMSDocumentList(ds)
					If _DocList.QueryDocumentsAttachmentOf(docBeforeChange) > 0 Then
						'Alle ChildDocs laden und in der Command-Property der VS-Wert setzen
						For Each si In _DocList
							Dim AttachemntDocdata = si
							' Each attachment is locked before loading and unlocked in Finally, so
							' a failed load or save still releases the lock. The save reuses the
							' caller's attributes.
							AttachemntDocdata.Lock(-1)
							Try
								Using _Doc As DMSDocument = New DMSDocument(ds)
									_Doc.Load(AttachemntDocdata.RecordID)
									_Doc.HasVertrauensStellung = docAfterChange.HasVertrauensStellung
									_Doc.VertrauenstellungCoUserIds = docAfterChange.VertrauenstellungCoUserIds
									_Doc.Save(False, False, False, attributes)
								End Using
							Finally
								AttachemntDocdata.Unlock()
							End Try
						Next

					End If
				End Using
			End If
		End If
	End Sub

	Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
		'Nix
	End Sub

	Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
		'Nix
	End Sub

End Class


Friend Class SendDirectMessage
	Implements IDMSDocumentChanged

#Region "Konstruktor"
	''' <summary>
	''' Default-Konstrukor
	''' </summary>
	Public Sub New()
	End Sub

#End Region

	Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged

        ds.GetProperty("LXBCreator")

    End Sub

	Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged
		' A message goes out only when the data source has no LXBCreator property. The recipient
		' is the Verfügung's ToUserID.
		If ds.GetProperty("LXBCreator") Is Nothing Then
			If doc IsNot Nothing Then
				' Prüfen, ob es geändert werden soll
				SaveSofortnachricht(doc, v.ToUserID)
			End If
		End If
	End Sub

	''' <summary>
	''' Senden als Sofortnachricht
	''' </summary>
	''' <param name="docAfterChange"></param>
	''' <param name="toBenNr"></param>
	Private Sub SaveSofortnachricht(ByVal docAfterChange As DMSDocumentFields, ByVal toBenNr As Integer)
		' Clearing the flag after sending means a later call with the same fields object does not
		' send again.
		If docAfterChange.SendenAls_SofortNachricht Then
			Tools.SaveSofortnachricht(docAfterChange, toBenNr)
			docAfterChange.SendenAls_SofortNachricht = False
		End If
	End Sub

	Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged
		'Nix
	End Sub



End Class

Friend Class UpdateAkteDocTimeStamp
    Implements IDMSDocumentChanged

#Region "Konstruktor"
    ''' <summary>
    ''' Default-Konstrukor
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

    Public Sub DMSDocumentChanged(ds As DMSDocumentDataSourceBase, docBeforeChange As DMSDocumentFields, docAfterChange As DMSDocumentFields, attributes As DMSDocumentChangedAttributes) Implements IDMSDocumentChanged.DMSDocumentChanged
        ' Fires for any change whose before-state is already marked deleted, whatever the
        ' after-state.
        If docBeforeChange IsNot Nothing AndAlso docBeforeChange.Deleted Then
            AkteDocHasChanged(ds, docBeforeChange)
        End If
    End Sub

    Public Sub VerfuegungChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentVerfuegung) Implements IDMSDocumentChanged.VerfuegungChanged

    End Sub

    Public Sub NotizChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, v As DMSDocumentNotiz) Implements IDMSDocumentChanged.NotizChanged

    End Sub

    Private Sub AkteDocHasChanged(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields)
        ' Only data sources that implement IAkteChangeInfo are told, and only when no LXBCreator
        ' property is set; all others are skipped quietly.
        Dim akteDTS As DataSources.IAkteChangeInfo = TryCast(ds, DataSources.IAkteChangeInfo)
        If akteDTS IsNot Nothing AndAlso ds.GetProperty("LXBCreator") Is Nothing Then
            akteDTS.DocHasChanged(doc.Akte)
        End If
    End Sub

End Class
End Namespace
