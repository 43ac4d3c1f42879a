' Trust positions of case files (named by galvolin.stm clsAktenroutinen, SELVOLIO.Central RMReferenceConfidence and the
' master data's CaseFileS). The store is the pool's Vertrauensstellungen.xml; a lock file guards writing.
Imports System.IO
Imports System.Xml.Serialization
Imports galvolin.common.ramain

Public Enum SchutzObjekt
    Akte
    Dokument
    Dokumente
End Enum

Public Class Benutzerberechtigungen
    Public Property BenutzerNummer As Integer
    Public Property SchutzObjekte As New List(Of SchutzObjekt)
End Class

Public Class Vertrauensstellung
    Public Property Bezeichnung As String = String.Empty
    Public Property Passwort As String = String.Empty
    Public Property Verschlüsselt As Boolean
    Public Property Aktennummern As New List(Of String)
    Public Property BenutzerBerechtigungen As New List(Of Benutzerberechtigungen)
End Class

Public Class VertrauensstellungenFunktionen
    Public Const DATEINAME As String = "Vertrauensstellungen.xml"
    Private _sperre As FileStream

    ''' <summary>Pool folder of the store; empty means the pool of the current workstation.</summary>
    Public Property AlternativerPoolPath As String = String.Empty

    Private ReadOnly Property PoolPath As String
        Get
            Dim p As String = If(String.IsNullOrEmpty(AlternativerPoolPath), RARuntime.Instance.RAPlatz.sPoolPath, AlternativerPoolPath)
            Return If(p, String.Empty)
        End Get
    End Property

    Private ReadOnly Property Datei As String
        Get
            Return Path.Combine(PoolPath, DATEINAME)
        End Get
    End Property

    Public Function Lesen() As List(Of Vertrauensstellung)
        If Not File.Exists(Datei) Then Return New List(Of Vertrauensstellung)
        Using s As FileStream = File.OpenRead(Datei)
            Return DirectCast(New XmlSerializer(GetType(List(Of Vertrauensstellung))).Deserialize(s), List(Of Vertrauensstellung))
        End Using
    End Function

    Public Sub Schreiben(liste As List(Of Vertrauensstellung))
        Using s As FileStream = File.Create(Datei)
            Call New XmlSerializer(GetType(List(Of Vertrauensstellung))).Serialize(s, liste)
        End Using
    End Sub

    ''' <summary>The trust position that holds the case file, or Nothing.</summary>
    Public Function VertrauensstellungErmitteln(aktennummer As String) As Vertrauensstellung
        If String.IsNullOrEmpty(aktennummer) Then Return Nothing
        Return Lesen().Find(Function(v) v.Aktennummern.Contains(aktennummer.Trim()))
    End Function

    ''' <summary>Adds a sub file to the trust position of its main file (whose number it starts with).</summary>
    Public Function UnterakteHinzufügen(unteraktennummer As String) As Boolean
        Dim nr As String = CStr(unteraktennummer).Trim()
        Dim liste As List(Of Vertrauensstellung) = Lesen()
        Dim v As Vertrauensstellung = liste.Find(Function(x) x.Aktennummern.Exists(Function(a) nr.Length > a.Length AndAlso nr.StartsWith(a)))
        If v Is Nothing Then Return False
        If Not v.Aktennummern.Contains(nr) Then v.Aktennummern.Add(nr)
        Schreiben(liste)
        Return True
    End Function

    ''' <summary>Opens the store's lock file exclusively; on failure the text tells why.</summary>
    Public Function SperrDateiAnlegen(ByRef text As String) As Boolean
        Try
            _sperre = New FileStream(Datei & ".lck", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            Return True
        Catch ex As IOException
            text = "Die Vertrauensstellungen sind gesperrt: " & ex.Message
            Return False
        End Try
    End Function

    Public Sub SperrDateiSchliessen()
        If _sperre IsNot Nothing Then
            _sperre.Close()
            _sperre = Nothing
            File.Delete(Datei & ".lck")
        End If
    End Sub
End Class
