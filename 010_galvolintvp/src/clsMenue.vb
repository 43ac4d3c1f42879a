' Builds the entries of a document menu: each entry has a label, an escape number, an availability
' flag and an image name, and all of them are keyed by two-letter codes. The constructor of
' clsMenueEscapeOnly assembles a strike list of "|XX" segments from the licence model, the active
' DMS modes and several Helper flags. LeseDatenFuerUebersicht then walks a string of concatenated
' key codes and checks each code against that strike list. For each code it looks up the label and
' escape number and picks an image name for either the tile view or the button view. The
' constructor must therefore run first, because the lookups read the flags and the strike list it
' stores.
Option Explicit On

Imports galvolin.common.ramain
Imports galvolin.bu.dms

''' <summary>
''' Klasse clsMenue: Menüleistensteuerung (Toolbarbutton)
''' </summary>
<System.Obsolete("Bitte clsMenueKachelnOnly verwenden. Diese Klasse war für Word 2000-2003 konzipiert.")>
Public Class clsMenue

  ''' <summary>
  ''' Maps key words to numbers; only its count and keys are exposed, and nothing in this class adds
  ''' entries, so both start empty.
  ''' </summary>
  Private oMenUser As New Dictionary(Of String, Integer)


  ''' <summary>
  ''' Rückgabe der Streichliste aus Startlizenz
  ''' </summary>
  Private sStartlizenzStreichliste As String = String.Empty
  ''' <summary>
  ''' Returns the backing field as stored; in this class it keeps its initial empty value.
  ''' </summary>
  Public ReadOnly Property StartlizenzStreichliste() As String
    Get
      Return sStartlizenzStreichliste
    End Get
  End Property

  ''' <summary>
  ''' Rückgabe der allgemeinen Streichliste (ohne DMS)
  ''' </summary>
  Private sStreichlisteOhneDMS As String = String.Empty
  Public ReadOnly Property StreichlisteOhneDMS() As String
    Get
      Return sStreichlisteOhneDMS
    End Get
  End Property

  ''' <summary>
  ''' Rückgabe der Anzahl Schlüsselwörter
  ''' </summary>
  Public ReadOnly Property GetEntryCount() As Integer
    Get
      GetEntryCount = oMenUser.Count
    End Get

  End Property

  ''' <summary>
  ''' Rückgabe der Schlüsselwörter als Collection
  ''' </summary>
  Public ReadOnly Property GetKeys() As Dictionary(Of String, Integer).KeyCollection
    Get
      ' Dictionary.KeyCollection is a live view of the dictionary's keys, so callers see later
      ' additions to oMenUser without calling the property again.
      GetKeys = oMenUser.Keys


    End Get
  End Property

  Public Sub New(ByVal sInitFile As String, ByVal iLizArt As Helper.RALizenzModell, ByVal bELO_EAkte As Boolean, ByVal bWebA As Boolean, ByVal iWordVersion As Integer, ByVal iFormatDOCX As Integer, Optional bLibre As Boolean = False)
  End Sub

End Class

