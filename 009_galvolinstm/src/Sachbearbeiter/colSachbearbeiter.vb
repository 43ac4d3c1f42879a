' Loads a fixed-width staff file into a collection of clsSachbearbeiter records and indexes each
' record by its three short codes. SachbearbeiterLesen parses each line, builds a record and
' passes it to Add. Add refuses a record if any of its Akten, Wiedervorlagen or Kalender codes is
' already taken; otherwise it stores the record in the list and in one Hashtable per code type.
' Code lookups and RemoveAt go through those Hashtables, while the Key indexer and Exists scan the
' list. The Akten code is one or two characters wide, and the parser and the record's setter
' decide this from the same runtime and GLOBAL.INI switch.
Imports galvolin.common.ramain
Imports galvolin.common

Namespace Sachbearbeiter
  ''' <summary>
  ''' Represents a collection of Sachbearbeiter
  ''' </summary>
  Public NotInheritable Class colSachbearbeiter
    Inherits CollectionBase
    Public Enum enumSachbearbeiterArt
      ''' <summary>
      ''' The enum value picks which code and which Hashtable a lookup uses.
      ''' RechtspflegerUndSachbearbeiter and BeaAnwalt both equal AktenSachbearbeiter (1), so
      ''' passing either one searches the Akten codes.
      ''' </summary>
      RechtspflegerUndSachbearbeiter = AktenSachbearbeiter
      AktenSachbearbeiter = 1
      WiedervorlagenSB = 2
      KalenderSachbearbeiter = 3
      BeaAnwalt = AktenSachbearbeiter
    End Enum
    ''' <summary>
    ''' Maps a user number greater than 0 to a nested colSachbearbeiter that holds every record with
    ''' that number. Only Add fills it, and only while mKeinBenutzerHash is False.
    ''' </summary>
    Private mHashListeBenutzerNr As New Hashtable
    ''' <summary>
    ''' Maps an Akten code to its record. Add refuses codes already present, so each non-empty key
    ''' points to the one list item that carried it when added. String keys compare
    ''' case-sensitively, so "a" and "A" are different codes.
    ''' </summary>
    Private mHashListeAkten As New Hashtable
    ''' <summary>
    ''' Same scheme as mHashListeAkten, keyed by the Wiedervorlagen code.
    ''' </summary>
    Private mHashListeWV As New Hashtable
    ''' <summary>
    ''' Same scheme as mHashListeAkten, keyed by the Kalender code.
    ''' </summary>
    Private mHashListeKalender As New Hashtable
    ''' <summary>
    ''' True for collections built with bInit False, such as the per-user sub-collections, so they
    ''' do not build nested user-number indexes of their own.
    ''' </summary>
    Private mKeinBenutzerHash As Boolean
    Private mbDatenLesen As Boolean = False
    ''' <summary>
    ''' With bInit True the file is read at once and the user-number index is active. With bInit
    ''' False the collection starts empty and never groups by user number.
    ''' </summary>
    Public Sub New(ByVal bInit As Boolean, ByVal sAlternativerPoolPath As String)
      If bInit Then
        mKeinBenutzerHash = False
        SachbearbeiterLesen()
      Else
        mKeinBenutzerHash = True
      End If
    End Sub
    Public Sub New(ByVal bInit As Boolean)
      Call Me.New(bInit, String.Empty)
    End Sub
    Public Sub New()
      ' The parameterless form reads the file immediately.
      Call Me.New(True, String.Empty)
    End Sub

    Public Property gsPoolPath() As String
      Set(ByVal Value As String)
      End Set
      Get
        Return String.Empty
      End Get
    End Property
    ''' <summary>
    ''' Returns the stored record, or Nothing when it is refused. A record is refused if any of its
    ''' codes already resolves through the code indexer, which returns Nothing for "", so empty
    ''' codes never block. Example: if "M" is already an Akten code, a new record with Akten "M" is
    ''' refused even if its other codes are new.
    ''' </summary>
    Function Add(ByVal SB As clsSachbearbeiter,
                        Optional ByVal sKey As String = "") As clsSachbearbeiter

      With SB
        ' The sKey argument only fills an empty Key; an existing Key is kept.
        If .Key.Length = 0 Then
          .Key = sKey
        End If
      End With

      If Me(SB.AktenSachbearbeiter, colSachbearbeiter.enumSachbearbeiterArt.AktenSachbearbeiter) Is Nothing AndAlso
         Me(SB.WiedervorlagenSachbearbeiter, colSachbearbeiter.enumSachbearbeiterArt.WiedervorlagenSB) Is Nothing AndAlso
         Me(SB.KalenderSachbearbeiter, colSachbearbeiter.enumSachbearbeiterArt.KalenderSachbearbeiter) Is Nothing Then
        List.Add(SB)

        ' Codes are indexed with the values they hold right now. Changing a code property after
        ' Add does not update the Hashtables, so codes must be set before adding.
        If (SB.AktenSachbearbeiter IsNot Nothing AndAlso SB.AktenSachbearbeiter.Length > 0) Then
          If Not mHashListeAkten.ContainsKey(SB.AktenSachbearbeiter) Then
            mHashListeAkten.Add(SB.AktenSachbearbeiter, SB)

          End If
        End If
        If (SB.WiedervorlagenSachbearbeiter IsNot Nothing AndAlso SB.WiedervorlagenSachbearbeiter.Length > 0) Then
          If Not mHashListeWV.ContainsKey(SB.WiedervorlagenSachbearbeiter) Then
            mHashListeWV.Add(SB.WiedervorlagenSachbearbeiter, SB)
          End If
        End If
        If (SB.KalenderSachbearbeiter IsNot Nothing AndAlso SB.KalenderSachbearbeiter.Length > 0) Then
          If Not mHashListeKalender.ContainsKey(SB.KalenderSachbearbeiter) Then
            mHashListeKalender.Add(SB.KalenderSachbearbeiter, SB)
          End If
        End If
        If Not (mKeinBenutzerHash) Then
          ' Records with user number 0 or less are never grouped.
          If (SB._iBenutzerNr > 0) Then
            Dim oColBn As colSachbearbeiter
            If Not (mHashListeBenutzerNr.ContainsKey(SB._iBenutzerNr)) Then
              ' The group is created with bInit False, so it neither reads the file again nor
              ' groups further. Its own Add applies the code-uniqueness check within the group.
              oColBn = New colSachbearbeiter(False)
              oColBn.Add(SB)
              mHashListeBenutzerNr.Add(SB._iBenutzerNr, oColBn)
            Else
              oColBn = DirectCast(mHashListeBenutzerNr.Item(SB._iBenutzerNr), colSachbearbeiter)
              oColBn.Add(SB)
            End If
          End If

        End If
      Else
        ' Nothing tells the caller the record was refused; the list and all indexes are unchanged.
        SB = Nothing
      End If


      Return SB
    End Function
    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsSachbearbeiter
      Get
        ' An index outside the list makes the underlying CollectionBase list throw
        ' ArgumentOutOfRangeException.
        Return DirectCast(List.Item(Index), clsSachbearbeiter)
      End Get
    End Property
    Default Public ReadOnly Property Item(ByVal sKey As String) As clsSachbearbeiter
      Get
        Dim oS As clsSachbearbeiter = Nothing
        ' Linear scan over the live Key values; the first match wins. Records read from the file
        ' share the same Key when they share "Name, Vorname", and then only the earliest is
        ' reachable. No match returns Nothing.
        For i As Integer = 0 To List.Count - 1
          If DirectCast(List.Item(i), clsSachbearbeiter).Key = sKey Then
            oS = DirectCast(List.Item(i), clsSachbearbeiter)
            Exit For
          End If
        Next
        Return oS
      End Get
    End Property

    Public ReadOnly Property [Exists](ByVal sSachbearbeiter As String, ByVal SachbearbeiterArt As enumSachbearbeiterArt) As clsSachbearbeiter
      Get
        ' Scans the list instead of the Hashtables. Unlike the code indexer it does not reject "",
        ' so an empty sSachbearbeiter returns the first record whose chosen code is empty.
        For Each oItm As clsSachbearbeiter In CType(List, colSachbearbeiter)
          With oItm
            Select Case SachbearbeiterArt
              Case enumSachbearbeiterArt.AktenSachbearbeiter
                If .AktenSachbearbeiter = sSachbearbeiter Then
                  Return oItm

                End If
              Case enumSachbearbeiterArt.WiedervorlagenSB
                If .WiedervorlagenSachbearbeiter = sSachbearbeiter Then
                  Return oItm

                End If
              Case enumSachbearbeiterArt.KalenderSachbearbeiter
                If .KalenderSachbearbeiter = sSachbearbeiter Then
                  Return oItm

                End If
            End Select

          End With

        Next
        ' Also returned for any enum value outside the three handled cases.
        Return Nothing
      End Get
    End Property
    Default Public ReadOnly Property Item(ByVal sSachbearbeiter As String,
                                          ByVal SachbearbeiterArt As enumSachbearbeiterArt) As clsSachbearbeiter
      Get
        Dim oS As clsSachbearbeiter = Nothing
        ' An empty code returns Nothing without a lookup; a Nothing argument fails at .Length with
        ' a NullReferenceException.
        If (sSachbearbeiter.Length > 0) Then
          Select Case SachbearbeiterArt
            Case enumSachbearbeiterArt.AktenSachbearbeiter
              If (mHashListeAkten.ContainsKey(sSachbearbeiter)) Then
                oS = DirectCast(mHashListeAkten(sSachbearbeiter), clsSachbearbeiter)
              End If
            Case enumSachbearbeiterArt.WiedervorlagenSB
              If (mHashListeWV.ContainsKey(sSachbearbeiter)) Then
                oS = DirectCast(mHashListeWV(sSachbearbeiter), clsSachbearbeiter)
              End If
            Case enumSachbearbeiterArt.KalenderSachbearbeiter
              If (mHashListeKalender.ContainsKey(sSachbearbeiter)) Then
                oS = DirectCast(mHashListeKalender(sSachbearbeiter), clsSachbearbeiter)
              End If
          End Select

        End If

        Return oS
      End Get
    End Property
    Public Sub RemoveAt(ByVal iIndex As Integer)
      ' An index past the end is silently ignored.
      If (List.Count - 1 >= iIndex) Then
        Dim oSB As clsSachbearbeiter = Me(iIndex)
        ' The index entries are removed before the list item. Because Add keeps codes unique, any
        ' entry found here belongs to this record. Empty codes were never indexed, so their
        ' ContainsKey check is simply False.
        If (mHashListeAkten.ContainsKey(oSB.AktenSachbearbeiter)) Then
          mHashListeAkten.Remove(oSB.AktenSachbearbeiter)
        End If
        If (mHashListeKalender.ContainsKey(oSB.KalenderSachbearbeiter)) Then
          mHashListeKalender.Remove(oSB.KalenderSachbearbeiter)
        End If
        If (mHashListeWV.ContainsKey(oSB.WiedervorlagenSachbearbeiter)) Then
          mHashListeWV.Remove(oSB.WiedervorlagenSachbearbeiter)
        End If

        List.RemoveAt(iIndex)
      End If

    End Sub
    ''' <summary>
    ''' Resolves the code through the matching Hashtable and then calls the index overload, so index
    ''' cleanup lives in one place. An unknown code removes nothing.
    ''' </summary>
    Public Sub RemoveAt(ByVal sKuerzel As String,
                        ByVal Value As enumSachbearbeiterArt)
      Dim oSB As clsSachbearbeiter = Nothing
      Select Case Value
        Case enumSachbearbeiterArt.AktenSachbearbeiter
          If (mHashListeAkten.ContainsKey(sKuerzel)) Then
            oSB = DirectCast(mHashListeAkten(sKuerzel), clsSachbearbeiter)
          End If
        Case enumSachbearbeiterArt.KalenderSachbearbeiter
          If (mHashListeKalender.ContainsKey(sKuerzel)) Then
            oSB = DirectCast(mHashListeKalender(sKuerzel), clsSachbearbeiter)
          End If
        Case enumSachbearbeiterArt.WiedervorlagenSB
          If (mHashListeWV.ContainsKey(sKuerzel)) Then
            oSB = DirectCast(mHashListeWV(sKuerzel), clsSachbearbeiter)
          End If
      End Select
      If oSB IsNot Nothing AndAlso List.IndexOf(oSB) >= 0 Then
        RemoveAt(List.IndexOf(oSB))
      End If

    End Sub
    ''' <summary>
    ''' Public way to re-run the file read; it returns False while a read is already in progress.
    ''' </summary>
    Function ReadSB() As Boolean
      Return SachbearbeiterLesen()
    End Function
    Dim loading As Boolean
    ''' <summary>
    ''' Reads the Sachbearbeiter informations
    ''' </summary>
    ''' <returns>Returns TRUE if successfull, otherwise FALSE</returns>
    Private Function SachbearbeiterLesen() As Boolean
      ' Any exception, for example from Integer.Parse on a non-numeric user-number field, is
      ' logged and the function returns VB's default False. Records added before the error stay in
      ' the list.
      Try
        ' Guard against re-entry while a read is already running.
        If loading Then
          Return False
        End If
        loading = True
        Dim sText As String = "",
            sFilename As String = "",
            sSplit() As String,
            sSbZeile As String = "",
            sAkteSB As String = "",
            sSacheSB As String = "",
            sKalSB As String = "",
            iZeileLength As Integer = 0,
            oSB As clsSachbearbeiter,
            iBenutzerNr As Integer = 0

        mbDatenLesen = True
        ' The list is cleared before the file check, so a missing file leaves the collection with
        ' no items.
        List.Clear()


        sFilename = IO.Path.Combine(modmain_adressen.RAPLATZ.sDatPath, "standard\sbtermin.txt")
        If Not IO.File.Exists(sFilename) Then

          Return False
        End If
        ' Read with OEM code page 850.
        sText = System.IO.File.ReadAllText(sFilename, System.Text.Encoding.GetEncoding(850))

        If sText.Length > 0 Then

          ' Lines are split on CR+LF only; lines separated by a bare LF stay joined into one.
          sSplit = Split(sText, vbCrLf)
          If sSplit.Length > 0 Then
            ' Same switch as the AktenSachbearbeiter setter. Both conditions must hold, and And
            ' evaluates both operands.
            Dim b2stellig As Boolean =
              (galvolin.common.ramain.RARuntime.Instance.RADat(134).Contains("S") And
               galvolin.common.ramain.RARuntime.Instance.RAGetProfileBoolean("Aktenverwaltung", "Sachbearbeiter_zweistellig", False, "GLOBAL.INI"))
            For i As Integer = 0 To sSplit.Length - 1
              ' Reset for each line so lines shorter than 57 characters get user number 0.
              iBenutzerNr = 0
              sSbZeile = sSplit(i)

              iZeileLength = sSplit(i).Length


              If iZeileLength > 0 Then
                ' Skips blank and short lines. Trim also strips leading spaces, so an indented
                ' line needs more raw length to pass.
                If sSbZeile.Trim.Length > 36 Then
                  ' Column layout, e.g. for a 60-character line in one-digit mode: Vorname is cols
                  ' 0–11, Name cols 12–36, Akten code col 37, then cols 38–39, cols 40–44 and a
                  ' user number in cols 55–59. In two-digit mode the Akten code is cols 36–37 and
                  ' the Name is cols 12–35.
                  Select Case iZeileLength
                    ' Lines of 57 or more characters carry a user number. Non-numeric text from
                    ' column 55 on makes Integer.Parse throw, which ends the whole read in the
                    ' Catch.
                    Case Is > 56
                      If b2stellig Then
                        sAkteSB = sSbZeile.Substring(36, 2).Trim
                      Else
                        sAkteSB = sSbZeile.Substring(37, 1).Trim
                      End If
                      ' Columns 38–39 end up in WiedervorlagenSachbearbeiter and columns 40–44 in
                      ' KalenderSachbearbeiter, as the assignments below show.
                      sKalSB = sSbZeile.Substring(38, 2).Trim
                      sSacheSB = sSbZeile.Substring(40, 5).Trim
                      If sSbZeile.Substring(55).Trim.Length > 0 Then
                        iBenutzerNr = Integer.Parse(sSbZeile.Substring(55).Trim)
                      End If
                    ' Lines of 41 to 56 characters have no user number; columns 40–44 are read
                    ' only when the line reaches 45 characters.
                    Case Is >= 41
                      If b2stellig Then
                        sAkteSB = sSbZeile.Substring(36, 2).Trim
                      Else
                        sAkteSB = sSbZeile.Substring(37, 1).Trim
                      End If
                      sKalSB = sSbZeile.Substring(38, 2).Trim
                      If sSbZeile.Length >= 45 Then
                        sSacheSB = sSbZeile.Substring(40, 5).Trim
                      End If

                    ' Lines of 39 or 40 characters take the code from column 38 to the end.
                    Case Is >= 39
                      If b2stellig Then
                        sAkteSB = sSbZeile.Substring(36, 2).Trim
                      Else
                        sAkteSB = sSbZeile.Substring(37, 1).Trim
                      End If
                      sKalSB = sSbZeile.Substring(38).Trim
                    ' Lines of 37 or 38 characters take everything from column 36, in both modes.
                    Case Is >= 37
                      sAkteSB = sSbZeile.Substring(36).Trim
                  End Select
                  oSB = New clsSachbearbeiter
                  With oSB
                    ' A fixed 12-column slice; the Vorname setter trims it.
                    .Vorname = sSplit(i).Substring(0, 12)
                    ' In two-digit mode the Name stops at column 35 because column 36 holds the
                    ' first Akten character. In one-digit mode it takes 25 columns, and the setter
                    ' trims and cuts the result to 24.
                    If b2stellig Then
                      .Name = sSplit(i).Substring(12, 24)
                    Else
                      .Name = sSplit(i).Substring(12, 25)
                    End If

                    ' The setters cut the values again: Akten to 1 or 2 characters, Wiedervorlage
                    ' to 2, Kalender to 5.
                    .AktenSachbearbeiter = sAkteSB
                    .WiedervorlagenSachbearbeiter = sKalSB
                    .KalenderSachbearbeiter = sSacheSB
                    ._iBenutzerNr = iBenutzerNr
                    ._Liste = Me
                  End With
                  ' The Key becomes "Name, Vorname". The return value is ignored, so lines whose
                  ' codes collide with earlier lines are dropped silently.
                  Me.Add(oSB, oSB.Beschreibung)


                End If
              End If

            Next
          End If
        End If

        mbDatenLesen = False
        loading = False
        Return True
      Catch ex As Exception
        Logger.AppendEx("SachbearbeiterLesen", ex)

      End Try
    End Function
  End Class

  ''' <summary>
  ''' Represents a Sachbearbeiter
  ''' </summary>
  Public NotInheritable Class clsSachbearbeiter

    ''' <summary>
    ''' Defaults of "" keep Add's Length checks and the Hashtable lookups from ever seeing Nothing.
    ''' </summary>
    Private mvarsAktenSachbearbeiter As String = "",
            mvarsWiedervorlagenSachbearbeiter As String = "",
            mvarsKalenderSachbearbeiter As String = ""
