' Two plain holders describe a case file's access restriction and what the signed-in user may see
' in it. CVertrauensstellung carries the flags, label, hint text and password, and lazily owns one
' CBerechtigungenAktuellerBenutzer with the user's Aktendaten and Dokumente rights and the texts
' offered when a right is missing. Every setter is Friend, so code outside this assembly can only
' read what this assembly filled in. Until then, flags read False and texts read empty.
Option Strict On
Option Explicit On

Imports System.ComponentModel

''' <summary>
''' Both rights default to False, so a freshly created instance grants nothing until the assembly
''' sets them.
''' </summary>
Public Class CBerechtigungenAktuellerBenutzer

  Private _Aktendaten As Boolean = False
  Private _Dokumente As Boolean = False
  Private _TextVorschlagKeineBerechtigungAktendaten As String = String.Empty
  Private _TextVorschlagKeineBerechtigungDokumente As String = String.Empty
  Public Property Aktendaten() As Boolean
    Get
      Return Me._Aktendaten
    End Get
    Friend Set(value As Boolean)
      Me._Aktendaten = value
    End Set
  End Property
  Public Property Dokumente() As Boolean
    Get
      Return Me._Dokumente
    End Get
    Friend Set(value As Boolean)
      Me._Dokumente = value
    End Set
  End Property
  ''' <summary>
  ''' Marked obsolete with the error flag set, so any code that still reads this property fails to
  ''' compile, and it is hidden from designers and IntelliSense.
  ''' </summary>
  <Browsable(False)>
  <EditorBrowsable(EditorBrowsableState.Never)>
  <Obsolete("Schutzobjekt AktenKurzbezeichnung wird nicht mehr verwendet, bitte aus dem Code entfernen.", True)>
  Public ReadOnly Property AktenKurzbezeichnung() As Boolean
    Get
      ' Nothing converts to False for a Boolean, so the getter always yields False.
      Return Nothing
    End Get
  End Property
  Public Property TextVorschlagKeineBerechtigungAktendaten() As String
    Get
      Return Me._TextVorschlagKeineBerechtigungAktendaten
    End Get
    Friend Set(value As String)
      Me._TextVorschlagKeineBerechtigungAktendaten = value
    End Set
  End Property
  Public Property TextVorschlagKeineBerechtigungDokumente() As String
    Get
      Return Me._TextVorschlagKeineBerechtigungDokumente
    End Get
    Friend Set(value As String)
      Me._TextVorschlagKeineBerechtigungDokumente = value
    End Set
  End Property
End Class
Public Class CVertrauensstellung

  Private _Vorhanden As Boolean = False
  Private _Verschlüsselt As Boolean = False

  Private _BerechtigungenAktuellerBenutzer As CBerechtigungenAktuellerBenutzer = Nothing

  Private _Bezeichnung As String = String.Empty
  Private _TextVorschlagHinweisVertrauensstellung As String = String.Empty
  Private _Passwort As String = String.Empty
  ''' <summary>
  ''' Vertrauensstellung: Gibt es für diese Akte Begrenzungen?
  ''' </summary>  
  Public Property Vorhanden() As Boolean
    Get
      Return Me._Vorhanden
    End Get
    Friend Set(value As Boolean)
      Me._Vorhanden = value
    End Set
  End Property
  ''' <summary>
  ''' Ist die Vertrauensstellung an die Akte gebunden?
  ''' </summary>  
  Public Property Verschlüsselt() As Boolean
    Get
      Return Me._Verschlüsselt
    End Get
    Friend Set(value As Boolean)
      Me._Verschlüsselt = value
    End Set
  End Property
  ''' <summary>
  ''' Berechtigungen des derzeitig angemeldeten Benutzers
  ''' </summary>
  Public ReadOnly Property BerechtigungenAktuellerBenutzer() As CBerechtigungenAktuellerBenutzer
    Get
      ' Created on first read and kept afterwards, so callers never receive Nothing and every read
      ' returns the same instance, which the assembly fills through the Friend setters.
      If Me._BerechtigungenAktuellerBenutzer Is Nothing Then
        Me._BerechtigungenAktuellerBenutzer = New CBerechtigungenAktuellerBenutzer
      End If
      Return Me._BerechtigungenAktuellerBenutzer
    End Get
  End Property
  ''' <summary>
  ''' Vertrauensstellung: Bezeichnung der Vertrauensstellung
  ''' </summary>  
  Public Property Bezeichnung() As String
    Get
      Return Me._Bezeichnung
    End Get
    Friend Set(value As String)
      Me._Bezeichnung = value
    End Set
  End Property
  ''' <summary>
  ''' Vertrauensstellung: Hinweistext bei Programmstart
  ''' </summary>  
  Public Property TextVorschlagHinweisVertrauensstellung() As String
    Get
      Return Me._TextVorschlagHinweisVertrauensstellung
    End Get
    Friend Set(value As String)
      Me._TextVorschlagHinweisVertrauensstellung = value
    End Set
  End Property
  ''' <summary>
  ''' Passwort eines sich momentan in Vertrauensstellung befindenden Mitarbeiters
  ''' </summary>  
  Public Property Passwort() As String
    Get
      Return Me._Passwort
    End Get
    Friend Set(value As String)
      Me._Passwort = value
    End Set
  End Property
End Class
