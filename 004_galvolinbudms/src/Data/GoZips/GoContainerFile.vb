' Extends the library go-container class with this application's rules. It works out where an
' Akte's container lives and builds its file name from Referat, Sachbearbeiter, Mandant, document
' count, newest document date, Frist and, for archived Akten, the Ablage date. IsUpToDate checks
' an existing container's name data and timestamps against the current documents. The class also
' holds the shared password list, decrypted lazily from an encrypted file and cleared by a file
' watcher when that file changes. Many shared helpers create a throwaway instance only to reach
' instance members.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Text
Imports talrevik.business.datenexport.crypt
Imports Selvolio.Data.Lxb.GoZips
Imports System.Linq
Imports galvolin.common.ramain

Namespace Data.GoZips
  Public Class GoContainerFile
    Inherits Selvolio.Data.Lxb.GoZips.GoContainerFile

    ''' <summary>
    ''' Every date written into a container name uses this two-digit-year format; 00.00.00 takes its
    ''' place where there is no date.
    ''' </summary>
    Private Const _DATE_FROMAT_IN_NAME_ As String = "dd.MM.yy"
    Private Const _EMPTY_DATE_IN_NAME_ As String = "00.00.00"

    ''' <summary>
    ''' Assigned once in the shared constructor from the customer settings, and always appended last
    ''' to the decryption password list as a fallback.
    ''' </summary>
    Public Shared ReadOnly DefaultDecryptionPwd As String

    ''' <summary>
    ''' Name der Beschreibungsdatei
    ''' </summary>
    Public Shared ReadOnly Property TheDescriptionFilename As String
      Get
        Return "go~aktendaten.xml"
      End Get
    End Property

    ''' <summary>
    ''' Archived Akten are named without Referat, so withReferat is the negation of asAbgelegt. The
    ''' short pool is trimmed before the pattern is built.
    ''' </summary>
    Public Shared Function GetFilenamePattern2(ByVal rootPath As String, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean) As String
      Dim instance As New GoContainerFile()
      Dim withReferat As Boolean = Not asAbgelegt
      Return instance.GetFilenamePatternIntern2(rootPath, akte.ShortDatenpool.RANoNothing().Trim(), akte.Akte(), withReferat)
    End Function
    Public Shared Function GetFilenamePattern(ByVal rootPath As String, ByVal akte As Aktennummer) As String
      Return Selvolio.Data.Lxb.GoZips.GoContainerFile.GetFilenamePattern(rootPath, akte.ShortDatenpool.RANoNothing().Trim(), akte.Akte)
    End Function
    ''' <summary>
    ''' Takes both the root path and the pattern from the data source, so asAbgelegt chooses the
    ''' archived or the active area through GetRootPath.
    ''' </summary>
    Public Shared Function GetFilenamePattern(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean) As String
      Dim instance As New GoContainerFile()
      Return instance.GetFilenamePatternIntern(ds, akte, asAbgelegt)
    End Function
    Public Shared Function GetRootPath(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal bAbgelegteAkten As Boolean, ByVal ShortDatenpool As String) As String
      Return Selvolio.Data.Lxb.GoZips.GoContainerFile.GetRootPath(GetRootGoPath(ds), bAbgelegteAkten, ShortDatenpool)
    End Function
    Public Shared Function GetRootPath(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal bAbgelegteAkten As Boolean) As String
      ' Warum GoPath über RARuntime wenn Datasource vorhanden --> Wegen ShortDatenpool!!! 
      Return Selvolio.Data.Lxb.GoZips.GoContainerFile.GetRootPath(GetRootGoPath(ds), bAbgelegteAkten, Main.GetShortPool(RARuntime.Instance.RAPlatz.sPoolPath))
    End Function
    Public Shared Function GetFilenameWithoutExtension(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean, ByVal documents As IEnumerable(Of DMSDocumentFields)) As String
      Return GetFilenameWithoutExtension(GetRootPath(ds, asAbgelegt, akte.ShortDatenpool), akte, asAbgelegt, documents)
    End Function
    Public Shared Function GetFilenameWithoutExtension(ByVal sRootPath As String, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean, ByVal documents As IEnumerable(Of DMSDocumentFields)) As String
      ' Counts the documents and formats the newest Dokumentdatum. Nothing or an empty sequence
      ' gives a count of 0 and, later, the 00.00.00 placeholder. The sequence is enumerated twice,
      ' so it must be repeatable.
      Dim documentCount As Integer = 0
      Dim lastDocumentsDate As String = Nothing

      If documents IsNot Nothing Then
        With documents
          documentCount = .Count
          If documentCount > 0 Then
            lastDocumentsDate = (From item In documents Select item.Dokumentdatum).Max().ToString(_DATE_FROMAT_IN_NAME_)
          End If
        End With
      End If

      Return GetFilenameWithoutExtensionInt(sRootPath, akte, asAbgelegt, akte.MandantNummer, documentCount, lastDocumentsDate)
    End Function

    ''' <summary>
    ''' Liefert den Basis-Dateinamen ohne Dateierweiterung und ohne DirectoryRootPath.
    ''' </summary>
    ''' <param name="rootPath">root-Laufwerk (zB "H:/")</param>
    ''' <param name="akte">Akte zu der der Name ermittelt werden soll</param>
    ''' <param name="documents">Dokumente zur Akte sofern vorhanden. Kann NULL sein.</param>
    Public Shared Function GetFilenameWithoutExtension(ByVal rootPath As String, ByVal akte As Aktennummer, ByVal documents As IEnumerable(Of DMSDocumentFields)) As String
      Return GetFilenameWithoutExtension(rootPath, akte, documents, akte.MandantNummer)
    End Function

    ''' <summary>
    ''' Liefert den Basis-Dateinamen ohne Dateierweiterung und ohne DirectoryRootPath.
    ''' </summary>
    ''' <param name="rootPath">root-Laufwerk (zB "H:/")</param>
    ''' <param name="akte">Akte zu der der Name ermittelt werden soll</param>
    ''' <param name="documents">Dokumente zur Akte sofern vorhanden. Kann NULL sein.</param>
    Public Shared Function GetFilenameWithoutExtension(ByVal rootPath As String, ByVal akte As Aktennummer, ByVal documents As IEnumerable(Of DMSDocumentFields), ByVal MdtNrOrRMONummer As Integer) As String
      Dim documentCount As Integer = 0
      Dim lastDocumentsDate As String = Nothing

      If documents IsNot Nothing Then
        With documents
          documentCount = .Count
          If documentCount > 0 Then
            lastDocumentsDate = (From item In documents Select item.Dokumentdatum).Max.ToString(_DATE_FROMAT_IN_NAME_)
          End If
        End With
      End If

      ' Unlike the overload with asAbgelegt, the five-argument overload called here takes the
      ' archived state from akte.IstAbgelegt.
      Return GetFilenameWithoutExtension(rootPath, akte, MdtNrOrRMONummer, documentCount, lastDocumentsDate)
    End Function

    Public Shared Function GetFilenameWithoutExtension(ByVal rootPath As String, ByVal akte As Aktennummer, ByVal MdtNrOrRMONummer As Integer, ByVal AnzahlDok As Integer, ByVal sLetztesDok As String) As String
      Return GetFilenameWithoutExtensionInt(rootPath, akte, akte.IstAbgelegt, MdtNrOrRMONummer, AnzahlDok, sLetztesDok)
    End Function

    ''' <summary>
    ''' Builds the pattern from GetFilenamePattern2 and appends, in order: the two-digit Referat,
    ''' the Sachbearbeiter, the first letter of the Aktenkennzeichen, the Mandant or other number,
    ''' "!", the short designation, the document count and the newest document date. It then adds
    ''' "#" and the Frist, and for archived Akten "#" and the Ablage date.
    ''' </summary>
    Friend Shared Function GetFilenameWithoutExtensionInt(ByVal rootPath As String, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean, ByVal MdtNrOrRMONummer As Integer, ByVal AnzahlDok As Integer, ByVal sLetztesDok As String) As String
      Dim goFile As String = GetFilenamePattern2(rootPath, akte, asAbgelegt)

      If String.IsNullOrEmpty(sLetztesDok) Then sLetztesDok = _EMPTY_DATE_IN_NAME_

      Dim strFrist As String = _EMPTY_DATE_IN_NAME_

      ' DateTime.MaxValue marks "no Frist". User Akten and invalid numbers never look a Frist up,
      ' so they keep the 00.00.00 placeholder.
      Dim fristDate As DateTime = DateTime.MaxValue
      If (Not akte.IstBenutzerAkte AndAlso akte.IsValid) Then
        fristDate = galvolin.bu.dms.Data.Fristen._FristenClass.GetFrist(akte.Akte())
      End If
      If Not fristDate.Equals(DateTime.MaxValue) Then
        strFrist = fristDate.ToString(_DATE_FROMAT_IN_NAME_)
      End If

      Dim format As String = "{0:00}~{1}~{8}~{2}!{3}~{4}~{5}"
      ' strFrist starts as the placeholder and is only ever replaced by a formatted date, so it is
      ' never empty here and the Frist part is always appended.
      If Not String.IsNullOrEmpty(strFrist) Then
        format = format + "#{6}"
      End If
      If asAbgelegt Then
        format = format + "#{7:dd.MM.yy}"
      End If

      ' Example: Referat 3, Sachbearbeiter "AB", an Aktenkennzeichen starting with "X", number 1,
      ' designation "Bau", no documents and no Frist give "03~AB~X~1!Bau~0~00.00.00#00.00.00"
      ' after the pattern.
      Return goFile + String.Format(format,
                                    akte.Referat,
                                    akte.AktenSachbearbeiter.MakeFileSystemFriendly(ADDITIONAL_REPLACABLE_CHARS),
                                    MdtNrOrRMONummer, akte.AktenBezeichnungKurz.MakeFileSystemFriendly(ADDITIONAL_REPLACABLE_CHARS), AnzahlDok, sLetztesDok, strFrist,
                                    akte.AblageDatum, (akte.Aktenkennzeichen.RANoNothing & " ").RALeft(1))
    End Function

    Public Shared Function GetRelativePathForAkte(ByVal akte As Aktennummer) As String
      Return Selvolio.Data.Lxb.GoZips.GoContainerFile.GetRelativePathForAkte(akte.ShortDatenpool.RANoNothing.Trim(), akte.Akte())
    End Function

    ''' <summary>
    ''' Returns True only when a container exists and its name data, document count and timestamps
    ''' still match. fileinfos receives the matching container files, or Nothing when the folder is
    ''' missing.
    ''' </summary>
    Public Shared Function IsUpToDate(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean, ByVal documents As IEnumerable(Of DMSDocumentFields), ByRef fileinfos As IEnumerable(Of FileInfo)) As Boolean
      Dim instance As New GoContainerFile()
      Return instance.IsUpToDateIntern(ds, akte, asAbgelegt, documents, fileinfos)
    End Function
    ''' <summary>
    ''' Reads a named group through Match.Result. A result that equals the "${name}" text itself, or
    ''' an empty result, counts as missing and returns defaultValue.
    ''' </summary>
    Private Shared Function GetValue(ByVal match As Match, ByVal name As String, Optional ByVal defaultValue As String = "") As String
      Dim pattern As String = "${" & name & "}"
      Dim val As String = match.Result(pattern)
      If val = pattern OrElse String.IsNullOrEmpty(val) Then
        val = defaultValue
      End If

      Return val
    End Function

    Public Shared Function HasZip(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal aktennummer As Aktennummer) As Boolean
      Return Selvolio.Data.Lxb.GoZips.GoContainerFile.HasZip(GetRootGoPath(ds), aktennummer.ShortDatenpool.RANoNothing.Trim(), aktennummer.Akte)
    End Function
    ''' <summary>
    ''' Goes through GetExistingRootZipFile, which opens and disposes a default data source on each
    ''' call; a non-empty path means a container exists.
    ''' </summary>
    Public Shared Function HasZip(ByVal aktennummer As Aktennummer) As Boolean
      Return Not String.IsNullOrEmpty(GetExistingRootZipFile(aktennummer))
    End Function

    Public Shared Function HasZip(ByVal aktennummer As Aktennummer, ByVal bNurAbgelegteAkte As Boolean) As Boolean
      Return Not String.IsNullOrEmpty(GetExistingRootZipFile(aktennummer, bNurAbgelegteAkte))
    End Function

    Public Shared Function GetExistingRootZipFile(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal aktennummer As Aktennummer) As String
      Return Selvolio.Data.Lxb.GoZips.GoContainerFile.GetExistingRootZipFile(GetRootGoPath(ds), aktennummer.ShortDatenpool.RANoNothing.Trim(), aktennummer.Akte)
    End Function

    Public Shared Function GetExistingRootZipFile(ByVal aktennummer As Aktennummer) As String
      Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
        Return GetExistingRootZipFile(ds, aktennummer)
      End Using
    End Function

    Public Shared Function GetExistingRootZipFile(ByVal aktennummer As Aktennummer, ByVal bNurAbgelegteAkte As Boolean) As String
      Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
        Return Selvolio.Data.Lxb.GoZips.GoContainerFile.GetExistingRootZipFile(GetRootGoPath(ds), aktennummer.ShortDatenpool.RANoNothing.Trim(), aktennummer.Akte, bNurAbgelegteAkte)
      End Using
    End Function

    ''' <summary>
    ''' Looks up GoLaufwerk in the E-Workflow section of global.ini, passing the data source's DMS
    ''' archive path. GetRootPath, HasZip and GetExistingRootZipFile all build on this value.
    ''' </summary>
    Public Shared Function GetRootGoPath(ByVal ds As DataSources.DMSDocumentDataSourceBase) As String
      Return RARuntime.Instance.RAGetProfile("E-Workflow", "GoLaufwerk", ds.DMSArchivPath, "global.ini")
    End Function

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Passes the container path to the base class. IsUpToDateIntern then reads Referat,
    ''' DocumentCount and the other name fields from such an instance.
    ''' </summary>
    Public Sub New(ByVal fromFile As String)
      MyBase.New(fromFile)
    End Sub

    Protected Function GetFilenamePatternIntern(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean) As String
      Return GetFilenamePattern2(GetRootPath(ds, asAbgelegt, akte.ShortDatenpool), akte, asAbgelegt)
    End Function

    ''' <summary>
    ''' Overridable hook, used in this class only by the up-to-date check, so a subclass can compare
    ''' a number other than MandantNummer.
    ''' </summary>
    Protected Overridable Function GetMandantFromAkte(Akte As Aktennummer) As Integer
      Return Akte.MandantNummer
    End Function

    ''' <summary>
    ''' bUpToDate is set to True as soon as any difference is found, and the function returns its
    ''' negation. The newest Geaendert value is compared with the files' write times. With no
    ''' documents it stays DateTime.MinValue, so no file counts as older.
    ''' </summary>
    Protected Function IsUpToDateIntern(ByVal ds As DataSources.DMSDocumentDataSourceBase, ByVal akte As Aktennummer, ByVal asAbgelegt As Boolean, ByVal documents As IEnumerable(Of DMSDocumentFields), ByRef fileinfos As IEnumerable(Of FileInfo)) As Boolean
      Dim newestDocumentDate As DateTime = DateTime.MinValue
      Dim documents_ As IEnumerable(Of DMSDocumentFields) = Nothing
      Dim documentCount As Integer = 0
      If documents IsNot Nothing Then
        documents_ = documents
        documentCount = documents_.Count
        If documentCount > 0 Then
          newestDocumentDate = (From item In documents_ Select item.Geaendert).Max()
        End If
      End If

      Dim goFileMask As String = GetFilenamePatternIntern(ds, akte, asAbgelegt)
      Dim goDirectory As DirectoryInfo = New DirectoryInfo(System.IO.Path.GetDirectoryName(goFileMask))
      fileinfos = Nothing

      ' An archived Akte that has documents starts out as changed, so it is never reported as
      ' current.
      Dim bUpToDate As Boolean = asAbgelegt AndAlso documentCount > 0
      If goDirectory.Exists Then
        ' Matches every file whose name begins with the pattern, whatever counts, dates and
        ' extension follow.
        fileinfos = goDirectory.GetFiles(System.IO.Path.GetFileName(goFileMask) & "*.*")

        For Each info As IO.FileInfo In fileinfos
          If info.LastWriteTime < newestDocumentDate Then
            bUpToDate = True
            Exit For
          End If
        Next

        ' Only the first matching file's name data is compared.
        If Not bUpToDate AndAlso fileinfos.Count > 0 Then
          Dim zipDescription As GoContainerFile = New GoContainerFile(fileinfos.First().FullName)
          Dim documentCountsEqual As Boolean = documentCount.Equals(zipDescription.DocumentCount)
          If asAbgelegt Then
            documentCountsEqual = True   ' wenn abgelegte Akte dann ohne documents erstellen!
          End If
          If Not (akte.Referat.Equals(zipDescription.Referat) AndAlso
                String.Equals(akte.Aktenkennzeichen.RANoNothing.Trim.MakeFileSystemFriendly(ADDITIONAL_REPLACABLE_CHARS), zipDescription.Aktenkennzeichen.RANoNothing.Trim) AndAlso
                String.Equals(akte.AktenSachbearbeiter.MakeFileSystemFriendly(ADDITIONAL_REPLACABLE_CHARS), zipDescription.Sachbearbeiter) AndAlso
                GetMandantFromAkte(akte).Equals(zipDescription.MandantNummer) AndAlso
                String.Equals(akte.AktenBezeichnungKurz.MakeFileSystemFriendly(ADDITIONAL_REPLACABLE_CHARS), zipDescription.Aktenkurzbezeichnung) AndAlso
                documentCountsEqual) Then
            bUpToDate = True
          Else
            ' The identity fields all match, so only the newest Dokumentdatum and the Frist stored
            ' in the name are left to differ.
            If documentCount > 0 Then
              If Not String.Equals((From item In documents Select item.Dokumentdatum).Max.ToString(_DATE_FROMAT_IN_NAME_), zipDescription.NewestDocumentDate) Then
                bUpToDate = True
              End If
            End If

            If Not bUpToDate Then
              Dim fristDate As DateTime = galvolin.bu.dms.Data.Fristen._FristenClass.GetFrist(akte.Akte())
              ' A missing Frist (MaxValue) never counts as a difference, even if the container
              ' name still carries one.
              If Not fristDate.Equals(DateTime.MaxValue) AndAlso Not String.Equals(fristDate.ToString(_DATE_FROMAT_IN_NAME_), zipDescription.Frist) Then
                bUpToDate = True
              End If
            End If
          End If
        Else
          ' Reached when a file was already older or when no file matches; in both cases the
          ' result is False.
          bUpToDate = True
        End If
      Else
        ' ansonsten kein Directory
        bUpToDate = True
      End If

      Return Not bUpToDate
    End Function

    ''' <summary>
    ''' Watches the password file from the shared constructor onward. A change clears the cached
    ''' passwords and raises PasswordFileChanged.
    ''' </summary>
    Private Shared _FileWatcher As FileChangeWatcher
    Public Shared Event PasswordFileChanged As EventHandler

    ''' <summary>
    ''' Runs before the first use of any shared member. GetPWDFile opens a default data source and
    ''' reads runtime paths, so both must be available the first time the class is touched.
    ''' </summary>
    Shared Sub New()
      DefaultDecryptionPwd = (Main.Settings.Kundennummer + Main.Settings.Kundennummer)

      _FileWatcher = New FileChangeWatcher(GetPWDFile())
      AddHandler _FileWatcher.FileChanged, AddressOf FileChangedHandler
    End Sub
    ''' <summary>
    ''' Reading DecryptionPasswords makes ReadPasswords run when the cache is empty, and that sets
    ''' _EncryptionPassword as a side effect. If the cache was filled through the setter instead,
    ''' the value from the last file read is returned.
    ''' </summary>
    Public Shared Function GetEncryptionPassword() As String

      Dim bAux As IEnumerable(Of String) = GoContainerFile.DecryptionPasswords


      Return GoContainerFile._EncryptionPassword

    End Function

    ''' <summary>
    ''' Filled lazily from the password file. Setting it to Nothing, as the watcher does, makes the
    ''' next read decrypt the file again.
    ''' </summary>
    Public Shared Property DecryptionPasswords() As IEnumerable(Of String)
      Get
        If GoContainerFile._DecryptionPasswords Is Nothing Then
          GoContainerFile._DecryptionPasswords = GoContainerFile.ReadPasswords()
        End If

        Return GoContainerFile._DecryptionPasswords
      End Get
      Set(ByVal value As IEnumerable(Of String))
        GoContainerFile._DecryptionPasswords = value
      End Set
    End Property
    Private Shared _DecryptionPasswords As IEnumerable(Of String) = Nothing
    Private Shared _EncryptionPassword As String = Nothing
    ''' <summary>
    ''' Returns the encodings to try, in order: UTF-8 only when the marker file
    ''' prot/_go-app.enc.utf8 exists, then ISO-8859-1 in every case.
    ''' </summary>
    Public Shared Function GetPwdEncodings() As IEnumerable(Of Encoding)
      'WICHTIG: Um vorhandene Dateien nicht unbrauchbar zu machen, müssen UTF8-Dateien zuerst gelesen werden
      Dim result As LinkedList(Of Encoding) = New LinkedList(Of Encoding)()

      Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
        ' Get DMS-Pwd
        Dim relativePathDAT As String = GetRootPath(ds, False, Main.GetShortPool(RARuntime.Instance.RAPlatz.sDatPath))
        ' Replaces the drive letter of the root path with that of sDatPath. For example, a root
        ' "H:\go" with sDatPath "D:\dat" becomes "D:\go".
        relativePathDAT = RARuntime.Instance.RAPlatz.sDatPath.Substring(0, 1) & relativePathDAT.Substring(1)
        relativePathDAT = relativePathDAT.CombinePath("prot").CombinePath("_go-app.enc.utf8")
        If File.Exists(relativePathDAT) Then
          result.AddLast(Encoding.UTF8)
        End If
        result.AddLast(Encoding.GetEncoding("ISO-8859-1"))
      End Using

      Return result
    End Function
    ''' <summary>
    ''' Decrypts the password file once for each encoding from GetPwdEncodings and keeps every
    ''' non-empty line from each pass, so with two encodings the lines are added twice. A line gives
    ''' its second space-separated token if there is one, otherwise the whole line: "A B" gives "B",
    ''' and "C" gives "C".
    ''' </summary>
    Private Shared Function ReadPasswords() As IEnumerable(Of String)
      Dim passwords As LinkedList(Of String) = New LinkedList(Of String)()

      Dim filename As String = GetPWDFile()
      If (File.Exists(filename)) Then
        Dim key As String = PasswordHelper.GetNewKey(Main.Settings.Kundennummer & Main.Settings.Kundennummer)

        Dim helper As CryptorHelper = New CryptorHelper

        For Each encod As Encoding In GetPwdEncodings()
          helper.Encoding = encod
          Dim plain As String = helper.DecryptFromFile(filename, key)
          Dim lines As String() = plain.Split(Environment.NewLine)

          For Each line In lines
            If Not String.IsNullOrEmpty(line) Then
              line = line.Trim().Replace(Environment.NewLine, String.Empty).Replace(vbLf, String.Empty)

              Dim sp As String() = line.Split(" "c)
              If sp IsNot Nothing Then
                Dim pwd As String

                If sp.Length > 1 Then
                  pwd = sp(1)
                Else
                  pwd = sp(0)
                End If

                passwords.AddLast(pwd)
              End If
            End If
          Next
        Next
      End If


      'Bei FirstOrDefault ist dieses Default drasützlich umbedingt hinnzufügen.
      'Es können auch andere Passwörter rein (jahresabhängig)
      passwords.AddLast(DefaultDecryptionPwd)
      ' The list is never empty because of the default added just above. The encryption password
      ' is the first line of the first decryption pass, or the default when the file is missing.
      GoContainerFile._EncryptionPassword = passwords.First.Value

      Return passwords
    End Function
    ''' <summary>
    ''' Builds the path of go-app.enc under the GetRootPath root, moved to the drive of sDatPath.
    ''' The shared constructor watches this file and ReadPasswords decrypts it.
    ''' </summary>
    Public Shared Function GetPWDFile() As String

      Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
        Dim relativePathDMS As String = GetRootPath(ds, False, RARuntime.Instance.RAPlatz.sDatPath)
        relativePathDMS = RARuntime.Instance.RAPlatz.sDatPath.Substring(0, 1) & relativePathDMS.Substring(1)
        relativePathDMS = relativePathDMS.CombinePath("go-app.enc")
        Return relativePathDMS
      End Using

    End Function


    Private Shared Sub FileChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
      ' Clearing the cache makes the next DecryptionPasswords or GetEncryptionPassword call read
      ' the file again. The event is raised without a sender.
      DecryptionPasswords = Nothing
      RaiseEvent PasswordFileChanged(Nothing, New EventArgs)
    End Sub


    ''' <summary>
    ''' Single-encoding form of GetPwdEncodings: UTF-8 when the marker file exists, otherwise
    ''' ISO-8859-1.
    ''' </summary>
    Public Shared Function GetPwdEncoding() As Encoding
      'WICHTIG: Um vorhandene Dateien nicht unbrauchbar zu machen, müssen UTF8-Dateien zuerst gelesen werden 
      Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
        ' Get DMS-Pwd
        Dim relativePathDAT As String = GetRootPath(ds, False, Main.GetShortPool(RARuntime.Instance.RAPlatz.sDatPath))
        relativePathDAT = RARuntime.Instance.RAPlatz.sDatPath.Substring(0, 1) & relativePathDAT.Substring(1)
        relativePathDAT = relativePathDAT.CombinePath("prot").CombinePath("_go-app.enc.utf8")
        If File.Exists(relativePathDAT) Then
          Return Encoding.UTF8
        Else
          Return Encoding.GetEncoding("ISO-8859-1")
        End If
      End Using

    End Function


  End Class

End Namespace