#Region "Members"
    ''' <summary>
    ''' Back-reference to the owning collection, set by the file reader.
    ''' </summary>
    Private mListe As colSachbearbeiter
    Private miBenutzerNr As Integer = 0
    Private mKey As String = ""
    Private mVorname As String = ""
    Private mName As String = ""
#End Region

#Region "Internal Properties"

#Region "Property: _Liste"
    Friend Property _Liste() As colSachbearbeiter
      Set(ByVal Value As colSachbearbeiter)
        mListe = Value
      End Set
      Get
        Return mListe
      End Get
    End Property
#End Region

#Region "Property: _iBenutzerNr"
    ''' <summary>
    ''' Reads and writes the same field as the public iBenutzerNr property.
    ''' </summary>
    Friend Property _iBenutzerNr() As Integer
      Set(ByVal Value As Integer)
        miBenutzerNr = Value
      End Set
      Get
        Return miBenutzerNr
      End Get
    End Property
#End Region
#End Region


#Region "Properties"

#Region "Property: Vorname"
    ''' <summary>
    ''' Vorname
    ''' </summary>
    ''' <value>Will set the Vorname up to 12 characters</value>
    ''' <returns>Returns the current Vorname or Nothing is no value is available</returns>
    Public Property Vorname() As String
      Set(ByVal Value As String)
        ' Trim runs before the cut so surrounding spaces do not count toward the 12 characters;
        ' assigning Nothing throws here.
        Value = Value.Trim
        If Value.Length > 12 Then
          Value = Value.Substring(0, 12)
        End If
        mVorname = Value
      End Set
      Get
        Return mVorname
      End Get
    End Property
#End Region

#Region "Property: Name"

    ''' <summary>
    ''' Name
    ''' </summary>
    ''' <value>Will set the Name up to 24 characters</value>
    ''' <returns>Returns the current value of Name or Nothing</returns>
    Public Property Name() As String
      Set(ByVal Value As String)
        Value = Value.Trim
        ' The 24-character limit also cuts the 25-column slice taken in one-digit mode.
        If Value.Length > 24 Then
          Value = Value.Substring(0, 24)
        End If
        mName = Value
      End Set
      Get
        Return mName
      End Get
    End Property