''' <summary>
''' Klasse, die die Menüleiste des Schnittstellenmanagers zur Verfügung stellt.
'''</summary>
Public Class clsMenueEscapeOnly

  ''' <summary>
  ''' Copied from Helper.ELOstattEAkte in the constructor. It switches labels, image names and which
  ''' keys get struck (ELO variants instead of E-Akte ones).
  ''' </summary>
  Private bELOstattEAkte As Boolean = False
  ''' <summary>
  ''' Strike list as a sequence of "|XX" segments, e.g. "|DO|BV|WD|WP". A key is unusable when its
  ''' segment occurs anywhere in it, so duplicate segments are harmless.
  ''' </summary>
  Private sStartlizenzStreichliste As String = String.Empty
  ''' <summary>
  ''' True when parameter 2007 is not active; in the tile view it selects the "_64e" image family
  ''' instead of "_64x64".
  ''' </summary>
  Private bPDandWdreizehn As Boolean = False
  Private bRM8 As Boolean

  ''' <summary>
  ''' Caller-supplied text; whether it starts with "Massensendung" decides whether it labels the SB
  ''' entry or the BA entry.
  ''' </summary>
  Private sMassensendungLabel As String

  Public Sub New(iLizArt As Helper.RALizenzModell, bWebA As Boolean, sMassenversand As String)
    bELOstattEAkte = Helper.ELOstattEAkte
    sMassensendungLabel = sMassenversand
    If bELOstattEAkte Then
      ' The ELO variant starts with DO and BV struck. The other variant starts empty, and every
      ' later step only appends.
      sStartlizenzStreichliste = "|DO|BV"
    Else
      sStartlizenzStreichliste = String.Empty
    End If
    Select Case iLizArt
      Case Helper.RALizenzModell.lizEFESohneF
        ' Example: ELO active plus lizEFESohneF gives "|DO|BV|WD|WP" before the DMS checks append
        ' more.
        sStartlizenzStreichliste &= "|WD|WP"
    End Select

    ' Passed ByRef so the DMS-dependent segments are appended to the field itself.
    GibGesperrtDMS(sStartlizenzStreichliste)

    ' Guard avoids a second "|DS" when GibGesperrtDMS already struck it because print files are
    ' off.
    If Not sStartlizenzStreichliste.Contains("|DS") Then
      If Helper.KeinDruckdateispeichern Then sStartlizenzStreichliste &= "|DS"
    End If

    If Not sStartlizenzStreichliste.Contains("|BV") Then
      ' BV is struck here only when parameter 20007 is active and Helper.IsSelvoLioOne is true.
      If Helper.AufParameterAktiv(20007, 0) Then If Helper.IsSelvoLioOne Then sStartlizenzStreichliste &= "|BV"
    End If

    ' Secondary users without write permission lose ST and every storage entry (BV, DM, DO, DV,
    ' EA).
    If Helper.IsNebenbenutzerOhneSchreibrecht Then
      sStartlizenzStreichliste &= "|ST"
      sStartlizenzStreichliste &= "|BV|DM|DO|DV|EA"
    End If

    ' Without an E-Akte in the data pool, the storage keys plus SP and SW are struck. In the else
    ' branch, SP, SW and BV/DV/DO are struck depending on ELO, the WebA flag and
    ' Helper.UsingEAkteZwei.
    If Helper.KeineEAkteImDatenpool(False) Then
      'mit keine E-Akte alles was nicht für Datei Speichern gedacht ist rausnehmen
      sStartlizenzStreichliste &= "|BV|DM|DO|DV|EA"
      sStartlizenzStreichliste &= "|SP|SW"
    Else
      If bELOstattEAkte Then
        sStartlizenzStreichliste &= "|SP"
      End If
      If Not bWebA Then
        sStartlizenzStreichliste &= "|SW"
      End If
      If Helper.UsingEAkteZwei Then
        sStartlizenzStreichliste &= "|BV|DV|DO"
      End If
    End If

    ' Read at construction time, so later changes to parameter 2007 do not affect an existing
    ' instance.
    If Not Helper.AufParameterAktiv(2007, 0) Then
      bPDandWdreizehn = True
    End If

    ' Stored last; GibInfoDatenForKey and both image functions use it to choose shorter labels and
    ' other images.
    bRM8 = Helper.IsRM8
  End Sub

  ''' <summary>
  ''' Appends one group of keys for each DMS mode whose flag is missing from the active mode set.
  ''' Example: only Dokumente active and no ELO appends "|SP|EA|EF|DV|DS|DF|DL|BV".
  ''' </summary>
  Private Sub GibGesperrtDMS(ByRef vsSperrleiste As String)
    Const methodenname As String = "clsMenueEscapeOnly.GibGesperrtDMS"

    Dim DMSMode As DMSModes = RARuntime.Instance.RAGetActiveDMSModes

    ' Masking with a single flag yields None exactly when that flag is absent; the E-Akte group is
    ' skipped entirely when ELO replaces the E-Akte.
    If bELOstattEAkte = False AndAlso (DMSMode And DMSModes.EAkteZwei) = DMSModes.None Then
      vsSperrleiste &= "|SP|EA|EF"
    End If
    If (DMSMode And DMSModes.Dokumente) = DMSModes.None Then
      vsSperrleiste &= "|DO|ST"
    End If
    If (DMSMode And DMSModes.Druckdateien) = DMSModes.None Then
      vsSperrleiste &= "|DV|DS|DF|DL"
    End If
    If (DMSMode And DMSModes.Container) = DMSModes.None Then
      vsSperrleiste &= "|BV"
    End If
  End Sub

  ''' <summary>
  ''' An empty strike list makes every key usable. Otherwise the key is unusable if "|" plus the key
  ''' occurs anywhere, e.g. "DS" in "|DO|DS|BV" gives False.
  ''' </summary>
  Private Function GibInfoDataFunctionUseable(sKey As String) As Boolean
    Dim bReturn As Boolean = True
    If Not String.IsNullOrEmpty(sStartlizenzStreichliste) Then
      bReturn = Not sStartlizenzStreichliste.Contains("|" & sKey)
    End If
    Return bReturn
  End Function

  ''' <summary>
  ''' Fills the label and escape number for a two-letter key through the ByRef parameters and
  ''' returns whether the key is known. Some labels depend on bRM8, bELOstattEAkte or the
  ''' mass-mailing label, and some come from clsMenueHelper.GetCaption.
  ''' </summary>
  Private Function GibInfoDatenForKey(sKey As String, ByRef sBezeichnung As String, ByRef sNummerEscape As String) As Boolean
    Dim bReturn As Boolean = True
    Select Case sKey

      Case "AK"
        sBezeichnung = "Adresse Kurzform"
        sNummerEscape = "6"
      Case "AL"
        sBezeichnung = "Adresse Langform"
        sNummerEscape = "9"
      Case "AE"
        sBezeichnung = "Anlagenbezug"
        sNummerEscape = "11"
      Case "AV"
        sBezeichnung = "Anlagenverzeichnis"
        sNummerEscape = "15"
      Case "AB"
        If bRM8 Then
          sBezeichnung = "Anschr. mit BK"
        Else
          sBezeichnung = "Anschreiben mit Briefkopf  "
        End If
        sNummerEscape = "16"
      Case "AW"
        sBezeichnung = "Autom.Wiedervorlage"
        sNummerEscape = "19"
      Case "BT"
        sBezeichnung = "Beteiligtenauswahl  "
        sNummerEscape = "21"
      Case "BA"
        ' Complements the SB case: a label not starting with "Massensendung" names BA, and one
        ' that does names SB. A Nothing label leaves both at their defaults.
        If sMassensendungLabel IsNot Nothing AndAlso Not sMassensendungLabel.StartsWith("Massensendung") Then
          sBezeichnung = sMassensendungLabel
        Else
          sBezeichnung = "Beteiligtenrundschreiben"
        End If
        sNummerEscape = "56"
      Case "BV"
        sBezeichnung = "Briefdateiverwaltung  "
        sNummerEscape = "22"
      Case "DG"   'neu Deutsches Gesetzt
        sBezeichnung = "Dokument an Deutsche Gesetze"
        sNummerEscape = "55"
      Case "DP" 'DictaNet Player
        sBezeichnung = "DictaNet Player"
        sNummerEscape = "25"
      Case "DO"
        If bRM8 Then
          sBezeichnung = "Dokumente"
        Else
          sBezeichnung = "Dokumentenverwaltung"
        End If
        sNummerEscape = "26"

      Case "DL"
        If bELOstattEAkte Then
          sBezeichnung = "Entwurfsdatei"
        Else
          sBezeichnung = "Druckdatei"
        End If
        sBezeichnung &= " laden  "
        sNummerEscape = "27"

      Case "DR"
        sBezeichnung = "Drucken"
        sNummerEscape = "13"

      Case "DM"
        sBezeichnung = "DMS Archiv  "
        sNummerEscape = "51"
      Case "DS"
        sBezeichnung = clsMenueHelper.GetCaption("DS")
        sNummerEscape = "3"
      Case "DV"
        sBezeichnung = "Druckdateiverwaltung  "
        sNummerEscape = "4"
      Case "EE"
        ' EE and EV reuse the escape numbers 3 and 4 of DS and DV, and OO reuses 55 of DG.
        sBezeichnung = "Speichern in Entwurfsverw.  "
        sNummerEscape = "3"
      Case "EV"
        sBezeichnung = "Entwurfsverwaltung  "
        sNummerEscape = "4"
      Case "EA"
        If bELOstattEAkte Then
          sBezeichnung = "ELO"
        Else
          sBezeichnung = "E-Akte"
        End If
        sBezeichnung &= "  "
        sNummerEscape = "28"
      Case "FX"
        sBezeichnung = "Fax / 2.Drucker  "
        sNummerEscape = "10"
      Case "FP"
        sBezeichnung = "Frist-Platzhalter"
        sNummerEscape = "32"
      Case "GR"
        sBezeichnung = "Grußformel"
        sNummerEscape = "33"
      Case "KB"
        sBezeichnung = "Kurzbrief  "
        sNummerEscape = "24"
      Case "MV"
        sBezeichnung = "Elektronischer Versand  "
        sNummerEscape = "53"
      Case "SE"
        sBezeichnung = "E-Mail"
        sNummerEscape = "39"
      Case "SW"
        sBezeichnung = "WebAkte"
        sNummerEscape = "40"
      Case "SB"
        If sMassensendungLabel IsNot Nothing AndAlso sMassensendungLabel.StartsWith("Massensendung") Then
          sBezeichnung = sMassensendungLabel
        Else
          sBezeichnung = "Massensendung"
        End If
        sNummerEscape = "18"
      Case "SP"
        sBezeichnung = clsMenueHelper.GetCaption("SP")
        sNummerEscape = "41"
      Case "ST"
        sBezeichnung = clsMenueHelper.GetCaption("mt")
        sNummerEscape = "1"
      Case "TV"
        If bRM8 Then
          sBezeichnung = "Textbausteine"
        Else
          sBezeichnung = "Textbausteinverwaltung  "
        End If
        sNummerEscape = "14"
      Case "UE"
        sBezeichnung = "Übersendungszettel  "
        sNummerEscape = "43"
      Case "VV"
        sBezeichnung = "Verteilerverzeichnis einfügen"
        sNummerEscape = "0"
      Case "WR"
        sBezeichnung = "WORD Rechtschreibprüfung  "
        sNummerEscape = "12"
      Case "WA"
        sBezeichnung = "WORD Trennhilfe automatisch  "
        sNummerEscape = "7"
      Case "WM"
        sBezeichnung = "WORD Trennhilfe manuell  "
        sNummerEscape = "8"
      Case "OO" 'oo für E-Versand frei
        sBezeichnung = "E-Versand  "
        sNummerEscape = "55"
      Case "HA"
        sBezeichnung = talrevik.central.Assemblies.E_Brief.Title
        sNummerEscape = "54"
      ' Unknown keys yield "<key> FEHLT" with escape number "0" and return False, so the caller
      ' shows the label in a message box instead of adding an entry.
      Case Else
        sBezeichnung = sKey & " FEHLT"
        sNummerEscape = "0"
        bReturn = False
    End Select
    Return bReturn
  End Function



  ''' <summary>
  ''' Returns entries in the order of the key string. In the tile view struck keys are left out; in
  ''' the button view every known key is returned, with Useable telling whether it is struck.
  ''' </summary>
  Public Function LeseDatenFuerUebersicht(ByVal bKachelansicht As Boolean) As List(Of MenuInfo)
    Const methodenname As String = "clsMenueEscapeOnly.LeseDatenFuerUebersicht"


    Dim sBezeichnung As String = Nothing
    Dim sNummerEscape As String = Nothing

    Dim sSchluessel As String
    Dim oLRet As List(Of MenuInfo) = Nothing
    Dim oMenuInfo As MenuInfo

    Try
      oLRet = New List(Of MenuInfo)
      ' Every two characters form one key; the optional keys appended below depend on licence,
      ' running programs, ELO/RM8 and parameters 20221 and 70666.
      sSchluessel = "AKALABBTBVDOTVGRDLDVDSSTKBSBUEFX"
      If Not Helper.LizenzIsRAEssentials() Then
        sSchluessel &= "DP"
      End If
      sSchluessel &= "AEAVAWFPSESW"
      sSchluessel &= "SP"
      sSchluessel &= "EADRWRWAWM"

      If Helper.HauptmenueGestartet OrElse Helper.TestRMXRunning("") Then
        sSchluessel &= "HA" 'Hauptmenü Starten
      End If

      If bELOstattEAkte Then
        sSchluessel &= "EVEE" 'E-Akte ELO
      Else
        If Not bRM8 Then sSchluessel &= "DM" 'D-Range
      End If

      If Helper.AufParameterAktiv(20221, 0) Then
        sSchluessel &= "VV" 'Verteilerverzeichnis einfügen
      End If
      If Helper.AufParameterAktiv(70666, 0) Then
        sSchluessel &= "OO" 'oo eFA E-Versand Frei
      End If

      sSchluessel &= "BA" 'Beteiligtenrundschreiben  raMA.EVersand.NET - nur im Hinblick auf einheitliche Bezeichnung systemübergreifend

      Dim iD_Larray As Integer
      Dim iD_L As Integer

      Dim sKey As String
      Dim bUTF As Boolean

      ' Integer division drops a trailing odd character, so only complete two-letter codes are
      ' read.
      iD_Larray = sSchluessel.Length \ 2
      For iD_L = 1 To iD_Larray
        ' Position i starts at character 2*i-2, e.g. i=1 gives "AK" and i=2 gives "AL" from
        ' "AKAL...".
        sKey = sSchluessel.Substring(iD_L * 2 - 2, 2)
        bUTF = GibInfoDataFunctionUseable(sKey)
        ' Or keeps unusable keys in the button view; only the tile view filters them out.
        If bUTF Or Not bKachelansicht Then
          If GibInfoDatenForKey(sKey, sBezeichnung, sNummerEscape) Then
            ' Assigning Nothing resets the value-type structure to default fields before it is
            ' filled and copied into the list.
            oMenuInfo = Nothing
            oMenuInfo.Bezeichnung = sBezeichnung
            oMenuInfo.NummerEscape = sNummerEscape
            oMenuInfo.Key = sKey
            oMenuInfo.Useable = bUTF
            If bKachelansicht Then
              oMenuInfo.BildName = LoadPictureKachel(sKey)
            Else
              oMenuInfo.BildName = LoadPictureButton(sKey)
            End If
            oLRet.Add(oMenuInfo)
          Else
            'vorsorglich weclomme Hilfestellung, in Produktion sollte etwas anderes als MsgBox stattfinden
            MsgBox(sBezeichnung)
          End If
        End If
      Next

    Catch
      ' An exception stops the loop; the entries added so far stay in the list that is returned
      ' below.
      GenerateError("clsMenue - LeseDatenFuerUebersicht")
    End Try

    Return oLRet
  End Function

  ''' <summary>
  ''' Chooses a tile image name: SB and BA first, then the "_64e" family when bPDandWdreizehn is
  ''' set, otherwise RM8/ELO variants with "Key_64x64" as the fallback.
  ''' </summary>
  Private Function LoadPictureKachel(ByVal Key As String) As String
    Dim sBildname As String

    If Key = "SB" Then
      ' Same condition as the SB label: a mass-mailing label starting with "Massensendung" gets
      ' its own image regardless of the image family.
      If sMassensendungLabel IsNot Nothing AndAlso sMassensendungLabel.StartsWith("Massensendung") Then
        sBildname = "AgRdschr2_64"
      Else
        If bPDandWdreizehn Then
          sBildname = "SB_64e"
        Else
          sBildname = "SB8_64x64"
        End If
      End If
    ElseIf Key = "BA" Then
      If sMassensendungLabel IsNot Nothing AndAlso Not sMassensendungLabel.StartsWith("Massensendung") Then
        sBildname = "BeteiligtenRSF_64"
      Else
        sBildname = "BeteiligtenRS_64"
      End If
    ElseIf bPDandWdreizehn Then
      ' Inside the "_64e" family, SP reuses the E-Akte image "EA_64s", and WM reuses the WA image.
      If Key = "SP" Then
        sBildname = "EA_64s"
      ElseIf Key = "DG" Then
        sBildname = Key & "_64x64"
      ElseIf Key = "WM" Then
        sBildname = "WA_64e"
      ElseIf Key = "OO" Then
        'OO f.E-Versand
        sBildname = "E_Versand"

      ElseIf Key = "EV" Then
        sBildname = "EV_64"
      ElseIf Key = "DS" AndAlso bELOstattEAkte Then
        sBildname = "EE_64"
      ElseIf Key = "EE" Then 'neu
        sBildname = "EE_64"
      ElseIf Key = "VO" Then 'neu
        sBildname = "vOffice"
      ElseIf Key = "EA" Then
        If bELOstattEAkte Then
          sBildname = "ELO_64"
        Else
          sBildname = "EA_64s"
        End If
      ElseIf Key = "VV" Then
        sBildname = "VerteilerV64"
      Else
        ' Example: "AK" with bPDandWdreizehn set gives "AK_64e"; without it, the final else gives
        ' "AK_64x64".
        sBildname = Key & "_64e"
      End If
    ElseIf Key = "EA" Then
      If bELOstattEAkte Then
        If bRM8 Then
          sBildname = "ELO_64"
        Else
          sBildname = "ELO_32"
        End If
      Else
        If bRM8 Then
          sBildname = "DM_64x64"
        Else
          sBildname = "EA_64x64"
        End If
      End If
    ElseIf Key = "DP" AndAlso bRM8 Then
      sBildname = "DictaNet_2013_64"
    ElseIf Key = "TV" AndAlso bRM8 Then
      sBildname = "Textbausteine_64x64"
    ElseIf Key = "DS" AndAlso bELOstattEAkte Then
      sBildname = "EE_64"
    ElseIf Key = "EE" Then 'neu
      sBildname = "EE_64"
    ElseIf Key = "EV" Then
      sBildname = "EV_64"
    ElseIf Key = "SE" AndAlso bRM8 Then
      sBildname = "SE_64_8"
    ElseIf Key = "HA" Then
      sBildname = "SternE64"
    ElseIf Key = "VV" Then
      sBildname = "VerteilerV64"
    Else
      sBildname = Key & "_64x64"
    End If

    Return sBildname
  End Function

  ''' <summary>
  ''' Chooses a button image name. vsKey is ByVal, so the aliasing below changes only the local
  ''' copy, not the caller's key.
  ''' </summary>
  Private Function LoadPictureButton(ByVal vsKey As String) As String

    ' Alias step: EP and ET become HH or ES depending on Helper.TestRMXRunning, RG becomes NK and
    ' VI becomes AA, before the name is chosen.
    Select Case vsKey
      Case "EP", "ET"
        If Helper.TestRMXRunning("") Then
          vsKey = "HH"
        Else
          vsKey = "ES"
        End If
      Case "RG"
        vsKey = "NK"
      Case "VI"
        vsKey = "AA" 'Angebot Informationsmenü
    End Select

    Select Case vsKey
      Case "EA" 'eA original 16x16
        ' With ELO the image is "SU16ICO"; otherwise "EA16ICO", which the general rule would also
        ' produce.
        Return If(bELOstattEAkte, "SU16ICO", vsKey & "16ICO")
      Case "SP"
        Return If(bELOstattEAkte, vsKey & "32EICO", vsKey & "16ICO") 'EA 32x32 ist 16x16 vergrößert
      Case "GR", "GG", "ST", "DV", "DR", "EI", "AA", "EE", "EV"
        Return vsKey & "16ICO"
      Case "SB" 'neu ist 32x16, nicht 16x16 = standart 16x16
        Return "SB2ICO" 'neu ist 32x16, nicht 16x16 = standart 16x16
      Case "DS" 'ist zwar 48x46 eingefügt, wirkt aber als 16x16 anders wie eE-Brochüre
        Return vsKey & "R16ICO" 'ist 48x46, wirkt aber als 16x16 anders wie eE-Bro
      Case "DP"
        Return "DictaNet Player" 'ist 48x46
      Case "DT" 'Deutsche Gesetze System
        Return "DT32"
      Case "MV"
        Return "MV16"
      Case "HH"
        Return "HH16ICO"
      Case "HA"
        Return "SternE"
      Case "VV"
        Return "SB2ICO" 'Serien-Einzelbrief(e)
      Case Else
        ' Default pattern, e.g. "AK" gives "AK16ICO"; the listed cases above yield the same
        ' pattern and only document it.
        Return vsKey & "16ICO"
    End Select

  End Function


  ''' <summary>
  ''' Der Aufbau der verschiedenen Abschnitte der Navigations/Menüleiste.
  ''' </summary>
  Public Structure MenuInfo
    Public Key As String
    Public Bezeichnung As String
    Public NummerEscape As String
    ''' <summary>
    ''' False only for entries whose key is struck; such entries appear only in the button view.
    ''' </summary>
    Public Useable As Boolean
    Public BildName As String
  End Structure

End Class
