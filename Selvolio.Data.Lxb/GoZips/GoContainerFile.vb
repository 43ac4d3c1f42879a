' Selvolio.Data.Lxb (no part holds it): the container files of the case files (GoZips): where they lie and what their names say.
Imports System.IO
Imports System.Text.RegularExpressions
Imports galvolin.common.ramain

Namespace GoZips

    ''' <summary>
    ''' A case file's containers lie below the go root: "go" for running case files, "goabl" for filed
    ''' ones, then the short pool (if any) and one folder per case file. A container's name carries
    ''' the case file's data: "AKTE~Referat~Sachbearbeiter~Kennzeichen~Mandant!Kurzbezeichnung~
    ''' Dokumente~letztes Dokument[#Frist][#Ablagedatum][~OrdnerID].lxb", the case number written
    ''' with "_" for "/" and, with a pool, prefixed "POOL^". OrdnerID 0 is the root container.
    ''' </summary>
    Public Class GoContainerFile
        Public Const Extension As String = ".lxb"
        Private Const IniSection As String = "E-Akte"
        Private Const IniFile As String = "global.ini"

        Private Shared ReadOnly NamePattern As New Regex(
            "^(?:(?<pool>[^\^~]+)\^)?(?<akte>[^~]+)~(?<referat>\d+)~(?<sb>[^~]*)~(?<kennz>[^~]*)~(?<mdt>\d+)!(?<kurz>[^~]*)~(?<anz>\d+)~(?<letzt>[^~#]*)(?:#(?<frist>[^~#]*))?(?:#(?<ablage>[^~#]*))?(?:~(?<ordner>\d+))?$")

        Public Sub New()
        End Sub

        ''' <summary>Reads the case file's data from the container's name.</summary>
        Public Sub New(fromFile As String)
            FileName = fromFile
            Dim m = NamePattern.Match(Path.GetFileNameWithoutExtension(fromFile))
            If Not m.Success Then Throw New ArgumentException("Kein Container-Dateiname: " & fromFile)
            Pool = m.Groups("pool").Value
            Akte = m.Groups("akte").Value.Replace("_", "/")
            Referat = CInt(m.Groups("referat").Value)
            Sachbearbeiter = m.Groups("sb").Value
            Aktenkennzeichen = m.Groups("kennz").Value
            MandantNummer = CInt(m.Groups("mdt").Value)
            Aktenkurzbezeichnung = m.Groups("kurz").Value
            DocumentCount = CInt(m.Groups("anz").Value)
            NewestDocumentDate = m.Groups("letzt").Value
            Frist = m.Groups("frist").Value
            Ablagedatum = m.Groups("ablage").Value
            OrdnerID = If(m.Groups("ordner").Success, CInt(m.Groups("ordner").Value), 0)
        End Sub

        Public ReadOnly Property FileName As String
        Public ReadOnly Property Pool As String
        Public ReadOnly Property Akte As String
        Public ReadOnly Property Referat As Integer
        Public ReadOnly Property Sachbearbeiter As String
        Public ReadOnly Property Aktenkennzeichen As String
        Public ReadOnly Property MandantNummer As Integer
        Public ReadOnly Property Aktenkurzbezeichnung As String
        Public ReadOnly Property DocumentCount As Integer
        Public ReadOnly Property NewestDocumentDate As String
        Public ReadOnly Property Frist As String
        Public ReadOnly Property Ablagedatum As String
        Public ReadOnly Property OrdnerID As Integer

        ''' <summary>The archive drive (global.ini [E-Akte] ArchivLW); by default the data path's root.</summary>
        Public Shared Property ArchivLW As String
            Get
                Return RARuntime.Instance.RAGetProfile(IniSection, "ArchivLW", Path.GetPathRoot(RARuntime.Instance.RAPlatz.sDatPath), IniFile)
            End Get
            Set(value As String)
                RARuntime.Instance.RAPutProfile(IniSection, "ArchivLW", value, IniFile)
            End Set
        End Property

        ''' <summary>Where filed case files go (global.ini [E-Akte] AblagePfad); by default the archive drive.</summary>
        Public Shared Property AblagePfad As String
            Get
                Return RARuntime.Instance.RAGetProfile(IniSection, "AblagePfad", ArchivLW, IniFile)
            End Get
            Set(value As String)
                RARuntime.Instance.RAPutProfile(IniSection, "AblagePfad", value, IniFile)
            End Set
        End Property

        ''' <summary>The filing path set in another pool's global.ini.</summary>
        Public Shared Function ReadAblagePfad(sPoolPath As String) As String
            Return RARuntime.Instance.RAGetProfile(IniSection, "AblagePfad", Path.GetPathRoot(sPoolPath), StringExtensions.CombinePath(sPoolPath, IniFile))
        End Function

        Private Shared Function IsShortPool(shortPool As String) As Boolean
            Return Not String.IsNullOrEmpty(shortPool) AndAlso shortPool.IndexOfAny({":"c, "\"c, "/"c}) < 0
        End Function

        Private Shared Function AkteInName(akte As String) As String
            Return akte.Replace("/", "_")
        End Function

        Public Shared Function GetRootPath(goRoot As String, bAbgelegteAkten As Boolean, shortPool As String) As String
            Dim root = StringExtensions.CombinePath(goRoot, If(bAbgelegteAkten, "goabl", "go"))
            Return If(IsShortPool(shortPool), StringExtensions.CombinePath(root, shortPool), root)
        End Function

        ''' <summary>The case file's folder relative to the go root.</summary>
        Public Shared Function GetRelativePathForAkte(shortPool As String, akte As String) As String
            Dim folder = If(IsShortPool(shortPool), StringExtensions.CombinePath(shortPool, AkteInName(akte)), AkteInName(akte))
            Return StringExtensions.CombinePath("go", folder)
        End Function

        ''' <summary>Folder and name start of the case file's containers below rootPath (a root from GetRootPath).</summary>
        Protected Function GetFilenamePatternIntern2(rootPath As String, shortPool As String, akte As String, withReferat As Boolean) As String
            Dim name = If(IsShortPool(shortPool), shortPool & "^", "") & AkteInName(akte)
            Return Path.Combine(StringExtensions.CombinePath(rootPath, AkteInName(akte)), name & "~")
        End Function

        Public Shared Function GetFilenamePattern(rootPath As String, shortPool As String, akte As String) As String
            Return New GoContainerFile().GetFilenamePatternIntern2(rootPath, shortPool, akte, True)
        End Function

        Public Shared Function HasZip(goRoot As String, shortPool As String, akte As String) As Boolean
            Return Not String.IsNullOrEmpty(GetExistingRootZipFile(goRoot, shortPool, akte))
        End Function

        ''' <summary>The root container of the running case file, else of the filed one; Nothing when there is none.</summary>
        Public Shared Function GetExistingRootZipFile(goRoot As String, shortPool As String, akte As String) As String
            Return If(GetExistingRootZipFile(goRoot, shortPool, akte, False), GetExistingRootZipFile(goRoot, shortPool, akte, True))
        End Function

        Public Shared Function GetExistingRootZipFile(goRoot As String, shortPool As String, akte As String, bNurAbgelegteAkte As Boolean) As String
            If String.IsNullOrEmpty(akte) Then Return Nothing
            Dim pattern = GetFilenamePattern(GetRootPath(goRoot, bNurAbgelegteAkte, shortPool), shortPool, akte)
            Dim dir = Path.GetDirectoryName(pattern)
            If Not Directory.Exists(dir) Then Return Nothing
            For Each candidate In Directory.GetFiles(dir, Path.GetFileName(pattern) & "*" & Extension)
                Dim m = NamePattern.Match(Path.GetFileNameWithoutExtension(candidate))
                If m.Success AndAlso Not m.Groups("ordner").Success Then Return candidate
            Next
            Return Nothing
        End Function
    End Class
End Namespace