#End Region

#Region "Property: Beschreibung_AktenSachbearbeiter"
    ''' <summary>
    ''' Description of the Sachbearbeiter
    ''' </summary>
    ''' <returns>Returns a description of the function Vorname/Name</returns>
    Public ReadOnly Property Beschreibung_AktenSachbearbeiter() As String
      Get
        ' For example, code "AB" gives "AB", a tab, then "Name, Vorname".
        Return mvarsAktenSachbearbeiter & vbTab & mName & ", " & mVorname
      End Get
    End Property
#End Region

#Region "Property: Beschreibung_WiedervorlagenSachbearbeiter"
    ''' <summary>
    ''' Description of the Sachbearbeiter
    ''' </summary>
    ''' <returns>Returns a description of the function Vorname/Name</returns>
    Public ReadOnly Property Beschreibung_WiedervorlagenSachbearbeiter() As String
      Get
        Return mvarsWiedervorlagenSachbearbeiter & vbTab & mName & ", " & mVorname
      End Get
    End Property
#End Region

#Region "Property: Beschreibung_KalenderSachbearbeiter"
    ''' <summary>
    ''' Description of the Sachbearbeiter
    ''' </summary>
    ''' <returns>Returns a description of the function Vorname/Name</returns>
    Public ReadOnly Property Beschreibung_KalenderSachbearbeiter() As String
      Get
        Return mvarsKalenderSachbearbeiter & vbTab & mName & ", " & mVorname
      End Get
    End Property
#End Region

#Region "Property: Beschreibung"
    ''' <summary>
    ''' Description of the Sachbearbeiter
    ''' </summary>
    ''' <returns>Returns a description of the function Vorname/Name</returns>
    Public ReadOnly Property Beschreibung() As String
      Get
        ' The file reader uses this text as the Key.
        Return mName & ", " & mVorname
      End Get
    End Property
#End Region

#Region "Property: AktenSachbearbeiter"
    ''' <summary>
    ''' Kuerzel
    ''' </summary>
    ''' <value>Kuerzel</value>
    ''' <remarks>Kuerzel</remarks>
    ''' <userstory>
    ''' Wenn global.ini\Aktenverwaltung\Sachbearbeiter_zweistellig = true dann 2-stellig.
    ''' Ansonsten nur 1-stellig.
    ''' </userstory>
    Public Property AktenSachbearbeiter() As String
      Get

        Return mvarsAktenSachbearbeiter
      End Get
      Set(ByVal value As String)
        value = value.Trim
        ' The switch is checked again on every set, so the width follows the configuration current
        ' at assignment time.
        Dim b2stellig As Boolean =
              (galvolin.common.ramain.RARuntime.Instance.RADat(134).Contains("S") And
               galvolin.common.ramain.RARuntime.Instance.RAGetProfileBoolean("Aktenverwaltung", "Sachbearbeiter_zweistellig", False, "GLOBAL.INI"))
        ' Example: "ABC" is stored as "AB" in two-digit mode and as "A" otherwise.
        Dim i As Integer = 2
        If Not b2stellig Then
          i = 1
        End If
        If value.Length > i Then
          value = value.Substring(0, i)
        End If
        mvarsAktenSachbearbeiter = value
      End Set
    End Property
#End Region

#Region "Property: WiedervorlagenSachbearbeiter"
    ''' <summary>
    ''' OE
    ''' </summary>
    ''' <value>OE</value>
    ''' <remarks>OE</remarks>
    Public Property WiedervorlagenSachbearbeiter() As String
      Get

        Return mvarsWiedervorlagenSachbearbeiter
      End Get
      Set(ByVal value As String)
        value = value.Trim
        ' The 2-character limit matches file columns 38–39.
        If value.Length > 2 Then
          value = value.Substring(0, 2)
        End If
        mvarsWiedervorlagenSachbearbeiter = value
      End Set
    End Property
#End Region

#Region "Property: KalenderSachbearbeiter"
    ''' <summary>
    ''' sachbearbeiter
    ''' </summary>
    ''' <value>sachbearbeiter</value>
    ''' <remarks>sachbearbeiter</remarks>
    Public Property KalenderSachbearbeiter() As String
      Get

        Return mvarsKalenderSachbearbeiter
      End Get
      Set(ByVal value As String)
        value = value.Trim
        ' The 5-character limit matches file columns 40–44.
        If value.Length > 5 Then
          value = value.Substring(0, 5)
        End If
        mvarsKalenderSachbearbeiter = value
      End Set
    End Property
#End Region

#Region "Property: iBenutzerNr"
    ''' <summary>
    ''' BenutzerNummer
    ''' </summary>
    ''' <value>BenutzerNummer als Integer</value>
    ''' <remarks>Die Benutzernummer entspricht dem Feld BENUTZER._NR in der Tabelle BENUTZER</remarks>
    Public Property iBenutzerNr() As Integer
      Get
        Return miBenutzerNr
      End Get
      Set(ByVal Value As Integer)
        ' Changing the number after Add does not move the record between user-number groups.
        miBenutzerNr = Value
      End Set
    End Property
#End Region

#Region "Property: Key"
    ''' <summary>
    ''' Key of the Sachbearbeiter in the Collection
    ''' </summary>
    ''' <value>Key as string</value>
    ''' <returns>Key as string</returns>
    Public Property Key() As String
      Set(ByVal Value As String)
        ' Item(String) compares live Key values, so a new Key takes effect for lookups at once.
        mKey = Value
      End Set
      Get
        Return mKey
      End Get
    End Property
#End Region

#End Region


#Region "Methods"
    ''' <summary>
    ''' Returns the description followed by the Akten-, Wiedervorlagen- and Kalender-Sachbearbeiter
    ''' </summary>
    Public Overrides Function ToString() As String
      ' For example: "Name, Vorname | A | WV | KAL".
      Return Beschreibung & " | " & mvarsAktenSachbearbeiter & " | " & mvarsWiedervorlagenSachbearbeiter & " | " & mvarsKalenderSachbearbeiter
    End Function
#End Region

  End Class

End Namespace
